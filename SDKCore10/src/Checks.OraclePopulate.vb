Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Checks

#Region "Oracle"
    ''' <summary>
    ''' Writes the checks in two phases. First, every header row in checks is updated or inserted.
    ''' Then, if gSupportSubTablesPopulate is on, each child table is refilled in its own pass over
    ''' all the checks. A failing row is logged and passed to NewError, and the loop carries on with
    ''' the next row. A cancel returns at once and leaves everything already written in place.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _checkList As List(Of Check))
        ' One command string serves the header pass and all four child passes. Each build
        ' reassigns it from a fresh "UPDATE" or "INSERT" prefix before appending fragments, so no
        ' text carries over into the next statement.
        Dim sSQLCmd As String = ""
        ' The existence query text is the same for every check because TxnID travels as a bind
        ' variable. Only the parameter value changes between checks.
        Dim sSQLIndex As String = ""
        ' Columns and values are built in step. Each present field appends its column name here
        ' and its ":name" placeholder to sSQLValues, so the Nth column always pairs with the Nth
        ' placeholder and the Nth parameter added.
        Dim sSQLColumns As String = ""
        ' The ":name" form is the ODP.NET bind-variable syntax. Each placeholder text matches the
        ' parameter name added beside it, although binding follows position, not name.
        Dim sSQLValues As String = ""
        ' Declared Object because ExecuteScalar returns Object, so the comparison with zero below
        ' is late-bound. This value survives from one check to the next and is only refreshed when
        ' the lookup runs.
        Dim existingCount As Object = 0
        ' These hold the child-row totals across all checks. They are summed during the header
        ' pass and passed as the total to ChildRecordEvent.
        Dim linkedTxnCount As Long = 0, expenseLineRetCount As Long = 0, itemLineRetCount As Long = 0, itemGroupLineRetCount As Long = 0

        ' For Each over a Nothing list throws before the first Try, so that error is not caught
        ' here. An empty list skips this pass and every child pass, and no event is raised.
        For Each chk As Check In _checkList
            ' The lookup, the statement build and the execute all sit inside this Try. A failure
            ' in any of them stays confined to this check, and the child-count additions at the
            ' end of the Try are skipped.
            Try
                ' Status is raised before the cancel test. A cancelled run therefore still reports
                ' "Sending to database: Check" once for the check it stops at.
                RaiseEvent StatusEvent("Sending to database: Check")
                ' Cancel is checked before any statement for this check. In this pass a check is
                ' therefore never left half-done by a cancel, and the checks before it stay
                ' written.
                If gCancel Then
                    ' The Return skips the child passes as well. A cancel during the header pass
                    ' writes no child rows in this call, even for checks whose headers were
                    ' already written.
                    RaiseEvent CancelEvent()
                    Return
                End If
                'If the TxnID already exists in the db then update the row, else insert a row
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' TxnID is sent as a bind variable rather than placed in the SQL text.
                    sSQLIndex = "SELECT COUNT(*) FROM checks WHERE TxnID = :TxnID"
                    ' The lookup uses the shared commandOracle field and the connection in
                    ' oConnOracle. Nothing in this method opens that connection, so it must
                    ' already be open when the method is called.
                    commandOracle = New OracleCommand(sSQLIndex, oConnOracle)
                    ' There is a single placeholder here, so binding by position and binding by
                    ' name give the same result.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", chk.TxnID))
                    ' COUNT(*) with no GROUP BY always returns exactly one row, so ExecuteScalar
                    ' sets existingCount to a number here and never to Nothing. Example: when
                    ' gSupportUserDataField is False, gAppendData is non-empty and
                    ' gTableHasRecords is False, this line never runs, existingCount stays 0 and
                    ' every check is inserted.
                    existingCount = commandOracle.ExecuteScalar()
                    ' If ExecuteScalar throws, this Dispose is skipped. The Catch then disposes
                    ' the same command through the shared field.
                    commandOracle.Dispose()
                End If
                ' Any count above zero takes the update path. The update's WHERE clause matches
                ' every row with this TxnID.
                If existingCount > 0 Then
                    ' Only non-empty fields become SET items. On update, an empty string leaves
                    ' the stored column as it is rather than clearing it.
                    sSQLCmd = "UPDATE checks Set "
                    ' The update gets a new command instead of reusing the lookup command. The
                    ' lookup's TxnID parameter therefore cannot sit at the front of the update's
                    ' positional list.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' The first SET item carries no leading comma and every later one does.
                        ' When TimeCreated is empty, the comma left in front is removed before the
                        ' WHERE is appended.
                        If chk.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The Catch below then skips
                            ' this check's header and logs it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(chk.TimeCreated)))
                            ' Example: with only TimeCreated and Memo set, the text so far is
                            ' "UPDATE checks Set TimeCreated=:TimeCreated,Memo=:Memo", and the
                            ' parameters are TimeCreated then Memo.
                            sSQLCmd = sSQLCmd & "TimeCreated=:TimeCreated"
                        End If
                        ' Example: if TimeModified is the only date present, the text becomes
                        ' "UPDATE checks Set ,TimeModified=:TimeModified". The stray comma is
                        ' removed by the Replace further down.
                        If chk.TimeModified <> "" Then
                            ' TimeModified is bound as a DateTime, so the column receives a
                            ' converted date value rather than the arrived text. A date-only
                            ' string converts to midnight of that day.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(chk.TimeModified)))
                            sSQLCmd = sSQLCmd & ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the raw string with no conversion. Whatever
                        ' text arrives is what Oracle is asked to store.
                        If chk.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", chk.EditSequence))
                            sSQLCmd = sSQLCmd & ",EditSequence=:EditSequence"
                        End If
                        ' TxnNumber is bound as a string, not as a number. If the column is
                        ' numeric, the conversion is left to Oracle, and text it cannot convert
                        ' makes the execute fail for this check.
                        If chk.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", chk.TxnNumber))
                            sSQLCmd = sSQLCmd & ",TxnNumber=:TxnNumber"
                        End If
                        ' The ListID and FullName of a reference are tested separately. An update
                        ' that carries only one of them changes that column and leaves the other
                        ' as stored.
                        If chk.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", chk.AccountRef_ListID))
                            sSQLCmd = sSQLCmd & ",AccountRef_ListID=:AccountRef_ListID"
                        End If
                        ' Example: a stored row with AccountRef_ListID A and FullName X receives
                        ' only a new ListID B. It ends up with B and X side by side.
                        If chk.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", chk.AccountRef_FullName))
                            sSQLCmd = sSQLCmd & ",AccountRef_FullName=:AccountRef_FullName"
                        End If
                        ' The payee reference follows the same pairing rule: either half can
                        ' change without the other.
                        If chk.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", chk.PayeeEntityRef_ListID))
                            sSQLCmd = sSQLCmd & ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        ' PayeeEntityRef_FullName is bound as text exactly as it arrives. No
                        ' trimming or case change happens here.
                        If chk.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", chk.PayeeEntityRef_FullName))
                            sSQLCmd = sSQLCmd & ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        ' RefNumber is text. An empty RefNumber leaves the stored one in place, so
                        ' an update cannot blank it.
                        If chk.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", chk.RefNumber))
                            sSQLCmd = sSQLCmd & ",RefNumber=:RefNumber"
                        End If
                        ' TxnDate is converted like the two timestamps. A value that does not
                        ' parse abandons this check's whole header update, not just this column.
                        If chk.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(chk.TxnDate)))
                            sSQLCmd = sSQLCmd & ",TxnDate=:TxnDate"
                        End If
                        ' Because empty fields are skipped, an update can never set Amount to
                        ' NULL. Sending "0" is the only way to write zero.
                        If chk.Amount <> "" Then
                            ' Convert.ToDecimal also uses the current culture. Under en-US,
                            ' "1,234.50" becomes 1234.50. Text that does not parse throws, and the
                            ' check is skipped and logged.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(chk.Amount)))
                            sSQLCmd = sSQLCmd & ",Amount=:Amount"
                        End If
                        ' The currency ListID and FullName are independent SET items, like every
                        ' other reference pair in this statement.
                        If chk.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", chk.CurrencyRef_ListID))
                            sSQLCmd = sSQLCmd & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        ' CurrencyRef_FullName is bound as text. If it is empty, the stored name
                        ' stays even when CurrencyRef_ListID changes.
                        If chk.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", chk.CurrencyRef_FullName))
                            sSQLCmd = sSQLCmd & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is converted to Decimal, which keeps every digit the text
                        ' carries. No rounding is applied before binding.
                        If chk.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(chk.ExchangeRate)))
                            sSQLCmd = sSQLCmd & ",ExchangeRate=:ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is parsed the same way as Amount. It is bound
                        ' separately, so the two amounts are never checked against each other or
                        ' against ExchangeRate.
                        If chk.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(chk.AmountInHomeCurrency)))
                            sSQLCmd = sSQLCmd & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        ' Memo is bound unchanged. A value longer than the column allows makes
                        ' Oracle reject the statement, and the Catch logs the failure and skips
                        ' this check's header.
                        If chk.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", chk.Memo))
                            sSQLCmd = sSQLCmd & ",Memo=:Memo"
                        End If
                        If chk.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", chk.Address_Addr1))
                            sSQLCmd = sSQLCmd & ",Address_Addr1=:Address_Addr1"
                        End If
                        ' Addr2 to Addr5 each follow the rule for Addr1. Every line is updated
                        ' only when its new text is non-empty.
                        If chk.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", chk.Address_Addr2))
                            sSQLCmd = sSQLCmd & ",Address_Addr2=:Address_Addr2"
                        End If
                        If chk.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", chk.Address_Addr3))
                            sSQLCmd = sSQLCmd & ",Address_Addr3=:Address_Addr3"
                        End If
                        If chk.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", chk.Address_Addr4))
                            sSQLCmd = sSQLCmd & ",Address_Addr4=:Address_Addr4"
                        End If
                        If chk.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", chk.Address_Addr5))
                            sSQLCmd = sSQLCmd & ",Address_Addr5=:Address_Addr5"
                        End If
                        ' City, State, PostalCode, Country and Note follow the same rule. A blank
                        ' part of the new address never clears the stored part.
                        If chk.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", chk.Address_City))
                            sSQLCmd = sSQLCmd & ",Address_City=:Address_City"
                        End If
                        If chk.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", chk.Address_State))
                            sSQLCmd = sSQLCmd & ",Address_State=:Address_State"
                        End If
                        If chk.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", chk.Address_PostalCode))
                            sSQLCmd = sSQLCmd & ",Address_PostalCode=:Address_PostalCode"
                        End If
                        If chk.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", chk.Address_Country))
                            sSQLCmd = sSQLCmd & ",Address_Country=:Address_Country"
                        End If
                        ' Address_Note is the last address part written. After it, the remaining
                        ' fields are the flags and the tax-code reference.
                        If chk.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", chk.Address_Note))
                            sSQLCmd = sSQLCmd & ",Address_Note=:Address_Note"
                        End If
                        ' IsToBePrinted is bound as the string it arrives as, with no conversion
                        ' to a boolean. IsTaxIncluded is handled the same way below.
                        If chk.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", chk.IsToBePrinted))
                            sSQLCmd = sSQLCmd & ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If chk.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", chk.IsTaxIncluded))
                            sSQLCmd = sSQLCmd & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        ' The sales tax code reference pair follows the same independent-update
                        ' rule as the other reference pairs.
                        If chk.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", chk.SalesTaxCodeRef_ListID))
                            sSQLCmd = sSQLCmd & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If chk.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", chk.SalesTaxCodeRef_FullName))
                            sSQLCmd = sSQLCmd & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is bound as text. No GUID format check happens before it is
                        ' sent.
                        If chk.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", chk.ExternalGUID))
                            sSQLCmd = sSQLCmd & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' UserData is the last optional SET item. When it is empty, the stored
                        ' UserData is kept on update.
                        If chk.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", chk.UserData))
                            sSQLCmd = sSQLCmd & ",UserData=:UserData"
                        End If
                        ' The pattern includes the "UPDATE checks Set " prefix, so this Replace
                        ' matches only a comma directly after SET. When TimeCreated was present,
                        ' nothing matches and the text is unchanged.
                        sSQLCmd = sSQLCmd.Replace("UPDATE checks Set ,", "UPDATE checks Set ")
                        ' ODP.NET binds parameters by position unless BindByName is set, and this
                        ' command never sets it. The Add order must therefore follow the order of
                        ' the placeholders in the SQL text. TxnID is added last because its WHERE
                        ' clause comes last. If this Add moved above the SET items, the values
                        ' would land in the wrong columns and no error would be raised.
                        If chk.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", chk.TxnID))
                            ' The leading space is needed because the SET text ends without one.
                            ' Example result: "UPDATE checks Set
                            ' TimeCreated=:TimeCreated,Memo=:Memo WHERE TxnID=:TxnID".
                            sSQLCmd = sSQLCmd & " WHERE TxnID=:TxnID"
                        End If
                        ' The connection and command type are set after the parameters. For
                        ' binding, only the order of the Add calls matters, not when these
                        ' properties are assigned.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' CommandText is assigned once, after every fragment has been appended.
                        ' The command never holds a partly built statement.
                        .CommandText = sSQLCmd
                    End With
                    ' An Oracle error here leaves the Try before gRowsUpdated grows. The Catch
                    ' then logs the full UPDATE text and disposes this command.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' This counts UPDATE statements executed, not rows changed. The number
                    ' ExecuteNonQuery returns is ignored, so an update that matched no row still
                    ' counts.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' These strings are shared with the child passes and with earlier checks, so
                    ' they are cleared before each build.
                    sSQLColumns = ""
                    sSQLValues = ""
                    sSQLCmd = "INSERT INTO checks ( "
                    ' A new command is created for the insert, so no parameter from the lookup or
                    ' from an earlier check is present.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' Every later column and value fragment starts with a comma. The column
                        ' list is well-formed only when TxnID is non-empty.
                        If chk.TxnID <> "" Then
                            ' TxnID is the only insert column written with no comma. It is also
                            ' the first parameter, which matches its first placeholder.
                            .Parameters.Add(New OracleParameter("TxnID", chk.TxnID))
                            sSQLColumns = sSQLColumns & "TxnID"
                            sSQLValues = sSQLValues & ":TxnID"
                        End If
                        If chk.TimeCreated <> "" Then
                            ' The insert binds the same conversions as the update path. When a
                            ' column is added to one path, it must be added to the other too, or
                            ' updates and inserts will write different column sets.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(chk.TimeCreated)))
                            sSQLColumns = sSQLColumns & ",TimeCreated"
                            sSQLValues = sSQLValues & ",:TimeCreated"
                        End If
                        ' On insert, the fields keep the same order as in the update SET list,
                        ' except TxnID. TxnID leads here and trails there, because it sits in the
                        ' WHERE clause of the update.
                        If chk.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(chk.TimeModified)))
                            sSQLColumns = sSQLColumns & ",TimeModified"
                            sSQLValues = sSQLValues & ",:TimeModified"
                        End If
                        ' EditSequence is inserted as raw text, as in the update path.
                        If chk.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", chk.EditSequence))
                            sSQLColumns = sSQLColumns & ",EditSequence"
                            sSQLValues = sSQLValues & ",:EditSequence"
                        End If
                        ' TxnNumber is inserted as a string, so any numeric conversion is again
                        ' left to Oracle.
                        If chk.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", chk.TxnNumber))
                            sSQLColumns = sSQLColumns & ",TxnNumber"
                            sSQLValues = sSQLValues & ",:TxnNumber"
                        End If
                        ' The reference pairs are inserted independently. A row can be created
                        ' with a ListID and no FullName, or the reverse.
                        If chk.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", chk.AccountRef_ListID))
                            sSQLColumns = sSQLColumns & ",AccountRef_ListID"
                            sSQLValues = sSQLValues & ",:AccountRef_ListID"
                        End If
                        If chk.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", chk.AccountRef_FullName))
                            sSQLColumns = sSQLColumns & ",AccountRef_FullName"
                            sSQLValues = sSQLValues & ",:AccountRef_FullName"
                        End If
                        ' The payee pair follows the same independent rule on insert.
                        If chk.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", chk.PayeeEntityRef_ListID))
                            sSQLColumns = sSQLColumns & ",PayeeEntityRef_ListID"
                            sSQLValues = sSQLValues & ",:PayeeEntityRef_ListID"
                        End If
                        If chk.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", chk.PayeeEntityRef_FullName))
                            sSQLColumns = sSQLColumns & ",PayeeEntityRef_FullName"
                            sSQLValues = sSQLValues & ",:PayeeEntityRef_FullName"
                        End If
                        ' RefNumber is left out when empty, so the new row gets the table default
                        ' for that column.
                        If chk.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", chk.RefNumber))
                            sSQLColumns = sSQLColumns & ",RefNumber"
                            sSQLValues = sSQLValues & ",:RefNumber"
                        End If
                        ' A TxnDate that fails to parse stops this insert before it runs. The
                        ' check gets no header row and is not counted in gRowsAdded.
                        If chk.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(chk.TxnDate)))
                            sSQLColumns = sSQLColumns & ",TxnDate"
                            sSQLValues = sSQLValues & ",:TxnDate"
                        End If
                        ' Example: Amount "12.5" under an en-US culture is bound as the decimal
                        ' 12.5, and ",Amount" and ",:Amount" are appended.
                        If chk.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(chk.Amount)))
                            sSQLColumns = sSQLColumns & ",Amount"
                            sSQLValues = sSQLValues & ",:Amount"
                        End If
                        ' The currency pair is inserted independently, like the other references.
                        If chk.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", chk.CurrencyRef_ListID))
                            sSQLColumns = sSQLColumns & ",CurrencyRef_ListID"
                            sSQLValues = sSQLValues & ",:CurrencyRef_ListID"
                        End If
                        If chk.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", chk.CurrencyRef_FullName))
                            sSQLColumns = sSQLColumns & ",CurrencyRef_FullName"
                            sSQLValues = sSQLValues & ",:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and AmountInHomeCurrency are parsed as decimals here as
                        ' well. A failure in either skips the whole insert.
                        If chk.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(chk.ExchangeRate)))
                            sSQLColumns = sSQLColumns & ",ExchangeRate"
                            sSQLValues = sSQLValues & ",:ExchangeRate"
                        End If
                        If chk.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(chk.AmountInHomeCurrency)))
                            sSQLColumns = sSQLColumns & ",AmountInHomeCurrency"
                            sSQLValues = sSQLValues & ",:AmountInHomeCurrency"
                        End If
                        ' Memo is bound unchanged. An oversize value is rejected by Oracle and
                        ' logged with the partial column list built so far.
                        If chk.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", chk.Memo))
                            sSQLColumns = sSQLColumns & ",Memo"
                            sSQLValues = sSQLValues & ",:Memo"
                        End If
                        ' The five address lines are optional columns. A new row simply gets
                        ' defaults for any lines that are missing.
                        If chk.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", chk.Address_Addr1))
                            sSQLColumns = sSQLColumns & ",Address_Addr1"
                            sSQLValues = sSQLValues & ",:Address_Addr1"
                        End If
                        If chk.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", chk.Address_Addr2))
                            sSQLColumns = sSQLColumns & ",Address_Addr2"
                            sSQLValues = sSQLValues & ",:Address_Addr2"
                        End If
                        If chk.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", chk.Address_Addr3))
                            sSQLColumns = sSQLColumns & ",Address_Addr3"
                            sSQLValues = sSQLValues & ",:Address_Addr3"
                        End If
                        If chk.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", chk.Address_Addr4))
                            sSQLColumns = sSQLColumns & ",Address_Addr4"
                            sSQLValues = sSQLValues & ",:Address_Addr4"
                        End If
                        If chk.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", chk.Address_Addr5))
                            sSQLColumns = sSQLColumns & ",Address_Addr5"
                            sSQLValues = sSQLValues & ",:Address_Addr5"
                        End If
                        ' City, State, PostalCode, Country and Note each map one-to-one to the
                        ' column of the same name.
                        If chk.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", chk.Address_City))
                            sSQLColumns = sSQLColumns & ",Address_City"
                            sSQLValues = sSQLValues & ",:Address_City"
                        End If
                        If chk.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", chk.Address_State))
                            sSQLColumns = sSQLColumns & ",Address_State"
                            sSQLValues = sSQLValues & ",:Address_State"
                        End If
                        If chk.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", chk.Address_PostalCode))
                            sSQLColumns = sSQLColumns & ",Address_PostalCode"
                            sSQLValues = sSQLValues & ",:Address_PostalCode"
                        End If
                        If chk.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", chk.Address_Country))
                            sSQLColumns = sSQLColumns & ",Address_Country"
                            sSQLValues = sSQLValues & ",:Address_Country"
                        End If
                        If chk.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", chk.Address_Note))
                            sSQLColumns = sSQLColumns & ",Address_Note"
                            sSQLValues = sSQLValues & ",:Address_Note"
                        End If
                        ' IsToBePrinted and IsTaxIncluded are inserted as the strings they arrive
                        ' as, as in the update path.
                        If chk.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", chk.IsToBePrinted))
                            sSQLColumns = sSQLColumns & ",IsToBePrinted"
                            sSQLValues = sSQLValues & ",:IsToBePrinted"
                        End If
                        If chk.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", chk.IsTaxIncluded))
                            sSQLColumns = sSQLColumns & ",IsTaxIncluded"
                            sSQLValues = sSQLValues & ",:IsTaxIncluded"
                        End If
                        ' The sales tax code pair follows the same independent rule.
                        If chk.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", chk.SalesTaxCodeRef_ListID))
                            sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_ListID"
                            sSQLValues = sSQLValues & ",:SalesTaxCodeRef_ListID"
                        End If
                        If chk.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", chk.SalesTaxCodeRef_FullName))
                            sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_FullName"
                            sSQLValues = sSQLValues & ",:SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is stored as text with no format check.
                        If chk.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", chk.ExternalGUID))
                            sSQLColumns = sSQLColumns & ",ExternalGUID"
                            sSQLValues = sSQLValues & ",:ExternalGUID"
                        End If
                        ' UserData is the last optional insert column. Its placeholder is the last
                        ' one in the VALUES list.
                        If chk.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", chk.UserData))
                            sSQLColumns = sSQLColumns & ",UserData"
                            sSQLValues = sSQLValues & ",:UserData"
                        End If
                        ' Example: a check with only TxnID, Amount and Memo set gives "INSERT INTO
                        ' checks ( TxnID,Amount,Memo ) VALUES ( :TxnID,:Amount,:Memo )". Columns
                        ' left out get the table's default.
                        sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                        ' Connection, type and text are set only after the full statement is
                        ' assembled.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd
                    End With
                    ' If the lookup was skipped and a row with this TxnID already exists, the
                    ' table's constraints decide whether this insert fails or adds a second row.
                    ' Nothing in this method prevents it.
                    commandOracle.ExecuteNonQuery()
                    ' If the execute throws, this Dispose is skipped, and the Catch disposes the
                    ' insert command instead.
                    commandOracle.Dispose()
                    ' gRowsAdded is global, so it keeps growing across the whole run, not just
                    ' this list.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' The count is global and so is a running total. Example: 3 added plus 2 updated
                ' reports 5 of gtotalRecord. A check whose write failed adds nothing, so the count
                ' can finish below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' These totals grow only after the header write succeeds, so a failed check adds
                ' nothing. Its children are still deleted and written in the passes below, because
                ' those loops walk the whole list again.
                linkedTxnCount += chk.linkedTxnList.Count
                ' Each total is the sum of list sizes over the checks written. Example: checks
                ' holding 2, 0 and 3 expense lines give expenseLineRetCount 5.
                expenseLineRetCount += chk.expenseLineRetList.Count
                ' itemLineRetCount counts only top-level item lines. Lines nested inside group
                ' lines are not added to any total.
                itemLineRetCount += chk.itemLineRetList.Count
                ' itemGroupLineRetCount counts group lines only. This matches the progress
                ' reported in the group pass.
                itemGroupLineRetCount += chk.itemGroupLineRetList.Count
            Catch ex As Exception
                ' The logged SQL is whatever sSQLCmd held when the exception was thrown. If a
                ' conversion failed mid-build, that is a partial UPDATE or INSERT. If the lookup
                ' failed, it is the full statement of the previous row.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & chk.TxnID &
                         ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                ' The failure is recorded against TableNameQB and the check's TxnID, alongside the
                ' log entry above.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, chk.TxnID)
                ' The IsNot Nothing guard covers a failure before any command has been assigned to
                ' the shared field. Otherwise the field holds whichever command was created last
                ' for this check.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try

        Next

        ' Each child table gets its own pass over all checks. Every check's linked transactions
        ' are written before any check's expense lines, and so on down to item group lines.
        If gSupportSubTablesPopulate Then
            ' Each pass writes one child table for every check before the next table starts. A
            ' cancel in a later pass therefore leaves earlier tables fully replaced.
            For Each chk As Check In _checkList
                ' Child rows are replaced only when the new list has at least one entry. A check
                ' whose new list is empty keeps whatever linked transactions it already had in the
                ' table.
                If chk.linkedTxnList.Count > 0 Then
                    ' Cancel is checked before the delete. A cancel therefore never leaves a check
                    ' with its old child rows removed and its new ones unwritten. Checks handled
                    ' earlier in this pass stay replaced.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' This Return also skips the expense, item and group passes for every
                        ' check.
                        Return
                    End If
                    ' The delete runs once per check, before any of its inserts. An insert that
                    ' fails later leaves that check with fewer rows than its list holds. The old
                    ' rows are not restored.
                    DeleteChildRecordFromDB("linkedtxnret", chk.TxnID)
                    ' ChildTableEvent names the table being filled, and the empty name raised
                    ' after the inner loop closes it.
                    RaiseEvent ChildTableEvent("" & "LinkedTxn")
                    ' Status is raised once for each check that has linked transactions. Example:
                    ' ten such checks raise it ten times in this pass.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' RecordCount restarts at 1 for each check, while the total passed with it
                    ' covers all checks.
                    Dim RecordCount As Long = 0
                    ' The inner loop has no cancel test. Once a check's old rows are deleted, all
                    ' of its new rows are attempted even if gCancel becomes set partway through.
                    For Each res As LinkedTxn In chk.linkedTxnList
                        Try
                            ' The counter is incremented before the event, so the first row
                            ' reports 1. The total stays the same for every check in the pass.
                            RecordCount = RecordCount + 1
                            ' Progress is raised before the insert, so a row that then fails is
                            ' still counted in RecordCount.
                            RaiseEvent ChildRecordEvent(RecordCount, linkedTxnCount)

                            ' The strings still hold the header text or the previous row's text,
                            ' so they are reset before each row is built.
                            sSQLColumns = ""
                            sSQLValues = ""
                            sSQLCmd = "INSERT INTO linkedtxnret ( "

                            ' A new command is created for each linked transaction, so parameters
                            ' from the previous row cannot shift this row's positional binding.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The first column has no leading comma, so this linked
                                ' transaction's TxnID must be non-empty for the insert to parse.
                                If res.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", res.TxnID))
                                    sSQLColumns = sSQLColumns & "TxnID"
                                    sSQLValues = sSQLValues & ":TxnID"
                                End If
                                ' TxnType is stored as the text that arrives, with no check
                                ' against a list of known types.
                                If res.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", res.TxnType))
                                    sSQLColumns = sSQLColumns & ",TxnType"
                                    sSQLValues = sSQLValues & ",:TxnType"
                                End If
                                If res.TxnDate <> "" Then
                                    ' A TxnDate that does not parse skips only this linked
                                    ' transaction. The loop goes on to the next row of the same
                                    ' check.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(res.TxnDate)))
                                    sSQLColumns = sSQLColumns & ",TxnDate"
                                    sSQLValues = sSQLValues & ",:TxnDate"
                                End If
                                If res.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", res.RefNumber))
                                    sSQLColumns = sSQLColumns & ",RefNumber"
                                    sSQLValues = sSQLValues & ",:RefNumber"
                                End If
                                ' LinkType is bound as raw text, like TxnType.
                                If res.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", res.LinkType))
                                    sSQLColumns = sSQLColumns & ",LinkType"
                                    sSQLValues = sSQLValues & ",:LinkType"
                                End If
                                If res.Amount <> "" Then
                                    ' Amount is converted to Decimal with the current culture, as
                                    ' in the header.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(res.Amount)))
                                    sSQLColumns = sSQLColumns & ",Amount"
                                    sSQLValues = sSQLValues & ",:Amount"
                                End If
                                If res.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the row object, not from
                                    ' chk.TxnID. How the row is tied to its check depends on what
                                    ' the row carries, and an empty key leaves the column out.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", res.PARENT_IDKEY))
                                    sSQLColumns = sSQLColumns & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 marks a line with no sequence number, and then the SeqNum
                                ' column is left out of the insert. Zero is a real value and is
                                ' written. The number is bound as text, so the conversion to the
                                ' column type happens in Oracle.
                                If res.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", res.SeqNum.ToString()))
                                    sSQLColumns = sSQLColumns & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If
                                ' Example: a linked transaction with TxnID, Amount and SeqNum 2
                                ' gives "INSERT INTO linkedtxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' :TxnID,:Amount,:SeqNum )", with :SeqNum bound to "2".
                                sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                                ' The command is wired to the shared Oracle connection only after
                                ' the statement is complete.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' A successful child insert changes neither gRowsAdded nor
                            ' gRowsUpdated. Child rows show up only through ChildRecordEvent.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            ' Errors here are logged by the linked transaction's own TxnID, not
                            ' the check's, and the next linked transaction is still tried.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & res.TxnID &
                                 ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' The error is filed under "LinkedTxn", while the SQL table is
                            ' linkedtxnret. Both names are needed to trace a failure from NewError
                            ' back to the table.
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, res.TxnID)
                        End Try
                    Next
                    ' The empty table name is raised once per check handled, whether or not its
                    ' rows succeeded.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            ' This pass starts only after every check's linked transactions are done. A cancel
            ' here leaves those replaced, while later checks keep their old expense lines.
            For Each chk In _checkList
                ' The same replace rule holds for expense lines: an empty list leaves the stored
                ' expense lines untouched.
                If chk.expenseLineRetList.Count > 0 Then
                    If gCancel Then
                        ' The cancel is raised before this check's delete, so no check's expense
                        ' lines are removed without being rewritten.
                        RaiseEvent CancelEvent()
                        ' Returning here skips the item and group passes for all checks.
                        Return
                    End If
                    ' The delete is keyed by the check's TxnID and runs before any of this check's
                    ' expense lines are inserted.
                    DeleteChildRecordFromDB("expenselineret", chk.TxnID)
                    ' The table name raised here matches the name passed to NewError below, so
                    ' progress and errors use the same label.
                    RaiseEvent ChildTableEvent("" & "ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' The counter restarts for each check, as in the linked pass. The total it is
                    ' reported against covers all checks.
                    Dim RecordCount As Long = 0
                    For Each res As ExpenseLineRet In chk.expenseLineRetList
                        Try
                            ' The first expense line of each check reports 1.
                            RecordCount = RecordCount + 1
                            ' The total is the expense-line count summed over all checks whose
                            ' header succeeded.
                            RaiseEvent ChildRecordEvent(RecordCount, expenseLineRetCount)

                            ' Both fragment strings are cleared so this line's columns start from
                            ' nothing.
                            sSQLColumns = ""
                            sSQLValues = ""
                            sSQLCmd = "INSERT INTO expenselineret ( "

                            ' Each expense line gets its own command and its own parameter list.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the first column and carries no comma, so it must
                                ' be non-empty for the statement to parse.
                                If res.TxnLineID <> "" Then
                                    ' TxnLineID is both the leading column and the key the Catch
                                    ' uses in its log entry.
                                    .Parameters.Add(New OracleParameter("TxnLineID", res.TxnLineID))
                                    sSQLColumns = sSQLColumns & "TxnLineID"
                                    sSQLValues = sSQLValues & ":TxnLineID"
                                End If
                                If res.AccountRef_ListID <> "" Then
                                    ' The account pair is written independently: either half can
                                    ' be present without the other.
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", res.AccountRef_ListID))
                                    sSQLColumns = sSQLColumns & ",AccountRef_ListID"
                                    sSQLValues = sSQLValues & ",:AccountRef_ListID"
                                End If
                                If res.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", res.AccountRef_FullName))
                                    sSQLColumns = sSQLColumns & ",AccountRef_FullName"
                                    sSQLValues = sSQLValues & ",:AccountRef_FullName"
                                End If
                                If res.Amount <> "" Then
                                    ' Amount is parsed as a decimal. Text that does not parse
                                    ' skips only this expense line.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(res.Amount)))
                                    sSQLColumns = sSQLColumns & ",Amount"
                                    sSQLValues = sSQLValues & ",:Amount"
                                End If
                                ' Memo is written as text, unchanged.
                                If res.Memo <> "" Then
                                    .Parameters.Add(New OracleParameter("Memo", res.Memo))
                                    sSQLColumns = sSQLColumns & ",Memo"
                                    sSQLValues = sSQLValues & ",:Memo"
                                End If
                                ' The customer and class pairs follow the same independent rule as
                                ' the account pair.
                                If res.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", res.CustomerRef_ListID))
                                    sSQLColumns = sSQLColumns & ",CustomerRef_ListID"
                                    sSQLValues = sSQLValues & ",:CustomerRef_ListID"
                                End If
                                If res.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", res.CustomerRef_FullName))
                                    sSQLColumns = sSQLColumns & ",CustomerRef_FullName"
                                    sSQLValues = sSQLValues & ",:CustomerRef_FullName"
                                End If
                                If res.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", res.ClassRef_ListID))
                                    sSQLColumns = sSQLColumns & ",ClassRef_ListID"
                                    sSQLValues = sSQLValues & ",:ClassRef_ListID"
                                End If
                                If res.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", res.ClassRef_FullName))
                                    sSQLColumns = sSQLColumns & ",ClassRef_FullName"
                                    sSQLValues = sSQLValues & ",:ClassRef_FullName"
                                End If
                                ' The sales tax code pair is written only for the halves that are
                                ' present.
                                If res.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", res.SalesTaxCodeRef_ListID))
                                    sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_ListID"
                                    sSQLValues = sSQLValues & ",:SalesTaxCodeRef_ListID"
                                End If
                                If res.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", res.SalesTaxCodeRef_FullName))
                                    sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_FullName"
                                    sSQLValues = sSQLValues & ",:SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is bound as raw text with no conversion.
                                If res.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", res.BillableStatus))
                                    sSQLColumns = sSQLColumns & ",BillableStatus"
                                    sSQLValues = sSQLValues & ",:BillableStatus"
                                End If
                                ' The sales rep pair is optional, like every other reference pair
                                ' on the line.
                                If res.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", res.SalesRepRef_ListID))
                                    sSQLColumns = sSQLColumns & ",SalesRepRef_ListID"
                                    sSQLValues = sSQLValues & ",:SalesRepRef_ListID"
                                End If
                                If res.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", res.SalesRepRef_FullName))
                                    sSQLColumns = sSQLColumns & ",SalesRepRef_FullName"
                                    sSQLValues = sSQLValues & ",:SalesRepRef_FullName"
                                End If
                                ' CustomField1 to CustomField15 are each optional text columns.
                                ' Example: only CustomField3 set appends ",CustomField3" and
                                ' ",:CustomField3" and nothing for the other fourteen.
                                If res.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", res.CustomField1))
                                    sSQLColumns = sSQLColumns & ",CustomField1"
                                    sSQLValues = sSQLValues & ",:CustomField1"
                                End If
                                If res.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", res.CustomField2))
                                    sSQLColumns = sSQLColumns & ",CustomField2"
                                    sSQLValues = sSQLValues & ",:CustomField2"
                                End If
                                If res.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", res.CustomField3))
                                    sSQLColumns = sSQLColumns & ",CustomField3"
                                    sSQLValues = sSQLValues & ",:CustomField3"
                                End If
                                If res.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", res.CustomField4))
                                    sSQLColumns = sSQLColumns & ",CustomField4"
                                    sSQLValues = sSQLValues & ",:CustomField4"
                                End If
                                If res.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", res.CustomField5))
                                    sSQLColumns = sSQLColumns & ",CustomField5"
                                    sSQLValues = sSQLValues & ",:CustomField5"
                                End If
                                If res.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", res.CustomField6))
                                    sSQLColumns = sSQLColumns & ",CustomField6"
                                    sSQLValues = sSQLValues & ",:CustomField6"
                                End If
                                If res.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", res.CustomField7))
                                    sSQLColumns = sSQLColumns & ",CustomField7"
                                    sSQLValues = sSQLValues & ",:CustomField7"
                                End If
                                If res.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", res.CustomField8))
                                    sSQLColumns = sSQLColumns & ",CustomField8"
                                    sSQLValues = sSQLValues & ",:CustomField8"
                                End If
                                If res.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", res.CustomField9))
                                    sSQLColumns = sSQLColumns & ",CustomField9"
                                    sSQLValues = sSQLValues & ",:CustomField9"
                                End If
                                If res.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", res.CustomField10))
                                    sSQLColumns = sSQLColumns & ",CustomField10"
                                    sSQLValues = sSQLValues & ",:CustomField10"
                                End If
                                If res.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", res.CustomField11))
                                    sSQLColumns = sSQLColumns & ",CustomField11"
                                    sSQLValues = sSQLValues & ",:CustomField11"
                                End If
                                If res.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", res.CustomField12))
                                    sSQLColumns = sSQLColumns & ",CustomField12"
                                    sSQLValues = sSQLValues & ",:CustomField12"
                                End If
                                If res.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", res.CustomField13))
                                    sSQLColumns = sSQLColumns & ",CustomField13"
                                    sSQLValues = sSQLValues & ",:CustomField13"
                                End If
                                If res.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", res.CustomField14))
                                    sSQLColumns = sSQLColumns & ",CustomField14"
                                    sSQLValues = sSQLValues & ",:CustomField14"
                                End If
                                If res.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", res.CustomField15))
                                    sSQLColumns = sSQLColumns & ",CustomField15"
                                    sSQLValues = sSQLValues & ",:CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the expense line object itself. When it
                                ' is empty, the row is written with no parent key column.
                                If res.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", res.PARENT_IDKEY))
                                    sSQLColumns = sSQLColumns & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum follows the same -1 rule as in the linked pass.
                                If res.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", res.SeqNum.ToString()))
                                    sSQLColumns = sSQLColumns & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If
                                ' Parameters were added in the same order as their placeholders,
                                ' which the positional binding relies on.
                                sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                                ' The statement is assigned only after the column and value lists
                                ' are closed.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' On success nothing global is counted. Only ChildRecordEvent reports
                            ' progress.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            ' Expense-line failures are logged by TxnLineID. The check that owns
                            ' the line appears only if PARENT_IDKEY is in the logged SQL.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & res.TxnLineID &
                                 ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Errors are filed under "ExpenseLineRet" with the line's TxnLineID,
                            ' while the SQL table is expenselineret.
                            NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, res.TxnLineID)
                        End Try
                    Next
                    ' One empty table name is raised per check with expense lines, after its last
                    ' line.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            ' Top-level item lines for every check are written before any group line is. Nested
            ' lines therefore reach itemlineret only after all top-level lines.
            For Each chk In _checkList
                ' Top-level item lines follow the same rule: they are replaced only when the new
                ' list is non-empty.
                If chk.itemLineRetList.Count > 0 Then
                    If gCancel Then
                        ' The cancel is raised before the delete, so a check is never left with
                        ' its item lines removed and not rewritten.
                        RaiseEvent CancelEvent()
                        ' Returning here skips the group pass entirely.
                        Return
                    End If
                    ' This removes item lines by the check's TxnID. Item lines nested under a
                    ' group line are deleted separately, by the group line's TxnLineID, in the
                    ' group pass below.
                    DeleteChildRecordFromDB("itemlineret", chk.TxnID)
                    ' The table name "ItemLineRet" is also the name NewError uses for failures in
                    ' this pass.
                    RaiseEvent ChildTableEvent("" & "ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim RecordCount As Long = 0
                    ' The loop has no cancel test. Once started, all of a check's item lines are
                    ' attempted.
                    For Each res As ItemLineRet In chk.itemLineRetList
                        Try
                            RecordCount = RecordCount + 1
                            ' The total counts top-level item lines only. The counter runs from 1
                            ' up to this check's list size.
                            RaiseEvent ChildRecordEvent(RecordCount, itemLineRetCount)

                            ' The fragments are cleared so nothing from the expense pass or the
                            ' previous line survives.
                            sSQLColumns = ""
                            sSQLValues = ""
                            sSQLCmd = "INSERT INTO itemlineret ( "

                            ' Each item line gets a new command, so its parameter positions start
                            ' at zero.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' This is the first column with no comma, so TxnLineID must be
                                ' non-empty.
                                If res.TxnLineID <> "" Then
                                    ' TxnLineID is the leading column and the key used in this
                                    ' pass's error log.
                                    .Parameters.Add(New OracleParameter("TxnLineID", res.TxnLineID))
                                    sSQLColumns = sSQLColumns & "TxnLineID"
                                    sSQLValues = sSQLValues & ":TxnLineID"
                                End If
                                ' ItemRef ListID and FullName are written independently.
                                If res.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", res.ItemRef_ListID))
                                    sSQLColumns = sSQLColumns & ",ItemRef_ListID"
                                    sSQLValues = sSQLValues & ",:ItemRef_ListID"
                                End If
                                If res.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", res.ItemRef_FullName))
                                    sSQLColumns = sSQLColumns & ",ItemRef_FullName"
                                    sSQLValues = sSQLValues & ",:ItemRef_FullName"
                                End If
                                ' The sales rep pair is optional, like the item pair.
                                If res.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", res.SalesRepRef_ListID))
                                    sSQLColumns = sSQLColumns & ",SalesRepRef_ListID"
                                    sSQLValues = sSQLValues & ",:SalesRepRef_ListID"
                                End If
                                If res.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", res.SalesRepRef_FullName))
                                    sSQLColumns = sSQLColumns & ",SalesRepRef_FullName"
                                    sSQLValues = sSQLValues & ",:SalesRepRef_FullName"
                                End If
                                ' Site and site-location references are separate pairs. A line can
                                ' carry a site with no location, or the reverse.
                                If res.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", res.InvSiteRef_ListID))
                                    sSQLColumns = sSQLColumns & ",InvSiteRef_ListID"
                                    sSQLValues = sSQLValues & ",:InvSiteRef_ListID"
                                End If
                                If res.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", res.InvSiteRef_FullName))
                                    sSQLColumns = sSQLColumns & ",InvSiteRef_FullName"
                                    sSQLValues = sSQLValues & ",:InvSiteRef_FullName"
                                End If
                                If res.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", res.InvSiteLocRef_ListID))
                                    sSQLColumns = sSQLColumns & ",InvSiteLocRef_ListID"
                                    sSQLValues = sSQLValues & ",:InvSiteLocRef_ListID"
                                End If
                                If res.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", res.InvSiteLocRef_FullName))
                                    sSQLColumns = sSQLColumns & ",InvSiteLocRef_FullName"
                                    sSQLValues = sSQLValues & ",:InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are written as text. No check is made
                                ' that only one of them is present.
                                If res.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", res.SerialNumber))
                                    sSQLColumns = sSQLColumns & ",SerialNumber"
                                    sSQLValues = sSQLValues & ",:SerialNumber"
                                End If
                                If res.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", res.LotNumber))
                                    sSQLColumns = sSQLColumns & ",LotNumber"
                                    sSQLValues = sSQLValues & ",:LotNumber"
                                End If
                                ' Desc is written to the Description column, and the parameter
                                ' carries the column's name.
                                If res.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", res.Desc))
                                    sSQLColumns = sSQLColumns & ",Description"
                                    sSQLValues = sSQLValues & ",:Description"
                                End If
                                If res.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed as decimals with the
                                    ' current culture. Unreadable text throws, and only that line
                                    ' is skipped.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(res.Quantity)))
                                    sSQLColumns = sSQLColumns & ",Quantity"
                                    sSQLValues = sSQLValues & ",:Quantity"
                                End If
                                If res.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text, with no check against the
                                    ' override set below.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", res.UnitOfMeasure))
                                    sSQLColumns = sSQLColumns & ",UnitOfMeasure"
                                    sSQLValues = sSQLValues & ",:UnitOfMeasure"
                                End If
                                ' The override unit-of-measure set pair is written independently,
                                ' like other references.
                                If res.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", res.OverrideUOMSetRef_ListID))
                                    sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_ListID"
                                    sSQLValues = sSQLValues & ",:OverrideUOMSetRef_ListID"
                                End If
                                If res.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", res.OverrideUOMSetRef_FullName))
                                    sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_FullName"
                                    sSQLValues = sSQLValues & ",:OverrideUOMSetRef_FullName"
                                End If
                                If res.Cost <> "" Then
                                    ' Cost is parsed as a decimal with the current culture. A
                                    ' failure skips only this item line.
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(res.Cost)))
                                    sSQLColumns = sSQLColumns & ",Cost"
                                    sSQLValues = sSQLValues & ",:Cost"
                                End If
                                If res.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(res.Amount)))
                                    sSQLColumns = sSQLColumns & ",Amount"
                                    sSQLValues = sSQLValues & ",:Amount"
                                End If
                                ' The customer and class pairs are optional, as they are for
                                ' expense lines.
                                If res.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", res.CustomerRef_ListID))
                                    sSQLColumns = sSQLColumns & ",CustomerRef_ListID"
                                    sSQLValues = sSQLValues & ",:CustomerRef_ListID"
                                End If
                                If res.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", res.CustomerRef_FullName))
                                    sSQLColumns = sSQLColumns & ",CustomerRef_FullName"
                                    sSQLValues = sSQLValues & ",:CustomerRef_FullName"
                                End If
                                If res.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", res.ClassRef_ListID))
                                    sSQLColumns = sSQLColumns & ",ClassRef_ListID"
                                    sSQLValues = sSQLValues & ",:ClassRef_ListID"
                                End If
                                If res.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", res.ClassRef_FullName))
                                    sSQLColumns = sSQLColumns & ",ClassRef_FullName"
                                    sSQLValues = sSQLValues & ",:ClassRef_FullName"
                                End If
                                ' The tax code pair is written only for the halves that are
                                ' present.
                                If res.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", res.SalesTaxCodeRef_ListID))
                                    sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_ListID"
                                    sSQLValues = sSQLValues & ",:SalesTaxCodeRef_ListID"
                                End If
                                If res.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", res.SalesTaxCodeRef_FullName))
                                    sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_FullName"
                                    sSQLValues = sSQLValues & ",:SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is raw text, as in the expense pass.
                                If res.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", res.BillableStatus))
                                    sSQLColumns = sSQLColumns & ",BillableStatus"
                                    sSQLValues = sSQLValues & ",:BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are bound as text. Nothing here
                                ' checks that the linked transaction exists.
                                If res.LinkedTxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", res.LinkedTxnID))
                                    sSQLColumns = sSQLColumns & ",LinkedTxnID"
                                    sSQLValues = sSQLValues & ",:LinkedTxnID"
                                End If
                                If res.LinkedTxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", res.LinkedTxnLineID))
                                    sSQLColumns = sSQLColumns & ",LinkedTxnLineID"
                                    sSQLValues = sSQLValues & ",:LinkedTxnLineID"
                                End If
                                ' CustomField1 to CustomField15 are optional text columns, as in
                                ' the expense pass.
                                If res.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", res.CustomField1))
                                    sSQLColumns = sSQLColumns & ",CustomField1"
                                    sSQLValues = sSQLValues & ",:CustomField1"
                                End If
                                If res.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", res.CustomField2))
                                    sSQLColumns = sSQLColumns & ",CustomField2"
                                    sSQLValues = sSQLValues & ",:CustomField2"
                                End If
                                If res.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", res.CustomField3))
                                    sSQLColumns = sSQLColumns & ",CustomField3"
                                    sSQLValues = sSQLValues & ",:CustomField3"
                                End If
                                If res.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", res.CustomField4))
                                    sSQLColumns = sSQLColumns & ",CustomField4"
                                    sSQLValues = sSQLValues & ",:CustomField4"
                                End If
                                If res.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", res.CustomField5))
                                    sSQLColumns = sSQLColumns & ",CustomField5"
                                    sSQLValues = sSQLValues & ",:CustomField5"
                                End If
                                If res.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", res.CustomField6))
                                    sSQLColumns = sSQLColumns & ",CustomField6"
                                    sSQLValues = sSQLValues & ",:CustomField6"
                                End If
                                If res.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", res.CustomField7))
                                    sSQLColumns = sSQLColumns & ",CustomField7"
                                    sSQLValues = sSQLValues & ",:CustomField7"
                                End If
                                If res.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", res.CustomField8))
                                    sSQLColumns = sSQLColumns & ",CustomField8"
                                    sSQLValues = sSQLValues & ",:CustomField8"
                                End If
                                If res.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", res.CustomField9))
                                    sSQLColumns = sSQLColumns & ",CustomField9"
                                    sSQLValues = sSQLValues & ",:CustomField9"
                                End If
                                If res.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", res.CustomField10))
                                    sSQLColumns = sSQLColumns & ",CustomField10"
                                    sSQLValues = sSQLValues & ",:CustomField10"
                                End If
                                If res.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", res.CustomField11))
                                    sSQLColumns = sSQLColumns & ",CustomField11"
                                    sSQLValues = sSQLValues & ",:CustomField11"
                                End If
                                If res.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", res.CustomField12))
                                    sSQLColumns = sSQLColumns & ",CustomField12"
                                    sSQLValues = sSQLValues & ",:CustomField12"
                                End If
                                If res.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", res.CustomField13))
                                    sSQLColumns = sSQLColumns & ",CustomField13"
                                    sSQLValues = sSQLValues & ",:CustomField13"
                                End If
                                If res.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", res.CustomField14))
                                    sSQLColumns = sSQLColumns & ",CustomField14"
                                    sSQLValues = sSQLValues & ",:CustomField14"
                                End If
                                If res.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", res.CustomField15))
                                    sSQLColumns = sSQLColumns & ",CustomField15"
                                    sSQLValues = sSQLValues & ",:CustomField15"
                                End If
                                ' PARENT_IDKEY is taken from the item line object, not from the
                                ' check in the loop.
                                If res.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", res.PARENT_IDKEY))
                                    sSQLColumns = sSQLColumns & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the line carries one. For
                                ' top-level lines it is usually left out, and then the column gets
                                ' its default.
                                If res.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", res.GroupPARENT_IDKEY))
                                    sSQLColumns = sSQLColumns & ",GroupPARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:GroupPARENT_IDKEY"
                                End If
                                ' SeqNum follows the same -1 rule as in the other passes.
                                If res.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", res.SeqNum.ToString()))
                                    sSQLColumns = sSQLColumns & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If
                                ' Example: a line with TxnLineID, Quantity 2 and Amount 19.98
                                ' gives "INSERT INTO itemlineret ( TxnLineID,Quantity,Amount )
                                ' VALUES ( :TxnLineID,:Quantity,:Amount )".
                                sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                                ' The command is wired up only after the statement is complete.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' A successful item insert changes no global row counter.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            ' Item-line failures are logged by TxnLineID, and the next line is
                            ' still tried.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & res.TxnLineID &
                                 ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Failures are filed under "ItemLineRet" with the line's TxnLineID.
                            NewError("ItemLineRet", "Populating Oracle  db", ex.Message, res.TxnLineID)
                        End Try
                    Next
                    ' One empty table name is raised per check with item lines.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            ' The group pass runs last. A cancel before it leaves all other child tables replaced
            ' and the old group rows untouched.
            For Each chk In _checkList
                ' Group lines are replaced only when the new list is non-empty, matching the other
                ' child tables.
                If chk.itemGroupLineRetList.Count > 0 Then
                    If gCancel Then
                        ' The cancel is raised before the group delete, so no check loses its
                        ' group rows without a rewrite starting.
                        RaiseEvent CancelEvent()
                        ' Return ends the method. Nothing follows the group pass.
                        Return
                    End If
                    ' Group rows are removed by the check's TxnID before any group line of this
                    ' check is written.
                    DeleteChildRecordFromDB("itemgrouplineret", chk.TxnID)
                    ' The name raised here is "ItemGroupLine", and the same name is used for
                    ' NewError below. The SQL table is itemgrouplineret.
                    RaiseEvent ChildTableEvent("" & "ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim RecordCount As Long = 0
                    ' Each group line is handled in its own Try, so a failing group does not stop
                    ' the next group of the same check.
                    For Each res As ItemGroupLineRet In chk.itemGroupLineRetList
                        Try
                            ' The counter rises once per group line, whatever number of nested
                            ' lines that group has.
                            RecordCount = RecordCount + 1
                            ' Progress counts group lines only. The item lines nested under them
                            ' are not counted.
                            RaiseEvent ChildRecordEvent(RecordCount, itemGroupLineRetCount)

                            ' The fragments are cleared because they still hold the previous
                            ' group's last nested line or the previous group row.
                            sSQLColumns = ""
                            sSQLValues = ""
                            sSQLCmd = "INSERT INTO itemgrouplineret ( "

                            ' Each group row gets a new command and its own parameter list.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID opens the column list with no comma, so it must be
                                ' non-empty.
                                If res.TxnLineID <> "" Then
                                    ' TxnLineID leads the column list. It is also the key the
                                    ' nested-line delete uses further down.
                                    .Parameters.Add(New OracleParameter("TxnLineID", res.TxnLineID))
                                    sSQLColumns = sSQLColumns & "TxnLineID"
                                    sSQLValues = sSQLValues & ":TxnLineID"
                                End If
                                ' The item and item-group references are separate pairs, each
                                ' written only for the halves present.
                                If res.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", res.ItemRef_ListID))
                                    sSQLColumns = sSQLColumns & ",ItemRef_ListID"
                                    sSQLValues = sSQLValues & ",:ItemRef_ListID"
                                End If
                                If res.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", res.ItemRef_FullName))
                                    sSQLColumns = sSQLColumns & ",ItemRef_FullName"
                                    sSQLValues = sSQLValues & ",:ItemRef_FullName"
                                End If
                                If res.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", res.ItemGroupRef_ListID))
                                    sSQLColumns = sSQLColumns & ",ItemGroupRef_ListID"
                                    sSQLValues = sSQLValues & ",:ItemGroupRef_ListID"
                                End If
                                If res.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", res.ItemGroupRef_FullName))
                                    sSQLColumns = sSQLColumns & ",ItemGroupRef_FullName"
                                    sSQLValues = sSQLValues & ",:ItemGroupRef_FullName"
                                End If
                                ' Desc goes to the Description column, as for item lines.
                                If res.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", res.Desc))
                                    sSQLColumns = sSQLColumns & ",Description"
                                    sSQLValues = sSQLValues & ",:Description"
                                End If
                                ' Quantity is parsed as a decimal. A failure skips this group row
                                ' and all its nested lines.
                                If res.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(res.Quantity)))
                                    sSQLColumns = sSQLColumns & ",Quantity"
                                    sSQLValues = sSQLValues & ",:Quantity"
                                End If
                                ' UnitOfMeasure is bound as text.
                                If res.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", res.UnitOfMeasure))
                                    sSQLColumns = sSQLColumns & ",UnitOfMeasure"
                                    sSQLValues = sSQLValues & ",:UnitOfMeasure"
                                End If
                                ' The override unit-of-measure pair is written independently.
                                If res.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", res.OverrideUOMSetRef_ListID))
                                    sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_ListID"
                                    sSQLValues = sSQLValues & ",:OverrideUOMSetRef_ListID"
                                End If
                                If res.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", res.OverrideUOMSetRef_FullName))
                                    sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_FullName"
                                    sSQLValues = sSQLValues & ",:OverrideUOMSetRef_FullName"
                                End If
                                If res.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with the current culture. If it fails
                                    ' to parse, the group row and all its nested lines are
                                    ' skipped.
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(res.TotalAmount)))
                                    sSQLColumns = sSQLColumns & ",TotalAmount"
                                    sSQLValues = sSQLValues & ",:TotalAmount"
                                End If
                                ' The fifteen custom fields are optional text columns, as for item
                                ' lines.
                                If res.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", res.CustomField1))
                                    sSQLColumns = sSQLColumns & ",CustomField1"
                                    sSQLValues = sSQLValues & ",:CustomField1"
                                End If
                                If res.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", res.CustomField2))
                                    sSQLColumns = sSQLColumns & ",CustomField2"
                                    sSQLValues = sSQLValues & ",:CustomField2"
                                End If
                                If res.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", res.CustomField3))
                                    sSQLColumns = sSQLColumns & ",CustomField3"
                                    sSQLValues = sSQLValues & ",:CustomField3"
                                End If
                                If res.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", res.CustomField4))
                                    sSQLColumns = sSQLColumns & ",CustomField4"
                                    sSQLValues = sSQLValues & ",:CustomField4"
                                End If
                                If res.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", res.CustomField5))
                                    sSQLColumns = sSQLColumns & ",CustomField5"
                                    sSQLValues = sSQLValues & ",:CustomField5"
                                End If
                                If res.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", res.CustomField6))
                                    sSQLColumns = sSQLColumns & ",CustomField6"
                                    sSQLValues = sSQLValues & ",:CustomField6"
                                End If
                                If res.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", res.CustomField7))
                                    sSQLColumns = sSQLColumns & ",CustomField7"
                                    sSQLValues = sSQLValues & ",:CustomField7"
                                End If
                                If res.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", res.CustomField8))
                                    sSQLColumns = sSQLColumns & ",CustomField8"
                                    sSQLValues = sSQLValues & ",:CustomField8"
                                End If
                                If res.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", res.CustomField9))
                                    sSQLColumns = sSQLColumns & ",CustomField9"
                                    sSQLValues = sSQLValues & ",:CustomField9"
                                End If
                                If res.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", res.CustomField10))
                                    sSQLColumns = sSQLColumns & ",CustomField10"
                                    sSQLValues = sSQLValues & ",:CustomField10"
                                End If
                                If res.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", res.CustomField11))
                                    sSQLColumns = sSQLColumns & ",CustomField11"
                                    sSQLValues = sSQLValues & ",:CustomField11"
                                End If
                                If res.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", res.CustomField12))
                                    sSQLColumns = sSQLColumns & ",CustomField12"
                                    sSQLValues = sSQLValues & ",:CustomField12"
                                End If
                                If res.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", res.CustomField13))
                                    sSQLColumns = sSQLColumns & ",CustomField13"
                                    sSQLValues = sSQLValues & ",:CustomField13"
                                End If
                                If res.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", res.CustomField14))
                                    sSQLColumns = sSQLColumns & ",CustomField14"
                                    sSQLValues = sSQLValues & ",:CustomField14"
                                End If
                                If res.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", res.CustomField15))
                                    sSQLColumns = sSQLColumns & ",CustomField15"
                                    sSQLValues = sSQLValues & ",:CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the group line object.
                                If res.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", res.PARENT_IDKEY))
                                    sSQLColumns = sSQLColumns & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum uses the same -1 rule as elsewhere.
                                If res.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", res.SeqNum.ToString()))
                                    sSQLColumns = sSQLColumns & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If
                                ' Example: a group line with TxnLineID and TotalAmount 50 gives
                                ' "INSERT INTO itemgrouplineret ( TxnLineID,TotalAmount ) VALUES (
                                ' :TxnLineID,:TotalAmount )".
                                sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                                ' The connection and text are set only after the group statement
                                ' is complete.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' The group row is written before its nested item lines and is not
                            ' undone if one of them fails. A failing nested insert drops out of
                            ' this Try. The remaining nested lines of that group are then skipped,
                            ' and the error is logged under the group line's TxnLineID and the
                            ' ItemGroupLine table.
                            commandOracle.ExecuteNonQuery()
                            ' Once the group row is written, its nested lines are cleared by the
                            ' group's TxnLineID even when the new nested list is empty. This
                            ' differs from the other passes, which skip the delete when the new
                            ' list is empty.
                            commandOracle.Dispose()
                            ' delete child table 
                            DeleteChildRecordFromDB("itemlineret", res.TxnLineID)
                            ' Nested lines go into the same itemlineret table as top-level item
                            ' lines. The delete just above is keyed by the group line's TxnLineID,
                            ' not the check's TxnID. This inner loop has no cancel check and no
                            ' Try of its own, so one bad nested line ends the whole group.
                            For Each res1 As ItemLineRet In res.itemLineRetList
                                ' The fragments are reset for each nested line, which overwrites
                                ' the group's statement in sSQLCmd.
                                sSQLColumns = ""
                                sSQLValues = ""
                                sSQLCmd = "INSERT INTO itemlineret ( "

                                ' Each nested line gets a new command. The group's command was
                                ' already disposed above.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' TxnLineID is the first column with no comma, so the nested
                                    ' line must carry one for the insert to parse.
                                    If res1.TxnLineID <> "" Then
                                        ' The nested line's TxnLineID is the leading column. A
                                        ' failure here is still logged under the group's
                                        ' TxnLineID.
                                        .Parameters.Add(New OracleParameter("TxnLineID", res1.TxnLineID))
                                        sSQLColumns = sSQLColumns & "TxnLineID"
                                        sSQLValues = sSQLValues & ":TxnLineID"
                                    End If
                                    ' The nested item reference pair follows the same independent
                                    ' rule as for top-level lines.
                                    If res1.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", res1.ItemRef_ListID))
                                        sSQLColumns = sSQLColumns & ",ItemRef_ListID"
                                        sSQLValues = sSQLValues & ",:ItemRef_ListID"
                                    End If
                                    If res1.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", res1.ItemRef_FullName))
                                        sSQLColumns = sSQLColumns & ",ItemRef_FullName"
                                        sSQLValues = sSQLValues & ",:ItemRef_FullName"
                                    End If
                                    ' The sales rep, site and site-location pairs are each
                                    ' optional, as for top-level lines.
                                    If res1.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", res1.SalesRepRef_ListID))
                                        sSQLColumns = sSQLColumns & ",SalesRepRef_ListID"
                                        sSQLValues = sSQLValues & ",:SalesRepRef_ListID"
                                    End If
                                    If res1.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", res1.SalesRepRef_FullName))
                                        sSQLColumns = sSQLColumns & ",SalesRepRef_FullName"
                                        sSQLValues = sSQLValues & ",:SalesRepRef_FullName"
                                    End If
                                    If res1.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", res1.InvSiteRef_ListID))
                                        sSQLColumns = sSQLColumns & ",InvSiteRef_ListID"
                                        sSQLValues = sSQLValues & ",:InvSiteRef_ListID"
                                    End If
                                    If res1.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", res1.InvSiteRef_FullName))
                                        sSQLColumns = sSQLColumns & ",InvSiteRef_FullName"
                                        sSQLValues = sSQLValues & ",:InvSiteRef_FullName"
                                    End If
                                    If res1.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", res1.InvSiteLocRef_ListID))
                                        sSQLColumns = sSQLColumns & ",InvSiteLocRef_ListID"
                                        sSQLValues = sSQLValues & ",:InvSiteLocRef_ListID"
                                    End If
                                    If res1.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", res1.InvSiteLocRef_FullName))
                                        sSQLColumns = sSQLColumns & ",InvSiteLocRef_FullName"
                                        sSQLValues = sSQLValues & ",:InvSiteLocRef_FullName"
                                    End If
                                    ' SerialNumber and LotNumber are stored as text.
                                    If res1.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", res1.SerialNumber))
                                        sSQLColumns = sSQLColumns & ",SerialNumber"
                                        sSQLValues = sSQLValues & ",:SerialNumber"
                                    End If
                                    If res1.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", res1.LotNumber))
                                        sSQLColumns = sSQLColumns & ",LotNumber"
                                        sSQLValues = sSQLValues & ",:LotNumber"
                                    End If
                                    ' Desc maps to the Description column, as for top-level lines.
                                    If res1.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", res1.Desc))
                                        sSQLColumns = sSQLColumns & ",Description"
                                        sSQLValues = sSQLValues & ",:Description"
                                    End If
                                    If res1.Quantity <> "" Then
                                        ' A Quantity that fails to parse here ends the whole
                                        ' group's nested loop, not just this line.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(res1.Quantity)))
                                        sSQLColumns = sSQLColumns & ",Quantity"
                                        sSQLValues = sSQLValues & ",:Quantity"
                                    End If
                                    ' UnitOfMeasure is bound as text.
                                    If res1.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", res1.UnitOfMeasure))
                                        sSQLColumns = sSQLColumns & ",UnitOfMeasure"
                                        sSQLValues = sSQLValues & ",:UnitOfMeasure"
                                    End If
                                    ' The override unit-of-measure pair is written independently.
                                    If res1.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", res1.OverrideUOMSetRef_ListID))
                                        sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_ListID"
                                        sSQLValues = sSQLValues & ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If res1.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", res1.OverrideUOMSetRef_FullName))
                                        sSQLColumns = sSQLColumns & ",OverrideUOMSetRef_FullName"
                                        sSQLValues = sSQLValues & ",:OverrideUOMSetRef_FullName"
                                    End If
                                    ' A Cost or Amount that does not parse ends the nested loop at
                                    ' this line. Lines already inserted for this group stay.
                                    If res1.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(res1.Cost)))
                                        sSQLColumns = sSQLColumns & ",Cost"
                                        sSQLValues = sSQLValues & ",:Cost"
                                    End If
                                    If res1.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(res1.Amount)))
                                        sSQLColumns = sSQLColumns & ",Amount"
                                        sSQLValues = sSQLValues & ",:Amount"
                                    End If
                                    ' The customer, class and tax code pairs follow the same
                                    ' independent rule.
                                    If res1.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", res1.CustomerRef_ListID))
                                        sSQLColumns = sSQLColumns & ",CustomerRef_ListID"
                                        sSQLValues = sSQLValues & ",:CustomerRef_ListID"
                                    End If
                                    If res1.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", res1.CustomerRef_FullName))
                                        sSQLColumns = sSQLColumns & ",CustomerRef_FullName"
                                        sSQLValues = sSQLValues & ",:CustomerRef_FullName"
                                    End If
                                    If res1.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", res1.ClassRef_ListID))
                                        sSQLColumns = sSQLColumns & ",ClassRef_ListID"
                                        sSQLValues = sSQLValues & ",:ClassRef_ListID"
                                    End If
                                    If res1.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", res1.ClassRef_FullName))
                                        sSQLColumns = sSQLColumns & ",ClassRef_FullName"
                                        sSQLValues = sSQLValues & ",:ClassRef_FullName"
                                    End If
                                    If res1.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", res1.SalesTaxCodeRef_ListID))
                                        sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_ListID"
                                        sSQLValues = sSQLValues & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If res1.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", res1.SalesTaxCodeRef_FullName))
                                        sSQLColumns = sSQLColumns & ",SalesTaxCodeRef_FullName"
                                        sSQLValues = sSQLValues & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    ' BillableStatus is raw text.
                                    If res1.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", res1.BillableStatus))
                                        sSQLColumns = sSQLColumns & ",BillableStatus"
                                        sSQLValues = sSQLValues & ",:BillableStatus"
                                    End If
                                    ' The link columns are bound as text with no existence check.
                                    If res1.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", res1.LinkedTxnID))
                                        sSQLColumns = sSQLColumns & ",LinkedTxnID"
                                        sSQLValues = sSQLValues & ",:LinkedTxnID"
                                    End If
                                    If res1.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", res1.LinkedTxnLineID))
                                        sSQLColumns = sSQLColumns & ",LinkedTxnLineID"
                                        sSQLValues = sSQLValues & ",:LinkedTxnLineID"
                                    End If
                                    ' The custom fields are optional text columns, as for
                                    ' top-level lines.
                                    If res1.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", res1.CustomField1))
                                        sSQLColumns = sSQLColumns & ",CustomField1"
                                        sSQLValues = sSQLValues & ",:CustomField1"
                                    End If
                                    If res1.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", res1.CustomField2))
                                        sSQLColumns = sSQLColumns & ",CustomField2"
                                        sSQLValues = sSQLValues & ",:CustomField2"
                                    End If
                                    If res1.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", res1.CustomField3))
                                        sSQLColumns = sSQLColumns & ",CustomField3"
                                        sSQLValues = sSQLValues & ",:CustomField3"
                                    End If
                                    If res1.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", res1.CustomField4))
                                        sSQLColumns = sSQLColumns & ",CustomField4"
                                        sSQLValues = sSQLValues & ",:CustomField4"
                                    End If
                                    If res1.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", res1.CustomField5))
                                        sSQLColumns = sSQLColumns & ",CustomField5"
                                        sSQLValues = sSQLValues & ",:CustomField5"
                                    End If
                                    If res1.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", res1.CustomField6))
                                        sSQLColumns = sSQLColumns & ",CustomField6"
                                        sSQLValues = sSQLValues & ",:CustomField6"
                                    End If
                                    If res1.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", res1.CustomField7))
                                        sSQLColumns = sSQLColumns & ",CustomField7"
                                        sSQLValues = sSQLValues & ",:CustomField7"
                                    End If
                                    If res1.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", res1.CustomField8))
                                        sSQLColumns = sSQLColumns & ",CustomField8"
                                        sSQLValues = sSQLValues & ",:CustomField8"
                                    End If
                                    If res1.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", res1.CustomField9))
                                        sSQLColumns = sSQLColumns & ",CustomField9"
                                        sSQLValues = sSQLValues & ",:CustomField9"
                                    End If
                                    If res1.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", res1.CustomField10))
                                        sSQLColumns = sSQLColumns & ",CustomField10"
                                        sSQLValues = sSQLValues & ",:CustomField10"
                                    End If
                                    If res1.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", res1.CustomField11))
                                        sSQLColumns = sSQLColumns & ",CustomField11"
                                        sSQLValues = sSQLValues & ",:CustomField11"
                                    End If
                                    If res1.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", res1.CustomField12))
                                        sSQLColumns = sSQLColumns & ",CustomField12"
                                        sSQLValues = sSQLValues & ",:CustomField12"
                                    End If
                                    If res1.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", res1.CustomField13))
                                        sSQLColumns = sSQLColumns & ",CustomField13"
                                        sSQLValues = sSQLValues & ",:CustomField13"
                                    End If
                                    If res1.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", res1.CustomField14))
                                        sSQLColumns = sSQLColumns & ",CustomField14"
                                        sSQLValues = sSQLValues & ",:CustomField14"
                                    End If
                                    If res1.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", res1.CustomField15))
                                        sSQLColumns = sSQLColumns & ",CustomField15"
                                        sSQLValues = sSQLValues & ",:CustomField15"
                                    End If
                                    ' PARENT_IDKEY comes from the nested line object itself.
                                    If res1.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", res1.PARENT_IDKEY))
                                        sSQLColumns = sSQLColumns & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when the nested line
                                    ' carries one. It is the only column in this insert that can
                                    ' link the row to its group.
                                    If res1.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", res1.GroupPARENT_IDKEY))
                                        sSQLColumns = sSQLColumns & ",GroupPARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",:GroupPARENT_IDKEY"
                                    End If
                                    ' SeqNum uses the same -1 rule.
                                    If res1.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", res1.SeqNum.ToString()))
                                        sSQLColumns = sSQLColumns & ",SeqNum"
                                        sSQLValues = sSQLValues & ",:SeqNum"
                                    End If
                                    ' The nested line's parameters follow the order of its
                                    ' placeholders, as positional binding requires.
                                    sSQLCmd = sSQLCmd & sSQLColumns & " ) VALUES ( " & sSQLValues & " )"

                                    ' Each nested statement is wired to the same shared connection
                                    ' as every other statement in this method.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With
                                ' Nested inserts raise no ChildRecordEvent and do not change
                                ' RecordCount, so progress shows only group lines.
                                commandOracle.ExecuteNonQuery()
                                ' The nested command is disposed after each line. If a nested
                                ' insert throws, this Dispose is skipped and control goes straight
                                ' to the Catch.
                                commandOracle.Dispose()
                            Next
                        Catch ex As Exception
                            ' The log shows the group line's TxnLineID even when the failure came
                            ' from a nested item line. sSQLCmd then holds the nested statement.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & res.TxnLineID &
                                 ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Nested-line failures are also recorded under ItemGroupLine, not
                            ' ItemLineRet.
                            NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, res.TxnLineID)
                        End Try
                    Next
                    ' One empty table name is raised per check with group lines, after its last
                    ' group and nested line.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If
    End Sub
#End Region

End Class
