Imports Enumerations
Imports Oracle.ManagedDataAccess.Client

Partial Public Class CreditCardCharges

#Region "Oracle"
    ''' <summary>
    ''' Writes each charge in the list to the creditcardcharge table. If sub-tables are enabled, it
    ''' then replaces the charge's expense, item and item-group lines. oConnOracle must already be
    ''' open, because every command runs on it directly. No transaction is used here, so each
    ''' statement stands on its own. A failure part-way leaves the rows written before it in place.
    ''' An empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub OraclePopulate(_creditCardChargeList As List(Of CreditCardCharge))
        ' SQLcmd is shared by every section. It holds the last statement built, and that text is
        ' what the error logs print next to the message.
        Dim SQLcmdSelect As String = ""
        ' Because the COUNT lookup keeps its text in SQLcmdSelect, a failure in that lookup is
        ' logged with whatever SQLcmd last held. That is the previous charge's statement, or an
        ' empty string when the first charge fails there. Every update and insert below overwrites
        ' SQLcmd as it is built. A failure while building or running a write therefore logs that
        ' write's text, as far as it had been built.
        Dim SQLcmd As String = ""
        ' strColumns and strValues grow in step. Each filled field appends its column name to one
        ' and its matching :placeholder to the other, so the k-th column lines up with the k-th
        ' placeholder. Both are emptied before each insert statement, whether for a charge, an
        ' expense line, an item line, a group line or a nested item line.
        Dim strColumns As String = ""
        Dim strValues As String = ""
        ' vCount is set only by the lookup below and is never reset inside the loop. It starts at
        ' 0, so while no lookup has run, a charge takes the insert path.
        Dim vCount = 0
        ' These are running totals of child lines on charges that were written without error. Each
        ' one is the "of" figure passed to ChildRecordEvent. For example, two charges with 2 and 3
        ' expense lines give a total of 5.
        Dim intRowExpenseLnRetAdded As Long = 0
        ' Only each charge's direct itemLineRetList is counted here. Item lines nested inside item
        ' groups are added to neither this total nor the group total, and the nested loop raises
        ' no ChildRecordEvent for them.
        Dim intRowItemLnRetAdded As Long = 0
        ' Like the item-line total, the group total is final once the charge loop ends. It does
        ' not change while the item-group section reports against it.
        Dim intRowItemGrouplnRetAdded As Long = 0

        ' Charges are processed in list order. An exception on one charge is logged and the loop
        ' moves on to the next, so one bad row does not stop the batch.
        For Each creditcardcharge As CreditCardCharge In _creditCardChargeList
            ' The Try covers every step for one charge: the lookup, building and running the
            ' write, the RecordEvent and the three totals. A throw at any of these jumps straight
            ' to the Catch, so the later steps for that charge are skipped.
            Try
                ' Raised once per charge before its row is written, so the same status repeats for
                ' every charge in the list.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")
                ' Cancel is checked before each charge. Returning here also skips all of the
                ' child-line sections, and charges already written stay in the table.
                If gCancel Then RaiseEvent CancelEvent() : Return

                ' The existence lookup runs only when at least one of these three settings holds.
                ' Otherwise no count is taken for this charge.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' TxnID is the key that decides between update and insert. An existing row
                    ' with the same TxnID makes this charge an update.
                    SQLcmdSelect = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = :TxnID"
                    ' Each statement in this method gets a fresh OracleCommand stored in
                    ' commandOracle, so the variable is reused but the command is not. This lookup
                    ' command receives its connection in the constructor. The write commands below
                    ' receive theirs through .Connection instead.
                    commandOracle = New OracleCommand(SQLcmdSelect, oConnOracle)
                    ' Parameter names are given without the colon that marks them in the SQL text.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", creditcardcharge.TxnID))
                    ' Any count above zero selects the update path, including a count from
                    ' duplicate TxnID rows.
                    vCount = commandOracle.ExecuteScalar
                    ' The lookup command is disposed before the same variable is pointed at the
                    ' update or insert command. vCount keeps the count after the command is gone,
                    ' and that value alone picks the branch below.
                    commandOracle.Dispose()
                End If

                ' An update changes only the columns whose incoming value is non-empty. An empty
                ' field leaves the stored value as it is rather than blanking it.
                If vCount > 0 Then  'UPDATE EXISTING RECORD

                    ' This exact text, including the capital S in Set and the single trailing
                    ' space, is what the Replace call further down searches for. Oracle reads
                    ' keywords in any case, but String.Replace compares case-sensitively. Changing
                    ' either string alone would stop the stray comma from being removed.
                    SQLcmd = "UPDATE creditcardcharge Set "

                    ' OracleCommand binds parameters by position unless BindByName is set. Each
                    ' Parameters.Add below must therefore happen in the same order as its
                    ' placeholder is appended to SQLcmd. Keeping each Add next to its text
                    ' fragment preserves that order.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TimeCreated is the only SET item written without a leading comma, and
                        ' every later item starts with one. Without TimeCreated, the comma after
                        ' "Set" is removed before the WHERE is appended.
                        If creditcardcharge.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the charge is then logged as failed and skipped.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(creditcardcharge.TimeCreated)))
                            ' With no comma before TimeCreated, a charge with TimeCreated and
                            ' TimeModified both filled gives "Set
                            ' TimeCreated=:TimeCreated,TimeModified=:TimeModified". The Replace
                            ' below then finds nothing to change.
                            SQLcmd += "TimeCreated=:TimeCreated"
                        End If

                        ' TimeModified and TxnDate follow the same parsing rule as TimeCreated.
                        If creditcardcharge.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(creditcardcharge.TimeModified)))
                            ' If TimeCreated was empty, this is the first SET item, and the text
                            ' briefly reads "Set ,TimeModified=:TimeModified". The Replace below
                            ' removes that comma.
                            SQLcmd += ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence and TxnNumber are bound as the text received, with no
                        ' conversion.
                        If creditcardcharge.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", creditcardcharge.EditSequence))
                            SQLcmd += ",EditSequence=:EditSequence"
                        End If

                        If creditcardcharge.TxnNumber <> "" Then
                            ' TxnNumber is bound as a string parameter whatever type the column
                            ' has. Any conversion of the text happens in the database, not here.
                            ' If the text cannot be converted, the error therefore surfaces at
                            ' ExecuteNonQuery, not while the statement is built.
                            .Parameters.Add(New OracleParameter("TxnNumber", creditcardcharge.TxnNumber))
                            SQLcmd += ",TxnNumber=:TxnNumber"
                        End If

                        ' AccountRef_ListID and AccountRef_FullName are tested one at a time. An
                        ' update that carries only one of them changes that column and leaves the
                        ' other as stored. The same holds for every ListID and FullName pair in
                        ' this statement.
                        If creditcardcharge.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", creditcardcharge.AccountRef_ListID))
                            SQLcmd += ",AccountRef_ListID=:AccountRef_ListID"
                        End If

                        If creditcardcharge.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", creditcardcharge.AccountRef_FullName))
                            SQLcmd += ",AccountRef_FullName=:AccountRef_FullName"
                        End If

                        ' The payee pair follows the same column-by-column rule. When only one
                        ' side arrives, the stored pair can hold one new value next to one old
                        ' value.
                        If creditcardcharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", creditcardcharge.PayeeEntityRef_ListID))
                            SQLcmd += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If

                        If creditcardcharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", creditcardcharge.PayeeEntityRef_FullName))
                            SQLcmd += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If

                        ' TxnDate goes through Convert.ToDateTime, so a parse failure aborts this
                        ' charge's update before anything is sent. The parameter carries a
                        ' DateTime, not text. Incoming text that holds only a date binds with a
                        ' midnight time part.
                        If creditcardcharge.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(creditcardcharge.TxnDate)))
                            SQLcmd += ",TxnDate=:TxnDate"
                        End If

                        If creditcardcharge.Amount <> "" Then
                            ' Convert.ToDecimal also follows the current culture, so the incoming
                            ' text must use that culture's decimal separator. Unreadable text
                            ' throws, and the whole charge is skipped.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(creditcardcharge.Amount)))
                            SQLcmd += ",Amount=:Amount"
                        End If

                        If creditcardcharge.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", creditcardcharge.CurrencyRef_ListID))
                            SQLcmd += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If creditcardcharge.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", creditcardcharge.CurrencyRef_FullName))
                            ' Both currency columns change only when their own incoming text is
                            ' non-empty. A charge sent without currency data keeps whatever
                            ' currency the stored row already has.
                            SQLcmd += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        ' ExchangeRate and AmountInHomeCurrency use the same decimal parsing as
                        ' Amount.
                        If creditcardcharge.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(creditcardcharge.ExchangeRate)))
                            SQLcmd += ",ExchangeRate=:ExchangeRate"
                        End If

                        If creditcardcharge.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is parsed on its own. Nothing here checks that
                            ' it agrees with Amount and ExchangeRate. Each of the three is written
                            ' as received once it parses.
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(creditcardcharge.AmountInHomeCurrency)))
                            SQLcmd += ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If

                        If creditcardcharge.RefNumber <> "" Then
                            ' RefNumber is bound as the text received, without trimming or a
                            ' length check here. A value longer than its column is rejected by the
                            ' database when the statement runs, and the charge is logged as
                            ' failed.
                            .Parameters.Add(New OracleParameter("RefNumber", creditcardcharge.RefNumber))
                            SQLcmd += ",RefNumber=:RefNumber"
                        End If

                        ' Memo travels as a bind parameter, so quote marks or other characters in
                        ' it do not change the SQL text. Only the placeholder :Memo appears in
                        ' SQLcmd, which is why the error log never shows the memo itself.
                        If creditcardcharge.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", creditcardcharge.Memo))
                            SQLcmd += ",Memo=:Memo"
                        End If

                        If creditcardcharge.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is stored as the text received, not converted to a
                            ' number or a Boolean.
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", creditcardcharge.IsTaxIncluded))
                            SQLcmd += ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        If creditcardcharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", creditcardcharge.SalesTaxCodeRef_ListID))
                            ' The sales tax code pair is also updated column by column. An
                            ' incoming FullName with an empty ListID changes only the FullName
                            ' column.
                            SQLcmd += ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If

                        If creditcardcharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", creditcardcharge.SalesTaxCodeRef_FullName))
                            SQLcmd += ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is bound as text and is not checked for GUID form here.
                        If creditcardcharge.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", creditcardcharge.ExternalGUID))
                            SQLcmd += ",ExternalGUID=:ExternalGUID"
                        End If

                        ' UserData is written whenever it is non-empty. gSupportUserDataField only
                        ' affects whether the existence lookup runs, and it is not tested again
                        ' here.
                        If creditcardcharge.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", creditcardcharge.UserData))
                            SQLcmd += ",UserData=:UserData"
                        End If
                        ' Worked example: with TimeCreated empty and only Memo filled, the text
                        ' "UPDATE creditcardcharge Set ,Memo=:Memo" becomes "UPDATE
                        ' creditcardcharge Set Memo=:Memo". When TimeCreated is filled, no comma
                        ' directly follows "Set " and nothing changes. If no field at all is
                        ' filled, the SET list stays empty. The statement then fails at
                        ' ExecuteNonQuery and is logged by the outer Catch like any other error.
                        SQLcmd = SQLcmd.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")

                        ' TxnID is added last because its placeholder sits in the WHERE clause at
                        ' the end of the text. For example, with only TimeCreated and Memo filled,
                        ' the text is "UPDATE creditcardcharge Set
                        ' TimeCreated=:TimeCreated,Memo=:Memo WHERE TxnID=:TxnID",
                        ' with the parameters added in that same order.
                        If creditcardcharge.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", creditcardcharge.TxnID))
                            ' The leading space keeps WHERE apart from the last SET item. Without
                            ' it the text would read, for example, "Memo=:MemoWHERE TxnID=:TxnID".
                            ' The Replace has already run, so it cannot touch this clause.
                            SQLcmd += " WHERE TxnID=:TxnID"
                        End If

                        ' The command was created with no connection, and nothing runs on it until
                        ' ExecuteNonQuery. Attaching the connection and the text only at this
                        ' point is therefore enough, and the order of these three assignments does
                        ' not matter.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    ' The number of rows affected is not checked. The charge counts as updated
                    ' once the statement runs without error.
                    Try
                        ' If the update throws, Finally still disposes the command and the
                        ' exception passes to the outer Catch. In that case gRowsUpdated is not
                        ' incremented and no RecordEvent is raised for this charge.
                        commandOracle.ExecuteNonQuery()
                    Finally
                        commandOracle.Dispose()
                    End Try
                    ' gRowsUpdated and gRowsAdded are not reset in this method, so they carry
                    ' totals from earlier calls into the progress figure.
                    gRowsUpdated += 1
                Else 'INSERT NEW RECORD
                    ' Both lists are cleared for each charge because they are shared with the rest
                    ' of the loop and with the child sections.
                    strColumns = ""
                    strValues = ""
                    ' Unlike the update, the insert text is assembled in one step after both lists
                    ' are complete. strColumns and strValues are wrapped in the parentheses and
                    ' the VALUES keyword, so no Replace step is needed.
                    SQLcmd = "INSERT INTO creditcardcharge ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only column written without a leading comma, and every
                        ' later column starts with one. The column and value lists are therefore
                        ' well-formed only when TxnID is non-empty.
                        If creditcardcharge.TxnID <> "" Then
                            ' On this path TxnID is bound first because its column and placeholder
                            ' come first. On the update path it is bound last. In both paths the
                            ' parameter order follows the order in which the placeholders appear
                            ' in the text.
                            .Parameters.Add(New OracleParameter("TxnID", creditcardcharge.TxnID))
                            strColumns += "TxnID"
                            strValues += ":TxnID"
                        End If

                        ' Date and decimal fields are parsed exactly as on the update path. A
                        ' parse failure skips the insert, and the charge is not counted.
                        If creditcardcharge.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(creditcardcharge.TimeCreated)))
                            strColumns += ",TimeCreated"
                            strValues += ",:TimeCreated"
                        End If

                        ' A field left empty is simply absent from both lists. On insert, its
                        ' column therefore receives the table's default, or NULL if there is none,
                        ' and no empty string is sent.
                        If creditcardcharge.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(creditcardcharge.TimeModified)))
                            strColumns += ",TimeModified"
                            strValues += ",:TimeModified"
                        End If

                        If creditcardcharge.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", creditcardcharge.EditSequence))
                            strColumns += ",EditSequence"
                            strValues += ",:EditSequence"
                        End If

                        If creditcardcharge.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", creditcardcharge.TxnNumber))
                            strColumns += ",TxnNumber"
                            strValues += ",:TxnNumber"
                        End If

                        ' On insert, the two halves of each reference pair are also independent. A
                        ' charge can be inserted with a FullName and no ListID, or the reverse,
                        ' because nothing here requires both.
                        If creditcardcharge.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", creditcardcharge.AccountRef_ListID))
                            strColumns += ",AccountRef_ListID"
                            strValues += ",:AccountRef_ListID"
                        End If

                        If creditcardcharge.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", creditcardcharge.AccountRef_FullName))
                            strColumns += ",AccountRef_FullName"
                            strValues += ",:AccountRef_FullName"
                        End If

                        If creditcardcharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", creditcardcharge.PayeeEntityRef_ListID))
                            strColumns += ",PayeeEntityRef_ListID"
                            strValues += ",:PayeeEntityRef_ListID"
                        End If

                        If creditcardcharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", creditcardcharge.PayeeEntityRef_FullName))
                            strColumns += ",PayeeEntityRef_FullName"
                            strValues += ",:PayeeEntityRef_FullName"
                        End If

                        If creditcardcharge.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(creditcardcharge.TxnDate)))
                            strColumns += ",TxnDate"
                            strValues += ",:TxnDate"
                        End If

                        If creditcardcharge.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(creditcardcharge.Amount)))
                            strColumns += ",Amount"
                            strValues += ",:Amount"
                        End If

                        ' Both currency columns are optional. A charge without currency data is
                        ' inserted with neither column named in the statement.
                        If creditcardcharge.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", creditcardcharge.CurrencyRef_ListID))
                            strColumns += ",CurrencyRef_ListID"
                            strValues += ",:CurrencyRef_ListID"
                        End If

                        If creditcardcharge.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", creditcardcharge.CurrencyRef_FullName))
                            strColumns += ",CurrencyRef_FullName"
                            strValues += ",:CurrencyRef_FullName"
                        End If

                        If creditcardcharge.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(creditcardcharge.ExchangeRate)))
                            strColumns += ",ExchangeRate"
                            strValues += ",:ExchangeRate"
                        End If

                        ' AmountInHomeCurrency, like Amount and ExchangeRate, is parsed with
                        ' Convert.ToDecimal before binding. The first of the three that fails to
                        ' parse stops the insert, and the later ones are never attempted.
                        If creditcardcharge.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(creditcardcharge.AmountInHomeCurrency)))
                            strColumns += ",AmountInHomeCurrency"
                            strValues += ",:AmountInHomeCurrency"
                        End If

                        ' Nothing here checks RefNumber against rows already stored. Two charges
                        ' with the same RefNumber are sent as two separate inserts.
                        If creditcardcharge.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", creditcardcharge.RefNumber))
                            strColumns += ",RefNumber"
                            strValues += ",:RefNumber"
                        End If

                        ' Memo is inserted as a bind parameter like every other value, so its text
                        ' never becomes part of SQLcmd or of the error log.
                        If creditcardcharge.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", creditcardcharge.Memo))
                            strColumns += ",Memo"
                            strValues += ",:Memo"
                        End If

                        If creditcardcharge.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", creditcardcharge.IsTaxIncluded))
                            strColumns += ",IsTaxIncluded"
                            strValues += ",:IsTaxIncluded"
                        End If

                        If creditcardcharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", creditcardcharge.SalesTaxCodeRef_ListID))
                            strColumns += ",SalesTaxCodeRef_ListID"
                            strValues += ",:SalesTaxCodeRef_ListID"
                        End If

                        If creditcardcharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", creditcardcharge.SalesTaxCodeRef_FullName))
                            strColumns += ",SalesTaxCodeRef_FullName"
                            strValues += ",:SalesTaxCodeRef_FullName"
                        End If

                        If creditcardcharge.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", creditcardcharge.ExternalGUID))
                            strColumns += ",ExternalGUID"
                            strValues += ",:ExternalGUID"
                        End If

                        ' UserData is the last column. Like the update, the insert writes no
                        ' LSData column.
                        If creditcardcharge.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", creditcardcharge.UserData))
                            strColumns += ",UserData"
                            strValues += ",:UserData"
                        End If

                        ' Example: a charge with only TxnID and Amount filled gives "INSERT INTO
                        ' creditcardcharge ( TxnID,Amount ) VALUES ( :TxnID,:Amount )", with the
                        ' two parameters added in that order.
                        SQLcmd += strColumns & " ) VALUES ( " & strValues & " )"

                        ' The insert runs on the same open oConnOracle as the lookup and every
                        ' other statement in this method, and no reconnect is attempted. If the
                        ' connection is closed, each remaining statement throws in turn and is
                        ' logged by its own Catch.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    Try
                        ' As on the update path, Finally disposes the command whether or not the
                        ' insert throws. A thrown exception skips the rest of this charge's steps.
                        commandOracle.ExecuteNonQuery()
                    Finally
                        commandOracle.Dispose()
                    End Try
                    ' Counted only after the insert succeeds. A failed insert leaves gRowsAdded
                    ' unchanged.
                    gRowsAdded += 1
                End If

                ' Progress is rows added plus rows updated, measured against gtotalRecord. For
                ' example, 3 inserts and 2 updates in a 10-record run report (5, 10).
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only for charges whose own row was written. A charge that
                ' failed above still has its lines processed in the sections below, but it adds
                ' nothing here.
                intRowExpenseLnRetAdded += (creditcardcharge.expenseLineRetList.Count)
                ' These totals are complete before the child sections start, so every
                ' ChildRecordEvent there reports against the same figure. Lines of a charge whose
                ' own write failed still report, so a row number can exceed that figure. For
                ' example, if charge A fails with 3 expense lines and charge B succeeds with 2,
                ' the total is 2 and A's lines report (1, 2), (2, 2) and (3, 2).
                intRowItemLnRetAdded += (creditcardcharge.itemLineRetList.Count)
                intRowItemGrouplnRetAdded += (creditcardcharge.itemGroupLineRetList.Count)

            Catch ex As Exception
                ' The log carries the TxnID and the last SQL text built. Parameter values are not
                ' included.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & creditcardcharge.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)

                ' NewError records the failure under TableNameQB with the TxnID, so it can be
                ' reported per record.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, creditcardcharge.TxnID)
            End Try
        Next

        'DEAL WITH SUB-TABLE PULL    -----------------------------------------
        If gSupportSubTablesPopulate Then

            '--------------------------------------------------------------------------------------------- ExpenseLineRet Table Processing
            For Each creditcardcharge As CreditCardCharge In _creditCardChargeList
                ' The child sections run only after every charge has been tried, taking one table
                ' at a time across all charges. They also run for charges whose own row failed. A
                ' charge with no expense lines is skipped entirely, so any expense lines already
                ' stored for it are not deleted.
                If creditcardcharge.expenseLineRetList.Count > 0 Then
                    ' Cancel is checked once per charge that has lines, not once per line.
                    ' Returning here also skips the item and item-group sections.
                    If gCancel Then RaiseEvent CancelEvent() : Return
                    ' The delete comes before the inserts so that this charge's expense lines are
                    ' replaced rather than added to. Each insert below stands alone, so a line
                    ' that fails after the delete leaves the charge with fewer stored lines than
                    ' it has in the list.
                    DeleteChildRecordFromDB("expenselineret", creditcardcharge.TxnID)

                    ' ChildTableEvent is raised once for each charge that has expense lines, after
                    ' that charge's old lines are deleted. Listeners therefore receive the same
                    ' table name again for every such charge. The empty name raised after the
                    ' inner loop closes each one.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' The row counter restarts for each charge, so the first line reports 1.
                    Dim intExpenseRow As Long = 0

                    ' Lines are inserted in list order. SeqNum, when present, is written as given
                    ' and is not renumbered from that order.
                    For Each expenselineret As ExpenseLineRet In creditcardcharge.expenseLineRetList
                        Try
                            ' The counter advances before anything inside the Try can throw, so a
                            ' failed line still uses up its number. For example, three lines with
                            ' the second one failing report rows 1, 2 and 3, and two lines are
                            ' stored.
                            intExpenseRow += 1
                            ' Reports this line's position against the running total. For example,
                            ' the second line of a charge, with a total of 5, reports (2, 5).
                            RaiseEvent ChildRecordEvent(intExpenseRow, intRowExpenseLnRetAdded)

                            ' Resetting both lists for each line keeps one line's columns out of
                            ' the next line's statement.
                            strColumns = ""
                            strValues = ""

                            ' Each expense line gets its own single-row INSERT, with no batching.
                            ' A charge with n expense lines costs one delete plus n separate
                            ' statements.
                            SQLcmd = "INSERT INTO expenselineret ( "

                            ' Positional binding applies here as it does on the charge table: each
                            ' parameter is added in the order its placeholder is appended.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma, so the
                                ' column lists are well-formed only when it is non-empty.
                                If expenselineret.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", expenselineret.TxnLineID))
                                    strColumns += "TxnLineID"
                                    strValues += ":TxnLineID"
                                End If


                                If expenselineret.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", expenselineret.AccountRef_ListID))
                                    strColumns += ",AccountRef_ListID"
                                    strValues += ",:AccountRef_ListID"
                                End If

                                If expenselineret.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", expenselineret.AccountRef_FullName))
                                    strColumns += ",AccountRef_FullName"
                                    strValues += ",:AccountRef_FullName"
                                End If

                                ' Amount is the only expense-line field parsed here. A value
                                ' Convert.ToDecimal cannot read fails this one line, and the
                                ' charge's other expense lines are still inserted.
                                If expenselineret.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(expenselineret.Amount)))
                                    strColumns += ",Amount"
                                    strValues += ",:Amount"
                                End If

                                If expenselineret.Memo <> "" Then
                                    .Parameters.Add(New OracleParameter("Memo", expenselineret.Memo))
                                    strColumns += ",Memo"
                                    strValues += ",:Memo"
                                End If

                                If expenselineret.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", expenselineret.CustomerRef_ListID))
                                    strColumns += ",CustomerRef_ListID"
                                    strValues += ",:CustomerRef_ListID"
                                End If

                                If expenselineret.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", expenselineret.CustomerRef_FullName))
                                    strColumns += ",CustomerRef_FullName"
                                    strValues += ",:CustomerRef_FullName"
                                End If

                                If expenselineret.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", expenselineret.ClassRef_ListID))
                                    strColumns += ",ClassRef_ListID"
                                    strValues += ",:ClassRef_ListID"
                                End If

                                If expenselineret.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", expenselineret.ClassRef_FullName))
                                    strColumns += ",ClassRef_FullName"
                                    strValues += ",:ClassRef_FullName"
                                End If

                                If expenselineret.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", expenselineret.SalesTaxCodeRef_ListID))
                                    strColumns += ",SalesTaxCodeRef_ListID"
                                    strValues += ",:SalesTaxCodeRef_ListID"
                                End If

                                If expenselineret.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", expenselineret.SalesTaxCodeRef_FullName))
                                    strColumns += ",SalesTaxCodeRef_FullName"
                                    strValues += ",:SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is bound as the text received. No set of allowed
                                ' values is checked here, so any spelling reaches the database
                                ' unchanged.
                                If expenselineret.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", expenselineret.BillableStatus))
                                    strColumns += ",BillableStatus"
                                    strValues += ",:BillableStatus"
                                End If

                                If expenselineret.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", expenselineret.SalesRepRef_ListID))
                                    strColumns += ",SalesRepRef_ListID"
                                    strValues += ",:SalesRepRef_ListID"
                                End If

                                If expenselineret.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", expenselineret.SalesRepRef_FullName))
                                    strColumns += ",SalesRepRef_FullName"
                                    strValues += ",:SalesRepRef_FullName"
                                End If

                                ' CustomField1 to CustomField15 are fifteen independent optional
                                ' text columns, and each block differs only in its number. A field
                                ' left empty is omitted, so the insert never writes an empty
                                ' custom field.
                                If expenselineret.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", expenselineret.CustomField1))
                                    strColumns += ",CustomField1"
                                    strValues += ",:CustomField1"
                                End If

                                If expenselineret.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", expenselineret.CustomField2))
                                    strColumns += ",CustomField2"
                                    strValues += ",:CustomField2"
                                End If

                                If expenselineret.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", expenselineret.CustomField3))
                                    strColumns += ",CustomField3"
                                    strValues += ",:CustomField3"
                                End If

                                If expenselineret.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", expenselineret.CustomField4))
                                    strColumns += ",CustomField4"
                                    strValues += ",:CustomField4"
                                End If

                                If expenselineret.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", expenselineret.CustomField5))
                                    strColumns += ",CustomField5"
                                    strValues += ",:CustomField5"
                                End If

                                If expenselineret.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", expenselineret.CustomField6))
                                    strColumns += ",CustomField6"
                                    strValues += ",:CustomField6"
                                End If

                                If expenselineret.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", expenselineret.CustomField7))
                                    strColumns += ",CustomField7"
                                    strValues += ",:CustomField7"
                                End If

                                If expenselineret.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", expenselineret.CustomField8))
                                    strColumns += ",CustomField8"
                                    strValues += ",:CustomField8"
                                End If

                                If expenselineret.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", expenselineret.CustomField9))
                                    strColumns += ",CustomField9"
                                    strValues += ",:CustomField9"
                                End If

                                If expenselineret.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", expenselineret.CustomField10))
                                    strColumns += ",CustomField10"
                                    strValues += ",:CustomField10"
                                End If

                                If expenselineret.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", expenselineret.CustomField11))
                                    strColumns += ",CustomField11"
                                    strValues += ",:CustomField11"
                                End If

                                If expenselineret.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", expenselineret.CustomField12))
                                    strColumns += ",CustomField12"
                                    strValues += ",:CustomField12"
                                End If

                                If expenselineret.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", expenselineret.CustomField13))
                                    strColumns += ",CustomField13"
                                    strValues += ",:CustomField13"
                                End If

                                If expenselineret.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", expenselineret.CustomField14))
                                    strColumns += ",CustomField14"
                                    strValues += ",:CustomField14"
                                End If

                                If expenselineret.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", expenselineret.CustomField15))
                                    strColumns += ",CustomField15"
                                    strValues += ",:CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the line object, not from
                                ' creditcardcharge.TxnID. This method neither fills it nor checks
                                ' it against the charge whose lines were just deleted.
                                If expenselineret.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", expenselineret.PARENT_IDKEY))
                                    strColumns += ",PARENT_IDKEY"
                                    strValues += ",:PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means the line has no sequence number, and the
                                ' column is left out of the insert. Any other value is bound as
                                ' its text form.
                                If expenselineret.SeqNum = -1 Then
                                Else
                                    ' SeqNum.ToString turns a value such as 2 into "2", and any
                                    ' numeric conversion for the column happens in the database.
                                    ' Only -1 is left out, so 0 and other negative values are
                                    ' still written.
                                    .Parameters.Add(New OracleParameter("SeqNum", expenselineret.SeqNum.ToString))
                                    strColumns += ",SeqNum"
                                    strValues += ",:SeqNum"
                                End If

                                ' Example: a line with only TxnLineID, Amount and a SeqNum of 2
                                ' gives "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum )
                                ' VALUES ( :TxnLineID,:Amount,:SeqNum )", with SeqNum bound as
                                ' "2".
                                SQLcmd += strColumns & " ) VALUES ( " & strValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' Dispose is reached only when the insert succeeds. If ExecuteNonQuery
                            ' throws, control passes straight to the Catch below, and the next
                            ' line gets a new command in commandOracle.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Catch ex As Exception
                            ' A failed line is logged with its TxnLineID, and the loop continues
                            ' with the next line of the same charge.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & expenselineret.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)

                            ' NewError receives the "ExpenseLineRet" label and the line's
                            ' TxnLineID. Charge errors use TableNameQB and the charge TxnID
                            ' instead, so this record names the line and not its charge.
                            NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, expenselineret.TxnLineID)

                        End Try
                    Next
                    ' Clears the child table name once this charge's lines have been sent.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            '--------------------------------------------------------------------------------------------- ItemLineRet Table Processing
            For Each creditcardcharge As CreditCardCharge In _creditCardChargeList
                ' The same rules apply as in the expense section. A charge without item lines
                ' keeps its stored item lines, and the delete comes before the inserts.
                If creditcardcharge.itemLineRetList.Count > 0 Then
                    ' As in the expense section, a cancel seen here ends the whole method. Item
                    ' lines of earlier charges are already written, those from this charge on are
                    ' not, and the item-group section does not run.
                    If gCancel Then RaiseEvent CancelEvent() : Return
                    ' This section runs after all expense lines and before the item-group section,
                    ' which writes nested item lines of its own into itemlineret.
                    DeleteChildRecordFromDB("itemlineret", creditcardcharge.TxnID)

                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' intItemRow restarts at 0 for each charge. Row numbers therefore count within
                    ' one charge, while the total passed to ChildRecordEvent spans all charges.
                    Dim intItemRow As Long = 0

                    For Each itemlineret As ItemLineRet In creditcardcharge.itemLineRetList
                        Try
                            intItemRow += 1
                            ' Counted the same way as expense lines, against the item-line total.
                            RaiseEvent ChildRecordEvent(intItemRow, intRowItemLnRetAdded)

                            strColumns = ""
                            strValues = ""

                            ' Item lines use the same single-row INSERT pattern as expense lines,
                            ' but against itemlineret and with a larger column set. Item, site,
                            ' location, serial, lot, quantity, unit and cost columns come before
                            ' the customer, class and tax references.
                            SQLcmd = "INSERT INTO itemlineret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma, so the
                                ' column lists are well-formed only when it is non-empty.
                                If itemlineret.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemlineret.TxnLineID))
                                    strColumns += "TxnLineID"
                                    strValues += ":TxnLineID"
                                End If

                                ' Both halves of the ItemRef pair are optional and tested
                                ' separately. A line can be stored with only the ListID or only
                                ' the FullName.
                                If itemlineret.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemlineret.ItemRef_ListID))
                                    strColumns += ",ItemRef_ListID"
                                    strValues += ",:ItemRef_ListID"
                                End If

                                If itemlineret.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemlineret.ItemRef_FullName))
                                    strColumns += ",ItemRef_FullName"
                                    strValues += ",:ItemRef_FullName"
                                End If

                                If itemlineret.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemlineret.SalesRepRef_ListID))
                                    strColumns += ",SalesRepRef_ListID"
                                    strValues += ",:SalesRepRef_ListID"
                                End If

                                If itemlineret.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemlineret.SalesRepRef_FullName))
                                    strColumns += ",SalesRepRef_FullName"
                                    strValues += ",:SalesRepRef_FullName"
                                End If

                                ' InvSiteRef and InvSiteLocRef are separate pairs. A line can
                                ' carry a site without a location, and each of the four columns is
                                ' included only when its own text is non-empty.
                                If itemlineret.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemlineret.InvSiteRef_ListID))
                                    strColumns += ",InvSiteRef_ListID"
                                    strValues += ",:InvSiteRef_ListID"
                                End If

                                If itemlineret.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemlineret.InvSiteRef_FullName))
                                    strColumns += ",InvSiteRef_FullName"
                                    strValues += ",:InvSiteRef_FullName"
                                End If

                                If itemlineret.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemlineret.InvSiteLocRef_ListID))
                                    strColumns += ",InvSiteLocRef_ListID"
                                    strValues += ",:InvSiteLocRef_ListID"
                                End If

                                If itemlineret.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemlineret.InvSiteLocRef_FullName))
                                    strColumns += ",InvSiteLocRef_FullName"
                                    strValues += ",:InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are bound as text and are independent
                                ' of each other. Nothing here stops a line from carrying both.
                                If itemlineret.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", itemlineret.SerialNumber))
                                    strColumns += ",SerialNumber"
                                    strValues += ",:SerialNumber"
                                End If

                                If itemlineret.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", itemlineret.LotNumber))
                                    strColumns += ",LotNumber"
                                    strValues += ",:LotNumber"
                                End If

                                ' Desc is stored in the column named Description, because DESC is
                                ' an SQL keyword. The parameter uses the column's name.
                                If itemlineret.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemlineret.Desc))
                                    strColumns += ",Description"
                                    strValues += ",:Description"
                                End If

                                ' Quantity, Cost and Amount are parsed with Convert.ToDecimal
                                ' under the current culture. Unreadable text fails only this line.
                                If itemlineret.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemlineret.Quantity)))
                                    strColumns += ",Quantity"
                                    strValues += ",:Quantity"
                                End If

                                ' UnitOfMeasure is text, and the OverrideUOMSetRef pair below is
                                ' optional on its own. A line can name a unit without naming a
                                ' unit set.
                                If itemlineret.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemlineret.UnitOfMeasure))
                                    strColumns += ",UnitOfMeasure"
                                    strValues += ",:UnitOfMeasure"
                                End If

                                If itemlineret.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemlineret.OverrideUOMSetRef_ListID))
                                    strColumns += ",OverrideUOMSetRef_ListID"
                                    strValues += ",:OverrideUOMSetRef_ListID"
                                End If

                                If itemlineret.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemlineret.OverrideUOMSetRef_FullName))
                                    strColumns += ",OverrideUOMSetRef_FullName"
                                    strValues += ",:OverrideUOMSetRef_FullName"
                                End If

                                If itemlineret.Cost <> "" Then
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemlineret.Cost)))
                                    strColumns += ",Cost"
                                    strValues += ",:Cost"
                                End If

                                If itemlineret.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemlineret.Amount)))
                                    strColumns += ",Amount"
                                    strValues += ",:Amount"
                                End If

                                If itemlineret.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemlineret.CustomerRef_ListID))
                                    strColumns += ",CustomerRef_ListID"
                                    strValues += ",:CustomerRef_ListID"
                                End If

                                If itemlineret.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemlineret.CustomerRef_FullName))
                                    strColumns += ",CustomerRef_FullName"
                                    strValues += ",:CustomerRef_FullName"
                                End If

                                If itemlineret.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", itemlineret.ClassRef_ListID))
                                    strColumns += ",ClassRef_ListID"
                                    strValues += ",:ClassRef_ListID"
                                End If

                                If itemlineret.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", itemlineret.ClassRef_FullName))
                                    strColumns += ",ClassRef_FullName"
                                    strValues += ",:ClassRef_FullName"
                                End If

                                If itemlineret.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemlineret.SalesTaxCodeRef_ListID))
                                    strColumns += ",SalesTaxCodeRef_ListID"
                                    strValues += ",:SalesTaxCodeRef_ListID"
                                End If

                                If itemlineret.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemlineret.SalesTaxCodeRef_FullName))
                                    strColumns += ",SalesTaxCodeRef_FullName"
                                    strValues += ",:SalesTaxCodeRef_FullName"
                                End If

                                If itemlineret.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", itemlineret.BillableStatus))
                                    strColumns += ",BillableStatus"
                                    strValues += ",:BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are tested separately. A line
                                ' can be stored with a linked transaction and no linked line, or
                                ' the reverse.
                                If itemlineret.LinkedTxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", itemlineret.LinkedTxnID))
                                    strColumns += ",LinkedTxnID"
                                    strValues += ",:LinkedTxnID"
                                End If

                                If itemlineret.LinkedTxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemlineret.LinkedTxnLineID))
                                    strColumns += ",LinkedTxnLineID"
                                    strValues += ",:LinkedTxnLineID"
                                End If

                                ' These are the same fifteen custom text fields as on expense
                                ' lines, each omitted when empty.
                                If itemlineret.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemlineret.CustomField1))
                                    strColumns += ",CustomField1"
                                    strValues += ",:CustomField1"
                                End If

                                If itemlineret.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemlineret.CustomField2))
                                    strColumns += ",CustomField2"
                                    strValues += ",:CustomField2"
                                End If

                                If itemlineret.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemlineret.CustomField3))
                                    strColumns += ",CustomField3"
                                    strValues += ",:CustomField3"
                                End If

                                If itemlineret.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemlineret.CustomField4))
                                    strColumns += ",CustomField4"
                                    strValues += ",:CustomField4"
                                End If

                                If itemlineret.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemlineret.CustomField5))
                                    strColumns += ",CustomField5"
                                    strValues += ",:CustomField5"
                                End If

                                If itemlineret.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemlineret.CustomField6))
                                    strColumns += ",CustomField6"
                                    strValues += ",:CustomField6"
                                End If

                                If itemlineret.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemlineret.CustomField7))
                                    strColumns += ",CustomField7"
                                    strValues += ",:CustomField7"
                                End If

                                If itemlineret.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemlineret.CustomField8))
                                    strColumns += ",CustomField8"
                                    strValues += ",:CustomField8"
                                End If

                                If itemlineret.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemlineret.CustomField9))
                                    strColumns += ",CustomField9"
                                    strValues += ",:CustomField9"
                                End If

                                If itemlineret.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemlineret.CustomField10))
                                    strColumns += ",CustomField10"
                                    strValues += ",:CustomField10"
                                End If

                                If itemlineret.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemlineret.CustomField11))
                                    strColumns += ",CustomField11"
                                    strValues += ",:CustomField11"
                                End If

                                If itemlineret.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemlineret.CustomField12))
                                    strColumns += ",CustomField12"
                                    strValues += ",:CustomField12"
                                End If

                                If itemlineret.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemlineret.CustomField13))
                                    strColumns += ",CustomField13"
                                    strValues += ",:CustomField13"
                                End If

                                If itemlineret.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemlineret.CustomField14))
                                    strColumns += ",CustomField14"
                                    strValues += ",:CustomField14"
                                End If

                                If itemlineret.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemlineret.CustomField15))
                                    strColumns += ",CustomField15"
                                    strValues += ",:CustomField15"
                                End If

                                ' As on expense lines, PARENT_IDKEY is written as the line object
                                ' carries it. It is not set from the charge's TxnID here.
                                If itemlineret.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemlineret.PARENT_IDKEY))
                                    strColumns += ",PARENT_IDKEY"
                                    strValues += ",:PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is left out when empty, so a standalone item
                                ' line is stored without it.
                                If itemlineret.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemlineret.GroupPARENT_IDKEY))
                                    strColumns += ",GroupPARENT_IDKEY"
                                    strValues += ",:GroupPARENT_IDKEY"
                                End If

                                If itemlineret.SeqNum = -1 Then
                                Else
                                    ' Bound as text, as on expense lines.
                                    .Parameters.Add(New OracleParameter("SeqNum", itemlineret.SeqNum.ToString))
                                    strColumns += ",SeqNum"
                                    strValues += ",:SeqNum"
                                End If

                                ' Example: an item line with TxnLineID, ItemRef_ListID and
                                ' Quantity filled and a SeqNum of -1 gives "INSERT INTO
                                ' itemlineret ( TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' :TxnLineID,:ItemRef_ListID,:Quantity )". Its three parameters
                                ' are added in that order.
                                SQLcmd += strColumns & " ) VALUES ( " & strValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' As on expense lines, Dispose runs only after a successful insert. On
                            ' failure, control jumps to the Catch.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Catch ex As Exception
                            ' A failed item line is logged, and the loop continues with the next
                            ' line of the same charge.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemlineret.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)

                            ' The error record carries the "ItemLineRet" label and the failing
                            ' line's TxnLineID.
                            NewError("ItemLineRet", "Populating Oracle  db", ex.Message, itemlineret.TxnLineID)

                        End Try
                    Next
                    ' Raised after the charge's last item line, whether or not any of its lines
                    ' failed.
                    RaiseEvent ChildTableEvent("")
                End If
            Next


            '--------------------------------------------------------------------------------------------- ItemGroupLineRet Table Processing
            For Each creditcardcharge As CreditCardCharge In _creditCardChargeList
                ' The same rule applies: a charge without item-group lines keeps whatever group
                ' lines are stored for it.
                If creditcardcharge.itemGroupLineRetList.Count > 0 Then
                    ' A cancel here leaves the expense and item lines of every charge already
                    ' written. Group lines exist only for charges handled before this one.
                    If gCancel Then RaiseEvent CancelEvent() : Return
                    ' The delete is called with the charge's TxnID here, and with a group's
                    ' TxnLineID for nested lines further down. Which column each value is matched
                    ' against is decided inside DeleteChildRecordFromDB.
                    DeleteChildRecordFromDB("itemgrouplineret", creditcardcharge.TxnID)

                    ' The event and error labels use "ItemGroupLine", while the table is
                    ' itemgrouplineret.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' The counter counts group lines only. A group with several nested item lines
                    ' still advances it by one.
                    Dim intItemGroupRow As Long = 0

                    For Each itemgrouplineret As ItemGroupLineRet In creditcardcharge.itemGroupLineRetList
                        Try
                            intItemGroupRow += 1
                            ' Only group lines are counted. The nested item lines below raise no
                            ' ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(intItemGroupRow, intRowItemGrouplnRetAdded)

                            strColumns = ""
                            strValues = ""

                            ' Each group line is one INSERT into itemgrouplineret, followed by the
                            ' delete and re-insert of its own nested item lines. A group and its
                            ' children are written together, not in separate passes.
                            SQLcmd = "INSERT INTO itemgrouplineret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma, so the
                                ' column lists are well-formed only when it is non-empty. The
                                ' group's TxnLineID is also the key for the nested delete below.
                                If itemgrouplineret.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemgrouplineret.TxnLineID))
                                    strColumns += "TxnLineID"
                                    strValues += ":TxnLineID"
                                End If

                                If itemgrouplineret.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemgrouplineret.ItemRef_ListID))
                                    strColumns += ",ItemRef_ListID"
                                    strValues += ",:ItemRef_ListID"
                                End If

                                If itemgrouplineret.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemgrouplineret.ItemRef_FullName))
                                    strColumns += ",ItemRef_FullName"
                                    strValues += ",:ItemRef_FullName"
                                End If

                                ' A group line can carry both an ItemRef pair and an ItemGroupRef
                                ' pair. Each of the four columns is included only when its own
                                ' text is non-empty.
                                If itemgrouplineret.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", itemgrouplineret.ItemGroupRef_ListID))
                                    strColumns += ",ItemGroupRef_ListID"
                                    strValues += ",:ItemGroupRef_ListID"
                                End If

                                If itemgrouplineret.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", itemgrouplineret.ItemGroupRef_FullName))
                                    strColumns += ",ItemGroupRef_FullName"
                                    strValues += ",:ItemGroupRef_FullName"
                                End If

                                ' Desc maps to the Description column here too, and the parameter
                                ' is named after the column.
                                If itemgrouplineret.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemgrouplineret.Desc))
                                    strColumns += ",Description"
                                    strValues += ",:Description"
                                End If

                                ' Quantity and TotalAmount are the only decimals on a group line.
                                ' This statement has no Cost or Amount column.
                                If itemgrouplineret.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemgrouplineret.Quantity)))
                                    strColumns += ",Quantity"
                                    strValues += ",:Quantity"
                                End If

                                If itemgrouplineret.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemgrouplineret.UnitOfMeasure))
                                    strColumns += ",UnitOfMeasure"
                                    strValues += ",:UnitOfMeasure"
                                End If

                                If itemgrouplineret.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemgrouplineret.OverrideUOMSetRef_ListID))
                                    strColumns += ",OverrideUOMSetRef_ListID"
                                    strValues += ",:OverrideUOMSetRef_ListID"
                                End If

                                If itemgrouplineret.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemgrouplineret.OverrideUOMSetRef_FullName))
                                    strColumns += ",OverrideUOMSetRef_FullName"
                                    strValues += ",:OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount is parsed with the same culture rule as the other
                                ' decimals. Unreadable text skips this group and its nested lines.
                                If itemgrouplineret.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(itemgrouplineret.TotalAmount)))
                                    strColumns += ",TotalAmount"
                                    strValues += ",:TotalAmount"
                                End If

                                ' Group lines carry the same fifteen optional custom text fields,
                                ' each omitted when empty.
                                If itemgrouplineret.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemgrouplineret.CustomField1))
                                    strColumns += ",CustomField1"
                                    strValues += ",:CustomField1"
                                End If

                                If itemgrouplineret.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemgrouplineret.CustomField2))
                                    strColumns += ",CustomField2"
                                    strValues += ",:CustomField2"
                                End If

                                If itemgrouplineret.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemgrouplineret.CustomField3))
                                    strColumns += ",CustomField3"
                                    strValues += ",:CustomField3"
                                End If

                                If itemgrouplineret.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemgrouplineret.CustomField4))
                                    strColumns += ",CustomField4"
                                    strValues += ",:CustomField4"
                                End If

                                If itemgrouplineret.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemgrouplineret.CustomField5))
                                    strColumns += ",CustomField5"
                                    strValues += ",:CustomField5"
                                End If

                                If itemgrouplineret.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemgrouplineret.CustomField6))
                                    strColumns += ",CustomField6"
                                    strValues += ",:CustomField6"
                                End If

                                If itemgrouplineret.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemgrouplineret.CustomField7))
                                    strColumns += ",CustomField7"
                                    strValues += ",:CustomField7"
                                End If

                                If itemgrouplineret.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemgrouplineret.CustomField8))
                                    strColumns += ",CustomField8"
                                    strValues += ",:CustomField8"
                                End If

                                If itemgrouplineret.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemgrouplineret.CustomField9))
                                    strColumns += ",CustomField9"
                                    strValues += ",:CustomField9"
                                End If

                                If itemgrouplineret.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemgrouplineret.CustomField10))
                                    strColumns += ",CustomField10"
                                    strValues += ",:CustomField10"
                                End If

                                If itemgrouplineret.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemgrouplineret.CustomField11))
                                    strColumns += ",CustomField11"
                                    strValues += ",:CustomField11"
                                End If

                                If itemgrouplineret.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemgrouplineret.CustomField12))
                                    strColumns += ",CustomField12"
                                    strValues += ",:CustomField12"
                                End If

                                If itemgrouplineret.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemgrouplineret.CustomField13))
                                    strColumns += ",CustomField13"
                                    strValues += ",:CustomField13"
                                End If

                                If itemgrouplineret.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemgrouplineret.CustomField14))
                                    strColumns += ",CustomField14"
                                    strValues += ",:CustomField14"
                                End If

                                If itemgrouplineret.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemgrouplineret.CustomField15))
                                    strColumns += ",CustomField15"
                                    strValues += ",:CustomField15"
                                End If

                                ' The group line's PARENT_IDKEY is written as the object carries
                                ' it. Nothing here ties it to the charge's TxnID.
                                If itemgrouplineret.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemgrouplineret.PARENT_IDKEY))
                                    strColumns += ",PARENT_IDKEY"
                                    strValues += ",:PARENT_IDKEY"
                                End If

                                ' Group lines have no GroupPARENT_IDKEY column in this statement.
                                ' SeqNum is the last optional column and is left out at -1.
                                If itemgrouplineret.SeqNum = -1 Then
                                Else
                                    .Parameters.Add(New OracleParameter("SeqNum", itemgrouplineret.SeqNum.ToString))
                                    strColumns += ",SeqNum"
                                    strValues += ",:SeqNum"
                                End If

                                ' Example: a group with TxnLineID, ItemGroupRef_ListID and
                                ' TotalAmount filled and a SeqNum of -1 gives "INSERT INTO
                                ' itemgrouplineret ( TxnLineID,ItemGroupRef_ListID,TotalAmount )
                                ' VALUES ( :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                                SQLcmd += strColumns & " ) VALUES ( " & strValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' The group row is written before its nested item lines. If this
                            ' insert fails, the delete and the nested inserts are skipped for this
                            ' group.
                            commandOracle.ExecuteNonQuery()
                            ' Nested lines are touched only after this point, so a group row is
                            ' always written before its children are rewritten.
                            commandOracle.Dispose()

                            'DELETE ANY GROUPED CHILD RECORDS
                            '=================================
                            'IF THIS ITEM IS GROUPED, THEN DELETE THE CHILDREN AND REPOPULATE
                            DeleteChildRecordFromDB("itemlineret", itemgrouplineret.TxnLineID)

                            ' Nested item lines share the group's Try block, so the first failure
                            ' stops the rest of this group's lines. Lines already inserted stay.
                            ' They use the same columns as standalone item lines and the same
                            ' positional binding.
                            For Each itemlineret As ItemLineRet In itemgrouplineret.itemLineRetList
                                ' The two lists are reused for each nested line, replacing the
                                ' group's own lists. The group statement has already run, so
                                ' nothing further needs them.
                                strColumns = ""
                                strValues = ""

                                ' Nested lines go into the same itemlineret table as standalone
                                ' item lines. Nothing in this statement marks them as nested apart
                                ' from the column values the line object carries.
                                SQLcmd = "INSERT INTO itemlineret ( "

                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' As with standalone lines, an empty TxnLineID leaves the
                                    ' column list starting with a comma. The resulting statement
                                    ' fails, which also ends the rest of this group's nested
                                    ' lines.
                                    If itemlineret.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", itemlineret.TxnLineID))
                                        strColumns += "TxnLineID"
                                        strValues += ":TxnLineID"
                                    End If

                                    If itemlineret.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", itemlineret.ItemRef_ListID))
                                        strColumns += ",ItemRef_ListID"
                                        strValues += ",:ItemRef_ListID"
                                    End If

                                    If itemlineret.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", itemlineret.ItemRef_FullName))
                                        strColumns += ",ItemRef_FullName"
                                        strValues += ",:ItemRef_FullName"
                                    End If

                                    If itemlineret.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemlineret.SalesRepRef_ListID))
                                        strColumns += ",SalesRepRef_ListID"
                                        strValues += ",:SalesRepRef_ListID"
                                    End If

                                    If itemlineret.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemlineret.SalesRepRef_FullName))
                                        strColumns += ",SalesRepRef_FullName"
                                        strValues += ",:SalesRepRef_FullName"
                                    End If

                                    If itemlineret.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemlineret.InvSiteRef_ListID))
                                        strColumns += ",InvSiteRef_ListID"
                                        strValues += ",:InvSiteRef_ListID"
                                    End If

                                    If itemlineret.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemlineret.InvSiteRef_FullName))
                                        strColumns += ",InvSiteRef_FullName"
                                        strValues += ",:InvSiteRef_FullName"
                                    End If

                                    If itemlineret.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemlineret.InvSiteLocRef_ListID))
                                        strColumns += ",InvSiteLocRef_ListID"
                                        strValues += ",:InvSiteLocRef_ListID"
                                    End If

                                    If itemlineret.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemlineret.InvSiteLocRef_FullName))
                                        strColumns += ",InvSiteLocRef_FullName"
                                        strValues += ",:InvSiteLocRef_FullName"
                                    End If

                                    If itemlineret.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", itemlineret.SerialNumber))
                                        strColumns += ",SerialNumber"
                                        strValues += ",:SerialNumber"
                                    End If

                                    If itemlineret.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", itemlineret.LotNumber))
                                        strColumns += ",LotNumber"
                                        strValues += ",:LotNumber"
                                    End If

                                    If itemlineret.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", itemlineret.Desc))
                                        strColumns += ",Description"
                                        strValues += ",:Description"
                                    End If

                                    ' Quantity, Cost and Amount are parsed as on standalone item
                                    ' lines. A value that fails to parse throws into the group's
                                    ' Catch, so the rest of this group's nested lines are not
                                    ' written.
                                    If itemlineret.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemlineret.Quantity)))
                                        strColumns += ",Quantity"
                                        strValues += ",:Quantity"
                                    End If

                                    If itemlineret.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", itemlineret.UnitOfMeasure))
                                        strColumns += ",UnitOfMeasure"
                                        strValues += ",:UnitOfMeasure"
                                    End If

                                    If itemlineret.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemlineret.OverrideUOMSetRef_ListID))
                                        strColumns += ",OverrideUOMSetRef_ListID"
                                        strValues += ",:OverrideUOMSetRef_ListID"
                                    End If

                                    If itemlineret.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemlineret.OverrideUOMSetRef_FullName))
                                        strColumns += ",OverrideUOMSetRef_FullName"
                                        strValues += ",:OverrideUOMSetRef_FullName"
                                    End If

                                    If itemlineret.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemlineret.Cost)))
                                        strColumns += ",Cost"
                                        strValues += ",:Cost"
                                    End If

                                    If itemlineret.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemlineret.Amount)))
                                        strColumns += ",Amount"
                                        strValues += ",:Amount"
                                    End If

                                    If itemlineret.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemlineret.CustomerRef_ListID))
                                        strColumns += ",CustomerRef_ListID"
                                        strValues += ",:CustomerRef_ListID"
                                    End If

                                    If itemlineret.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemlineret.CustomerRef_FullName))
                                        strColumns += ",CustomerRef_FullName"
                                        strValues += ",:CustomerRef_FullName"
                                    End If

                                    If itemlineret.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", itemlineret.ClassRef_ListID))
                                        strColumns += ",ClassRef_ListID"
                                        strValues += ",:ClassRef_ListID"
                                    End If

                                    If itemlineret.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", itemlineret.ClassRef_FullName))
                                        strColumns += ",ClassRef_FullName"
                                        strValues += ",:ClassRef_FullName"
                                    End If

                                    If itemlineret.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemlineret.SalesTaxCodeRef_ListID))
                                        strColumns += ",SalesTaxCodeRef_ListID"
                                        strValues += ",:SalesTaxCodeRef_ListID"
                                    End If

                                    If itemlineret.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemlineret.SalesTaxCodeRef_FullName))
                                        strColumns += ",SalesTaxCodeRef_FullName"
                                        strValues += ",:SalesTaxCodeRef_FullName"
                                    End If

                                    If itemlineret.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", itemlineret.BillableStatus))
                                        strColumns += ",BillableStatus"
                                        strValues += ",:BillableStatus"
                                    End If

                                    If itemlineret.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", itemlineret.LinkedTxnID))
                                        strColumns += ",LinkedTxnID"
                                        strValues += ",:LinkedTxnID"
                                    End If

                                    If itemlineret.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemlineret.LinkedTxnLineID))
                                        strColumns += ",LinkedTxnLineID"
                                        strValues += ",:LinkedTxnLineID"
                                    End If

                                    If itemlineret.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", itemlineret.CustomField1))
                                        strColumns += ",CustomField1"
                                        strValues += ",:CustomField1"
                                    End If

                                    If itemlineret.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", itemlineret.CustomField2))
                                        strColumns += ",CustomField2"
                                        strValues += ",:CustomField2"
                                    End If

                                    If itemlineret.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", itemlineret.CustomField3))
                                        strColumns += ",CustomField3"
                                        strValues += ",:CustomField3"
                                    End If

                                    If itemlineret.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", itemlineret.CustomField4))
                                        strColumns += ",CustomField4"
                                        strValues += ",:CustomField4"
                                    End If

                                    If itemlineret.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", itemlineret.CustomField5))
                                        strColumns += ",CustomField5"
                                        strValues += ",:CustomField5"
                                    End If

                                    If itemlineret.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", itemlineret.CustomField6))
                                        strColumns += ",CustomField6"
                                        strValues += ",:CustomField6"
                                    End If

                                    If itemlineret.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", itemlineret.CustomField7))
                                        strColumns += ",CustomField7"
                                        strValues += ",:CustomField7"
                                    End If

                                    If itemlineret.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", itemlineret.CustomField8))
                                        strColumns += ",CustomField8"
                                        strValues += ",:CustomField8"
                                    End If

                                    If itemlineret.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", itemlineret.CustomField9))
                                        strColumns += ",CustomField9"
                                        strValues += ",:CustomField9"
                                    End If

                                    If itemlineret.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", itemlineret.CustomField10))
                                        strColumns += ",CustomField10"
                                        strValues += ",:CustomField10"
                                    End If

                                    If itemlineret.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", itemlineret.CustomField11))
                                        strColumns += ",CustomField11"
                                        strValues += ",:CustomField11"
                                    End If

                                    If itemlineret.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", itemlineret.CustomField12))
                                        strColumns += ",CustomField12"
                                        strValues += ",:CustomField12"
                                    End If

                                    If itemlineret.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", itemlineret.CustomField13))
                                        strColumns += ",CustomField13"
                                        strValues += ",:CustomField13"
                                    End If

                                    If itemlineret.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", itemlineret.CustomField14))
                                        strColumns += ",CustomField14"
                                        strValues += ",:CustomField14"
                                    End If

                                    If itemlineret.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", itemlineret.CustomField15))
                                        strColumns += ",CustomField15"
                                        strValues += ",:CustomField15"
                                    End If

                                    If itemlineret.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemlineret.PARENT_IDKEY))
                                        strColumns += ",PARENT_IDKEY"
                                        strValues += ",:PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY comes from the nested line object and is
                                    ' not filled from the group's TxnLineID here. It is written
                                    ' only if the line already carries it.
                                    If itemlineret.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemlineret.GroupPARENT_IDKEY))
                                        strColumns += ",GroupPARENT_IDKEY"
                                        strValues += ",:GroupPARENT_IDKEY"
                                    End If

                                    If itemlineret.SeqNum = -1 Then
                                    Else
                                        .Parameters.Add(New OracleParameter("SeqNum", itemlineret.SeqNum.ToString))
                                        strColumns += ",SeqNum"
                                        strValues += ",:SeqNum"
                                    End If

                                    ' SQLcmd now holds this nested statement, and that is the text
                                    ' the group's error log shows if this line fails.
                                    SQLcmd += strColumns & " ) VALUES ( " & strValues & " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLcmd
                                End With
                                ' Each nested insert runs as its own statement. Nested lines raise
                                ' no progress events and are not added to any total.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()

                            Next
                        Catch ex As Exception
                            ' The log names the group's TxnLineID even when the failing statement
                            ' was a nested item line. In that case SQLcmd holds the nested line's
                            ' text.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemgrouplineret.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)

                            ' Recorded with an empty id, so the group's TxnLineID appears only in
                            ' the log entry above.
                            NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, "")
                        End Try
                    Next
                    ' Clears the child table name once this charge's group lines have been sent.
                    RaiseEvent ChildTableEvent("")
                End If
            Next


            'END DEAL WITH SUB-TABLE PULL    -----------------------------------------

        End If
    End Sub
#End Region

End Class 'CreditCardCharges
