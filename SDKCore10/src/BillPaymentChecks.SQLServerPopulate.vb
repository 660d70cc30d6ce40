Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.Odbc
Imports System.Data.SqlClient


Partial Public Class BillPaymentChecks
#Region "Local Members Sql"

    ''' <summary>
    ''' Writes each payment in two passes. The first pass updates or inserts the billpaymentcheck
    ''' row. The second pass replaces each payment's appliedtotxnret rows when sub-table population
    ''' is enabled. A failure on one record or one child is logged and recorded, and processing
    ''' moves on to the next.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _billPaymentCheckList As System.Collections.Generic.List(Of BillPaymentCheck))

        ' Holds the COUNT lookup text. It is rebuilt only when the lookup runs and never feeds the
        ' update or insert commands.
        Dim sSqlcmdKey As String = ""
        ' Shared by the parent update, the parent insert and every child insert. Each path starts
        ' it over from a fixed prefix, and both Catch blocks log whatever it holds. The logged
        ' text is therefore the statement that was being built when the error occurred.
        Dim sSqlCmd As String = ""
        ' Column list for an INSERT. It grows in step with sSqlcmdValues: every branch that
        ' appends a column name also appends the matching placeholder, so the nth column pairs
        ' with the nth parameter.
        Dim sSqlcmdSub As String = ""
        ' Placeholder list for an INSERT. It is cleared together with sSqlcmdSub before each
        ' parent or child insert, so nothing from the previous record survives into the next
        ' statement.
        Dim sSqlcmdValues As String = ""
        ' Declared as Object because it holds the ExecuteScalar result. It starts at 0, so when no
        ' lookup has run the record goes down the insert path.
        Dim nCtr As Object = 0
        ' Running total of child rows. It is added to in the first pass only after a parent's
        ' write succeeds, then passed as the total in ChildRecordEvent. It counts children of
        ' parents written without error, while the second pass inserts children of every parent.
        Dim nChildCtr As Long = 0
        ' Declared outside both loops, so the Catch can log the current record's TxnID and the
        ' second pass can reuse the same variable.
        Dim dr As BillPaymentCheck

        ' First pass. The Try sits inside the loop, so an exception on one record ends only that
        ' record's iteration.
        For Each dr In _billPaymentCheckList

            ' Everything for one parent lies in this Try: the lookup, each field conversion, the
            ' execute and the child count. If a conversion throws before the execute, nothing is
            ' written for that record.
            Try

                ' Raised for every record before the cancel check, so the status shows once more
                ' even when the run is being cancelled.
                RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")

                ' Cancelling here ends the method before the child pass, so no child rows are
                ' replaced for any record in this call.
                If gCancel = True Then
                    ' The caller learns of the cancel only through this event, since the method
                    ' returns no value.
                    RaiseEvent CancelEvent()
                    ' Rows already written for earlier records stay in the table. No transaction
                    ' is attached to any command in this method, so nothing is rolled back.
                    Return
                End If

                ' The COUNT lookup runs only when one of these three settings holds. Otherwise
                ' nCtr keeps the value it already had, which is 0 unless an earlier record in this
                ' call was looked up.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count by TxnID is the only input that chooses between update and insert:
                    ' 0 leads to an insert, and any value above 0 leads to an update.
                    sSqlcmdKey = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    ' commandSQL and oConnSQL are shared members. This method never opens the
                    ' connection, and SqlCommand execution throws when it is closed, so oConnSQL
                    ' must be open before the call. Otherwise every record fails inside its Try.
                    commandSQL = New SqlCommand(sSqlcmdKey, oConnSQL)
                    ' A null parameter value counts as not supplied in SqlClient, so a Nothing
                    ' TxnID is sent as an empty string instead.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    ' COUNT(*) without GROUP BY returns exactly one row, so the result is a
                    ' number. For example, it is 0 for a TxnID not yet stored and 1 when one row
                    ' already has it.
                    nCtr = commandSQL.ExecuteScalar
                End If

                ' ExecuteScalar returns the COUNT as an Integer. Because nCtr is an Object, this
                ' comparison is late-bound.
                If nCtr > 0 Then
                    'Record has been previously added to database and needs updated
                    sSqlCmd = "UPDATE billpaymentcheck Set "

                    ' A new command is created per record, so parameters from the previous record
                    ' cannot carry over. The Clear that follows acts on a collection that starts
                    ' empty.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' In VB a Nothing string compares equal to "", so a Nothing field and an
                        ' empty field are treated the same in every check below.
                        If dr.TimeCreated <> "" Then
                            ' The DateTime and Decimal conversions use the current culture, so the
                            ' same text can parse differently on another machine. A failed parse
                            ' skips the whole record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' Every SET entry starts with a comma. The comma before the first
                            ' entry is removed once the SET list is built.
                            sSqlCmd &= ",TimeCreated=@TimeCreated"
                        End If
                        ' As with TimeCreated, an empty TimeModified adds neither a parameter nor
                        ' a SET entry, so the stored value stays.
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSqlCmd &= ",TimeModified=@TimeModified"
                        End If
                        ' Sent as text exactly as received. It is not parsed, so this field cannot
                        ' throw here.
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSqlCmd &= ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Integer.Parse throws on text that is not a whole number or is
                            ' outside the Int32 range, for example "2147483648". The Catch below
                            ' then logs the error and skips this record.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sSqlCmd &= ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference, number, memo and address columns are always written, and
                        ' DBNull is sent when the field is empty, so an update clears them. Dates,
                        ' amounts, TxnNumber, EditSequence, IsToBePrinted, ExternalGUID and
                        ' UserData are left as stored when empty.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            ' AddWithValue infers the SQL type from the .NET type, so a String
                            ' value is sent as an nvarchar parameter.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which SqlClient sends as SQL NULL.
                            ' The column is set to NULL rather than skipped.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' The SET entry sits outside the If/Else, so it is added in both branches.
                        ' The SET list therefore always holds at least this entry, and the UPDATE
                        ' is never left with an empty SET.
                        sSqlCmd &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sSqlCmd &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        sSqlCmd &= ",APAccountRef_ListID=@APAccountRef_ListID"
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        sSqlCmd &= ",APAccountRef_FullName=@APAccountRef_FullName"
                        ' Convert.ToDateTime yields a DateTime, so the value reaches SQL Server as
                        ' a datetime parameter rather than as text.
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSqlCmd &= ",TxnDate=@TxnDate"
                        End If
                        ' The bank account reference pair follows the same NULL-when-empty rule as
                        ' the payee and AP account pairs above.
                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", Convert.DBNull)
                        End If
                        sSqlCmd &= ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", Convert.DBNull)
                        End If
                        sSqlCmd &= ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        ' Convert.ToDecimal turns text such as "125.40" into the Decimal 125.40
                        ' under a culture whose decimal separator is a period, and AddWithValue
                        ' sends it as a decimal parameter. Text with letters throws
                        ' FormatException and skips the record.
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sSqlCmd &= ",Amount=@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSqlCmd &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSqlCmd &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExchangeRate and AmountInHomeCurrency follow the same Decimal rule as
                        ' Amount: empty text leaves the stored value, and text that cannot be
                        ' parsed skips the record.
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSqlCmd &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            sSqlCmd &= ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' Kept as text, not parsed, so a value such as "0042" keeps its leading
                        ' zeros.
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sSqlCmd &= ",RefNumber=@RefNumber"
                        ' In this UPDATE the column is written as Memo with the parameter @Memo.
                        ' The INSERT path below uses a bracketed column name and a different
                        ' parameter name for the same field.
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Memo=@Memo"
                        ' From here through Address_Note, each address column uses one pattern:
                        ' the text when filled, NULL when empty, and a SET entry either way.
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Addr1=@Address_Addr1"
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Addr2=@Address_Addr2"
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Addr3=@Address_Addr3"
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Addr4=@Address_Addr4"
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Addr5=@Address_Addr5"
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_City=@Address_City"
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_State=@Address_State"
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_PostalCode=@Address_PostalCode"
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Country=@Address_Country"
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        sSqlCmd &= ",Address_Note=@Address_Note"
                        If dr.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter
                            ' case. A value such as "1" throws and lands in the Catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            sSqlCmd &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' Sent as the raw string. It is not parsed into a Guid here, so any text
                        ' is passed to the server as it is.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSqlCmd &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSqlCmd &= ",UserData=@UserData"
                        End If
                        ' Every entry was appended with a leading comma, so at this point the text
                        ' reads like "UPDATE billpaymentcheck Set ,TimeCreated=@TimeCreated,...".
                        ' The Replace turns "Set ," into "Set ". It matches case-sensitively and
                        ' only with that exact spacing, so the prefix built above and this pattern
                        ' must change together.
                        sSqlCmd = sSqlCmd.Replace("Set ,", "Set ")
                        ' The WHERE clause is appended only for a non-empty TxnID. With an empty
                        ' TxnID the statement has no WHERE, and the UPDATE applies to every row of
                        ' billpaymentcheck.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSqlCmd &= " WHERE TxnID=@TxnID"
                        End If

                        ' Connection, command type and text are set after the parameters. None of
                        ' them is used until ExecuteNonQuery, so their order within the With does
                        ' not matter.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSqlCmd
                    End With

                    ' The affected-row count that ExecuteNonQuery returns is ignored, so
                    ' gRowsUpdated counts statements that ran, not rows changed.
                    commandSQL.ExecuteNonQuery()
                    ' Counted only after ExecuteNonQuery returns without throwing.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'this is a new record, so insert it to database
                    sSqlcmdSub = ""
                    sSqlcmdValues = ""
                    ' Empty fields are left out of the column list entirely, so they take whatever
                    ' the table gives a column that is not supplied.
                    sSqlCmd = "INSERT INTO billpaymentcheck ( "

                    ' A fresh command, as in the update path, so no parameter from an earlier
                    ' record or child is present.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' TxnID is the only column added without a leading comma, so it must
                            ' stay first. If it were empty, the column list would begin with a
                            ' comma.
                            sSqlcmdSub &= "TxnID"
                            sSqlcmdValues &= "@TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            ' Time stamps parse into DateTime values just as in the update path,
                            ' so text that fails there also fails here.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSqlcmdSub &= ",TimeCreated"
                            sSqlcmdValues &= ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSqlcmdSub &= ",TimeModified"
                            sSqlcmdValues &= ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSqlcmdSub &= ",EditSequence"
                            sSqlcmdValues &= ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Same Int32 parse as the update path. For example, "105" becomes the
                            ' Integer 105 and is sent as an int parameter.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sSqlcmdSub &= ",TxnNumber"
                            sSqlcmdValues &= ",@TxnNumber"
                        End If
                        ' Unlike the update path, an empty reference field is left out here rather
                        ' than sent as NULL. The same empty field therefore writes NULL on update
                        ' but nothing on insert.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            sSqlcmdSub &= ",PayeeEntityRef_ListID"
                            sSqlcmdValues &= ",@PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            sSqlcmdSub &= ",PayeeEntityRef_FullName"
                            sSqlcmdValues &= ",@PayeeEntityRef_FullName"
                        End If
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                            sSqlcmdSub &= ",APAccountRef_ListID"
                            sSqlcmdValues &= ",@APAccountRef_ListID"
                        End If
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                            sSqlcmdSub &= ",APAccountRef_FullName"
                            sSqlcmdValues &= ",@APAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSqlcmdSub &= ",TxnDate"
                            sSqlcmdValues &= ",@TxnDate"
                        End If
                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                            sSqlcmdSub &= ",BankAccountRef_ListID"
                            sSqlcmdValues &= ",@BankAccountRef_ListID"
                        End If
                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                            sSqlcmdSub &= ",BankAccountRef_FullName"
                            sSqlcmdValues &= ",@BankAccountRef_FullName"
                        End If
                        ' Same Decimal conversion as the update. A failure here throws before
                        ' ExecuteNonQuery, so no row is added for this record.
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sSqlcmdSub &= ",Amount"
                            sSqlcmdValues &= ",@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            sSqlcmdSub &= ",CurrencyRef_ListID"
                            sSqlcmdValues &= ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            sSqlcmdSub &= ",CurrencyRef_FullName"
                            sSqlcmdValues &= ",@CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSqlcmdSub &= ",ExchangeRate"
                            sSqlcmdValues &= ",@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            sSqlcmdSub &= ",AmountInHomeCurrency"
                            sSqlcmdValues &= ",@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sSqlcmdSub &= ",RefNumber"
                            sSqlcmdValues &= ",@RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            ' The parameter name differs from the column name. Only the parameter
                            ' added here and the name in the VALUES list have to match.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            ' Square brackets delimit the column name for SQL Server, so the name
                            ' is read as a plain identifier.
                            sSqlcmdSub &= ",[Memo]"
                            sSqlcmdValues &= ",@FooMemo"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            sSqlcmdSub &= ",Address_Addr1"
                            sSqlcmdValues &= ",@Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            sSqlcmdSub &= ",Address_Addr2"
                            sSqlcmdValues &= ",@Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            sSqlcmdSub &= ",Address_Addr3"
                            sSqlcmdValues &= ",@Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            sSqlcmdSub &= ",Address_Addr4"
                            sSqlcmdValues &= ",@Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            sSqlcmdSub &= ",Address_Addr5"
                            sSqlcmdValues &= ",@Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            sSqlcmdSub &= ",Address_City"
                            sSqlcmdValues &= ",@Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            sSqlcmdSub &= ",Address_State"
                            sSqlcmdValues &= ",@Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            sSqlcmdSub &= ",Address_PostalCode"
                            sSqlcmdValues &= ",@Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            sSqlcmdSub &= ",Address_Country"
                            sSqlcmdValues &= ",@Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            sSqlcmdSub &= ",Address_Note"
                            sSqlcmdValues &= ",@Address_Note"
                        End If
                        If dr.IsToBePrinted <> "" Then
                            ' Same Boolean rule as the update path. For example, "true" becomes
                            ' True and is sent as a bit parameter.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            sSqlcmdSub &= ",IsToBePrinted"
                            sSqlcmdValues &= ",@IsToBePrinted"
                        End If
                        ' Passed as text, as in the update path, without conversion to a Guid.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSqlcmdSub &= ",ExternalGUID"
                            sSqlcmdValues &= ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSqlcmdSub &= ",UserData"
                            sSqlcmdValues &= ",@UserData"
                        End If

                        ' For example, if only TxnID and Amount are set, this builds: INSERT INTO
                        ' billpaymentcheck ( TxnID,Amount ) VALUES ( @TxnID,@Amount ).
                        sSqlCmd &= sSqlcmdSub & " ) VALUES ( " & sSqlcmdValues & " )"

                        ' If every field is empty, both lists are empty and the text becomes
                        ' "INSERT INTO billpaymentcheck (  ) VALUES (  )". SQL Server rejects that
                        ' syntax, so the record goes to the Catch and is skipped.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSqlCmd
                    End With

                    ' As with the update, only the absence of an exception matters here. The
                    ' returned row count is not used.
                    commandSQL.ExecuteNonQuery()
                    ' Counted only after ExecuteNonQuery returns without throwing.
                    GlobalVariable.gRowsAdded += 1
                End If

                ' Progress counts only rows that were written successfully, measured against
                ' gtotalRecord. Failed records are never counted.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                'child records
                nChildCtr += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' sSqlCmd holds whatever command text had been built when the exception was
                ' thrown.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + dr.TxnID + ". " + sSqlCmd + " " + ex.Message, gMyName, False)
                ' Records the failure under TableNameQB with the parent's TxnID. Together with the
                ' log line, each failed parent produces two entries before the loop moves on.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, dr.TxnID)
            End Try
        Next

        ' Per-parent child index, set back to 0 before each parent's children are inserted.
        Dim nChildRecCtr As Long

        ' This second pass covers every record in the list, including those whose parent write
        ' failed in the first pass.
        For Each dr In _billPaymentCheckList

            'AppliedToTxnRet
            If gSupportSubTablesPopulate = True Then
                ' This pass has no Try outside the child loop. An exception in this check, in the
                ' cancel handling or in DeleteChildRecordFromDB leaves the method at once and
                ' skips all later parents. A parent with zero children is passed over entirely, so
                ' DeleteChildRecordFromDB is not called for it.
                If dr.appliedToTxnRetList.Count > 0 Then

                    ' The cancel check in this pass runs only for records that have child rows.
                    If gCancel = True Then
                        ' Checked once per parent that has children, before that parent's
                        ' DeleteChildRecordFromDB call. A cancel noticed here therefore comes
                        ' before any change to that parent's child rows.
                        RaiseEvent CancelEvent()
                        ' Earlier parents keep the children inserted in this pass, and later
                        ' parents are left untouched.
                        Return
                    End If

                    'Delete child records from Sql database based on parent's TXNID
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' Announces the child table before its rows. It pairs with the empty-name
                    ' event raised after this parent's children, so listeners see one start and
                    ' one end per parent.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    ' Child numbering restarts at 1 for each parent payment.
                    nChildRecCtr = 0
                    ' Children are inserted in list order, after the DeleteChildRecordFromDB call
                    ' for this parent.
                    For Each ds As AppliedToTxnRet In dr.appliedToTxnRetList
                        ' Each child insert has its own Try, so one bad child is logged and the
                        ' remaining children are still inserted.
                        Try
                            ' Incremented before the event, so the first child reports 1. A parent
                            ' with three children reports 1, 2 and 3 against the overall total
                            ' held in nChildCtr.
                            nChildRecCtr += 1
                            ' CInt throws an OverflowException above Int32.MaxValue. That would
                            ' land in this child's Catch.
                            RaiseEvent ChildRecordEvent(CInt(nChildRecCtr), CInt(nChildCtr))

                            ' Reset for every child, so one child's columns never leak into the
                            ' next statement and the Catch logs only this child's text.
                            sSqlcmdSub = ""
                            sSqlcmdValues = ""
                            sSqlCmd = "INSERT INTO appliedtotxnret ( "

                            ' A new command per child, as in the parent paths, so the previous
                            ' child's parameters are gone.
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' This is the child's own TxnID, read from ds rather than from the
                                ' parent. Like the parent insert, it is the only entry appended
                                ' without a leading comma.
                                If ds.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", ds.TxnID)
                                    sSqlcmdSub &= "TxnID"
                                    sSqlcmdValues &= "@TxnID"
                                End If
                                If ds.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", ds.TxnType)
                                    sSqlcmdSub &= ",TxnType"
                                    sSqlcmdValues &= ",@TxnType"
                                End If
                                If ds.TxnDate <> "" Then
                                    ' The child's date parses the same way as the parent's. A
                                    ' failure here skips just this child.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ds.TxnDate))
                                    sSqlcmdSub &= ",TxnDate"
                                    sSqlcmdValues &= ",@TxnDate"
                                End If
                                If ds.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", ds.RefNumber)
                                    sSqlcmdSub &= ",RefNumber"
                                    sSqlcmdValues &= ",@RefNumber"
                                End If
                                If ds.BalanceRemaining <> "" Then
                                    ' BalanceRemaining and each amount field after it, through
                                    ' DiscountAmount, go through Convert.ToDecimal. An empty one
                                    ' is left out of the insert, and one that cannot be parsed
                                    ' throws into this child's Catch.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(ds.BalanceRemaining))
                                    sSqlcmdSub &= ",BalanceRemaining"
                                    sSqlcmdValues &= ",@BalanceRemaining"
                                End If
                                If ds.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(ds.CreditRemaining))
                                    sSqlcmdSub &= ",CreditRemaining"
                                    sSqlcmdValues &= ",@CreditRemaining"
                                End If
                                If ds.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(ds.CreditRemainingInHomeCurrency))
                                    sSqlcmdSub &= ",CreditRemainingInHomeCurrency"
                                    sSqlcmdValues &= ",@CreditRemainingInHomeCurrency"
                                End If
                                If ds.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(ds.RefundAmountInHomeCurrency))
                                    sSqlcmdSub &= ",RefundAmountInHomeCurrency"
                                    sSqlcmdValues &= ",@RefundAmountInHomeCurrency"
                                End If
                                If ds.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ds.Amount))
                                    sSqlcmdSub &= ",Amount"
                                    sSqlcmdValues &= ",@Amount"
                                End If
                                If ds.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(ds.DiscountAmount))
                                    sSqlcmdSub &= ",DiscountAmount"
                                    sSqlcmdValues &= ",@DiscountAmount"
                                End If
                                If ds.DiscountAccountRef_ListID <> "" Then
                                    ' The discount account and class references are text, left out
                                    ' when empty, as in the parent insert.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", ds.DiscountAccountRef_ListID)
                                    sSqlcmdSub &= ",DiscountAccountRef_ListID"
                                    sSqlcmdValues &= ",@DiscountAccountRef_ListID"
                                End If
                                If ds.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", ds.DiscountAccountRef_FullName)
                                    sSqlcmdSub &= ",DiscountAccountRef_FullName"
                                    sSqlcmdValues &= ",@DiscountAccountRef_FullName"
                                End If
                                If ds.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", ds.DiscountClassRef_ListID)
                                    sSqlcmdSub &= ",DiscountClassRef_ListID"
                                    sSqlcmdValues &= ",@DiscountClassRef_ListID"
                                End If
                                If ds.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", ds.DiscountClassRef_FullName)
                                    sSqlcmdSub &= ",DiscountClassRef_FullName"
                                    sSqlcmdValues &= ",@DiscountClassRef_FullName"
                                End If
                                ' The parent link is taken from the child object itself. This
                                ' method never fills it in from dr.TxnID.
                                If ds.PARENT_IDKEY <> "" Then
                                    ' If PARENT_IDKEY is empty, the child row is inserted without
                                    ' that column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ds.PARENT_IDKEY)
                                    sSqlcmdSub &= ",PARENT_IDKEY"
                                    sSqlcmdValues &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a SeqNum with no valid value, so the column is left out
                                ' of the insert.
                                If ds.SeqNum = -1 Then
                                    'do nothing, this is invalid key
                                Else
                                    ' The value is passed as its string form, which AddWithValue
                                    ' sends as an nvarchar parameter.
                                    .Parameters.AddWithValue("@SeqNum", ds.SeqNum.ToString)
                                    ' Every value other than -1 reaches this branch, including 0
                                    ' and other negatives such as -2.
                                    sSqlcmdSub &= ",SeqNum"
                                    sSqlcmdValues &= ",@SeqNum"
                                End If

                                ' For example, if only TxnID and SeqNum 2 are set, this gives:
                                ' INSERT INTO appliedtotxnret ( TxnID,SeqNum ) VALUES (
                                ' @TxnID,@SeqNum ), with @SeqNum set to "2".
                                sSqlCmd &= sSqlcmdSub & " ) VALUES ( " & sSqlcmdValues & " )"

                                ' Child inserts run on the same shared oConnSQL as the parent
                                ' writes.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSqlCmd
                            End With

                            ' No counter moves for a child insert. gRowsAdded and gRowsUpdated,
                            ' and so RecordEvent, cover parent rows only.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The log line carries the child's own TxnID and this child's
                            ' statement text, not the parent's.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + ds.TxnID + ". " + sSqlCmd + " " + ex.Message, gMyName, False)
                            ' Recorded under the fixed name "AppliedToTxnRet" rather than
                            ' TableNameQB, so child failures are kept apart from parent failures.
                            NewError("AppliedToTxnRet", "Populating Sql server db", ex.Message, ds.TxnID)
                        End Try
                    Next
                    ' An empty table name is raised once this parent's children are done.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next

    End Sub

#End Region

End Class
