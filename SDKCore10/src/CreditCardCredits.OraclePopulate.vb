#Region "Imports"
Imports System.IO.FileStream
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Xml.XPath
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

#End Region

Partial Public Class CreditCardCredits

#Region "Local Functions"
#Region "populate database functions"

#Region "Oracle Methods"
    ''' <summary>
    ''' Copies each credit card credit into creditcardcredit, then optionally replaces its expense,
    ''' item and item group lines in three separate passes. A failing record or line list is logged
    ''' and skipped, and the loop moves on. Setting gCancel stops the whole method at the next
    ''' record boundary. Rows already written stay written.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _CreditCardCreditList As List(Of CreditCardCredit))
        ' Holds the full text of whichever statement is being built, header or child line. Each
        ' statement starts by assigning its opening fragment here, and each catch logs whatever
        ' this variable holds when the failure happens. The existence query uses sSQLCmd3 instead,
        ' so if that query fails, the log shows the previous record's statement text.
        Dim sSQLCmd As String = ""
        ' Column-name list for the INSERT being built. It is cleared before each insert and joined
        ' into sSQLCmd only after every column test for that row has run.
        Dim sSQLCmd1 As String = ""
        ' Placeholder list that pairs with sSQLCmd1 entry for entry. Each non-empty field adds the
        ' same name to both lists, with a colon in front here.
        Dim sSQLCmd2 As String = ""
        ' Holds only the COUNT(*) existence query. Because it is kept apart from sSQLCmd, the
        ' lookup does not overwrite the header statement text.
        Dim sSQLCmd3 As String = ""

        ' Declared Object because ExecuteScalar returns Object. The comparison with 0 below relies
        ' on late binding, so it needs Option Strict Off in this file.
        Dim iCount As Object = 0

        ' Running total of expense lines across the header loop. It starts at zero once per call
        ' and only grows, so every record in the later expense pass reports against the same final
        ' figure.
        Dim totalexpenseLineRetListCount As Long = 0
        ' The same kind of running total, for direct item lines.
        Dim totalitemLineRetListCount As Long = 0
        ' Running total of item group lines. Item lines nested inside a group are not added to any
        ' of these three totals.
        Dim totalitemGroupLineRetListCount As Long = 0

        ' This Try has only a Finally, so it catches nothing itself. An exception raised outside
        ' the per-record Try, such as one thrown by the logging call inside that catch, leaves the
        ' method, and the child passes do not run.
        Try
            ' Records are handled in list order, one statement at a time on the shared connection.
            ' An empty list makes this loop and all three child passes do nothing and raise no
            ' event. A Nothing list throws here, outside the per-record Try.
            For Each oCreditCardCredit In _CreditCardCreditList
                ' Per-record guard. A failure from the lookup, from any string-to-value conversion
                ' or from ExecuteNonQuery is confined to this record, so one bad record does not
                ' stop the ones after it.
                Try
                    ' The same status text is raised for every record; per-record progress comes
                    ' from RecordEvent below.
                    RaiseEvent StatusEvent("Sending to database: CreditCardCredit")
                    ' Cancel is checked once per record, before any work on it, so a record that
                    ' has started is always finished. Exiting here also skips every child table
                    ' pass.
                    If gCancel = True Then
                        ' Listeners hear of the cancel before the method returns. No transaction
                        ' is started in this method, so nothing already written is undone.
                        RaiseEvent CancelEvent()

                        ' Leaving here still runs the enclosing Finally, which has no statements.
                        ' It also skips the RecordEvent and the child-line totals for this record.
                        Exit Sub
                    End If

                    ' The existence query runs only when one of these three flags holds. Otherwise
                    ' no lookup is made, and the branch below is chosen by whatever iCount already
                    ' holds. It starts at 0, which selects the insert.
                    If (gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True) Then
                        ' TxnID is passed as a bound parameter rather than concatenated, so its
                        ' text never becomes part of the SQL.
                        sSQLCmd3 = "SELECT COUNT(*) FROM creditcardcredit WHERE TxnID = :TxnID"
                        ' commandOracle and oConnOracle are class-level. The connection must
                        ' already be open before this method runs; nothing here opens it.
                        commandOracle = New OracleCommand(sSQLCmd3, oConnOracle)
                        ' One parameter and one placeholder, so binding by position and binding by
                        ' name agree. The same TxnID value is later used in the UPDATE's WHERE
                        ' clause, so the lookup and the update address the same rows.
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", oCreditCardCredit.TxnID))
                        ' COUNT(*) with no GROUP BY always returns exactly one row. ExecuteScalar
                        ' therefore yields a number here, zero when the TxnID is new, and that
                        ' boxed number is what the late-bound comparison below reads.
                        iCount = commandOracle.ExecuteScalar
                        ' Disposed as soon as the count is read. commandOracle is reassigned
                        ' below, so the later Dispose calls act on the statement's own command.
                        commandOracle.Dispose()
                    End If

                    'This record already exists.-Update
                    If iCount > 0 Then     'its an UPDATE
                        ' Only non-empty fields are appended to SET. An empty string in the source
                        ' leaves that column's stored value as it is and never sets it to NULL.
                        ' TimeCreated is written without a leading comma; every later column
                        ' carries its own.
                        sSQLCmd = "UPDATE creditcardcredit Set "

                        ' OracleCommand binds parameters by position unless BindByName is set. So
                        ' each parameter must be added in the same order its placeholder appears
                        ' in the SQL text. Every block below adds the parameter and appends the
                        ' text together, which keeps that order. Any new column must do the same,
                        ' or values land in the wrong columns.
                        commandOracle = New OracleCommand
                        ' Every field below follows the same three steps: test for a non-empty
                        ' value, add its parameter, append its assignment. Skipping one of the
                        ' last two steps for any field would shift every later value by one
                        ' position.
                        With commandOracle
                            .Parameters.Clear()
                            ' In Visual Basic, comparing a Nothing string with "" using <> gives
                            ' False. A field that was never set is therefore treated exactly like
                            ' an empty one and is simply left out.
                            If oCreditCardCredit.TimeCreated <> "" Then
                                ' Convert.ToDateTime parses with the current culture. The same
                                ' source text can give a different date, or throw, on a machine
                                ' with other regional settings. A throw here ends this record in
                                ' the catch below, and the next record still runs.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditCardCredit.TimeCreated)))
                                sSQLCmd &= "TimeCreated=:TimeCreated"
                            End If
                            If oCreditCardCredit.TimeModified <> "" Then
                                ' If the parse throws, it does so while building the Add argument,
                                ' before the SQL text for this column is appended. The parameter
                                ' list and the text therefore stay in step even in the partial
                                ' statement that gets logged.
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditCardCredit.TimeModified)))
                                sSQLCmd &= ",TimeModified=:TimeModified"
                            End If
                            If oCreditCardCredit.EditSequence <> "" Then
                                ' EditSequence is bound as its source text with no conversion. Any
                                ' string is accepted on this side, and the column type decides
                                ' whether it fits.
                                .Parameters.Add(New OracleParameter("EditSequence", oCreditCardCredit.EditSequence))
                                sSQLCmd &= ",EditSequence=:EditSequence"
                            End If
                            If oCreditCardCredit.TxnNumber <> "" Then
                                ' TxnNumber is also passed as text, unlike Amount. No numeric
                                ' parse happens here, so this field cannot fail because of culture
                                ' settings.
                                .Parameters.Add(New OracleParameter("TxnNumber", oCreditCardCredit.TxnNumber))
                                sSQLCmd &= ",TxnNumber=:TxnNumber"
                            End If
                            If oCreditCardCredit.AccountRef_ListID <> "" Then
                                ' Each reference arrives as a ListID and FullName pair, but each
                                ' half has its own test. A record with only one half set updates
                                ' only that column and keeps the stored value of the other.
                                .Parameters.Add(New OracleParameter("AccountRef_ListID", oCreditCardCredit.AccountRef_ListID))
                                sSQLCmd &= ",AccountRef_ListID=:AccountRef_ListID"
                            End If
                            If oCreditCardCredit.AccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("AccountRef_FullName", oCreditCardCredit.AccountRef_FullName))
                                sSQLCmd &= ",AccountRef_FullName=:AccountRef_FullName"
                            End If
                            If oCreditCardCredit.PayeeEntityRef_ListID <> "" Then
                                ' Payee reference pair, handled like the account pair: each half
                                ' is tested and written on its own.
                                .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", oCreditCardCredit.PayeeEntityRef_ListID))
                                sSQLCmd &= ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                            End If
                            If oCreditCardCredit.PayeeEntityRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", oCreditCardCredit.PayeeEntityRef_FullName))
                                sSQLCmd &= ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                            End If
                            If oCreditCardCredit.TxnDate <> "" Then
                                ' The statement runs only after every field has been processed. A
                                ' TxnDate that fails to parse therefore means none of this
                                ' record's columns are updated, not just the date.
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditCardCredit.TxnDate)))
                                sSQLCmd &= ",TxnDate=:TxnDate"
                            End If
                            If oCreditCardCredit.Amount <> "" Then
                                ' Convert.ToDecimal also uses the current culture's decimal and
                                ' group separators. Amount text that parses on one machine can
                                ' fail or change value on another.
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditCardCredit.Amount)))
                                sSQLCmd &= ",Amount=:Amount"
                            End If
                            If oCreditCardCredit.CurrencyRef_ListID <> "" Then
                                ' Currency reference pair, tested one half at a time like the
                                ' others.
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditCardCredit.CurrencyRef_ListID))
                                sSQLCmd &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If oCreditCardCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditCardCredit.CurrencyRef_FullName))
                                sSQLCmd &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            If oCreditCardCredit.ExchangeRate <> "" Then
                                ' ExchangeRate and AmountInHomeCurrency go through the same
                                ' culture-dependent decimal conversion as Amount.
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditCardCredit.ExchangeRate)))
                                sSQLCmd &= ",ExchangeRate=:ExchangeRate"
                            End If
                            If oCreditCardCredit.AmountInHomeCurrency <> "" Then
                                ' AmountInHomeCurrency is not computed from Amount and
                                ' ExchangeRate. Each of the three is written only as read, and
                                ' only when non-empty.
                                .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(oCreditCardCredit.AmountInHomeCurrency)))
                                sSQLCmd &= ",AmountInHomeCurrency=:AmountInHomeCurrency"
                            End If
                            If oCreditCardCredit.RefNumber <> "" Then
                                ' RefNumber is bound as text, so leading zeros or letters in it
                                ' are sent unchanged.
                                .Parameters.Add(New OracleParameter("RefNumber", oCreditCardCredit.RefNumber))
                                sSQLCmd &= ",RefNumber=:RefNumber"
                            End If
                            If oCreditCardCredit.Memo <> "" Then
                                ' Memo is bound as a parameter, so quotes or other SQL characters
                                ' in it are stored as data and need no escaping.
                                .Parameters.Add(New OracleParameter("Memo", oCreditCardCredit.Memo))
                                sSQLCmd &= ",Memo=:Memo"
                            End If
                            If oCreditCardCredit.IsTaxIncluded <> "" Then
                                ' IsTaxIncluded is passed as the raw source text, with no
                                ' conversion, so the column receives exactly the string that was
                                ' read.
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditCardCredit.IsTaxIncluded))
                                sSQLCmd &= ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            If oCreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                                ' Sales tax code pair, each half tested separately.
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditCardCredit.SalesTaxCodeRef_ListID))
                                sSQLCmd &= ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                            End If
                            If oCreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditCardCredit.SalesTaxCodeRef_FullName))
                                sSQLCmd &= ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                            End If
                            ' ExternalGUID is passed as text as read, not parsed as a Guid.
                            If oCreditCardCredit.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", oCreditCardCredit.ExternalGUID))
                                sSQLCmd &= ",ExternalGUID=:ExternalGUID"
                            End If
                            ' UserData is written only when non-empty. An empty value leaves the
                            ' stored UserData unchanged on update.
                            If oCreditCardCredit.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", oCreditCardCredit.UserData))
                                sSQLCmd &= ",UserData=:UserData"
                            End If
                            ' When TimeCreated is empty, the first column appended starts with a
                            ' comma. Example: with only Amount and TxnID set, the text is "UPDATE
                            ' creditcardcredit Set ,Amount=:Amount", and this Replace turns it
                            ' into "UPDATE creditcardcredit Set Amount=:Amount" before the WHERE
                            ' clause is added.
                            sSQLCmd = sSQLCmd.Replace("Set ,", "Set ")
                            ' The WHERE clause is appended after the Replace, so the Replace only
                            ' ever sees the SET part of the text.
                            If oCreditCardCredit.TxnID <> "" Then
                                ' TxnID is added last because its placeholder is the last one in
                                ' the text, inside the WHERE clause. This keeps the positional
                                ' binding aligned.
                                .Parameters.Add(New OracleParameter("TxnID", oCreditCardCredit.TxnID))
                                sSQLCmd &= " WHERE TxnID=:TxnID"
                            End If
                            ' The connection and text are set after all parameters are added; the
                            ' command is not executed before this point.
                            .Connection = oConnOracle
                            ' CommandType.Text runs the built string as a plain SQL statement
                            ' rather than as a stored procedure name.
                            .CommandType = CommandType.Text
                            .CommandText = sSQLCmd
                        End With

                        ' No transaction is started in this method. Unless the connection already
                        ' has one open, ODP.NET commits the update as soon as it completes, and a
                        ' later failure in the same record or a cancel does not undo it.
                        commandOracle.ExecuteNonQuery()
                        ' The command is disposed here on success and in the catch below on
                        ' failure; a new one is created for every statement.
                        commandOracle.Dispose()
                        ' The update counter moves only after ExecuteNonQuery returns, so a failed
                        ' update is not counted. gRowsAdded and gRowsUpdated are not reset in this
                        ' method.
                        gRowsUpdated += 1
                    Else
                        ' Both halves are cleared for each record, because these variables are
                        ' shared across the whole method and still hold the previous statement's
                        ' parts.
                        sSQLCmd1 = ""
                        sSQLCmd2 = ""

                        ' Empty fields are left out of the column list, so those columns get
                        ' whatever the table supplies for an unlisted column.
                        sSQLCmd = "INSERT INTO creditcardcredit ( "

                        ' A fresh command for each insert. Its parameter collection starts empty,
                        ' and the positional order is fixed by the order of the Add calls below.
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()

                            ' TxnID opens both lists without a leading comma; every later column
                            ' adds its own comma before the name.
                            If oCreditCardCredit.TxnID <> "" Then
                                ' TxnID comes first in both the column list and the value list, so
                                ' whenever it is present it is the first positional parameter.
                                .Parameters.Add(New OracleParameter("TxnID", oCreditCardCredit.TxnID))
                                sSQLCmd1 &= "TxnID"
                                sSQLCmd2 &= ":TxnID"
                            End If
                            If oCreditCardCredit.TimeCreated <> "" Then
                                ' The insert applies the same conversions as the update branch,
                                ' field for field. A value that fails in one branch fails in the
                                ' other too.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oCreditCardCredit.TimeCreated)))
                                sSQLCmd1 &= ",TimeCreated"
                                sSQLCmd2 &= ",:TimeCreated"
                            End If
                            If oCreditCardCredit.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oCreditCardCredit.TimeModified)))
                                sSQLCmd1 &= ",TimeModified"
                                sSQLCmd2 &= ",:TimeModified"
                            End If
                            If oCreditCardCredit.EditSequence <> "" Then
                                ' EditSequence is bound as text here as well, as in the update
                                ' branch.
                                .Parameters.Add(New OracleParameter("EditSequence", oCreditCardCredit.EditSequence))
                                sSQLCmd1 &= ",EditSequence"
                                sSQLCmd2 &= ",:EditSequence"
                            End If
                            If oCreditCardCredit.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", oCreditCardCredit.TxnNumber))
                                sSQLCmd1 &= ",TxnNumber"
                                sSQLCmd2 &= ",:TxnNumber"
                            End If
                            If oCreditCardCredit.AccountRef_ListID <> "" Then
                                ' Reference pairs are tested one half at a time here too, so an
                                ' inserted row may hold a ListID with no FullName, or the other
                                ' way round.
                                .Parameters.Add(New OracleParameter("AccountRef_ListID", oCreditCardCredit.AccountRef_ListID))
                                sSQLCmd1 &= ",AccountRef_ListID"
                                sSQLCmd2 &= ",:AccountRef_ListID"
                            End If
                            If oCreditCardCredit.AccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("AccountRef_FullName", oCreditCardCredit.AccountRef_FullName))
                                sSQLCmd1 &= ",AccountRef_FullName"
                                sSQLCmd2 &= ",:AccountRef_FullName"
                            End If
                            If oCreditCardCredit.PayeeEntityRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", oCreditCardCredit.PayeeEntityRef_ListID))
                                sSQLCmd1 &= ",PayeeEntityRef_ListID"
                                sSQLCmd2 &= ",:PayeeEntityRef_ListID"
                            End If
                            If oCreditCardCredit.PayeeEntityRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", oCreditCardCredit.PayeeEntityRef_FullName))
                                sSQLCmd1 &= ",PayeeEntityRef_FullName"
                                sSQLCmd2 &= ",:PayeeEntityRef_FullName"
                            End If
                            If oCreditCardCredit.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(oCreditCardCredit.TxnDate)))
                                sSQLCmd1 &= ",TxnDate"
                                sSQLCmd2 &= ",:TxnDate"
                            End If
                            If oCreditCardCredit.Amount <> "" Then
                                ' Amount, ExchangeRate and AmountInHomeCurrency are bound as
                                ' Decimal values, so the culture question arises only in the
                                ' Convert call. Example: under a culture that uses the comma as
                                ' decimal separator and the period as group separator, the text
                                ' "1234.50" parses as 123450.
                                .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oCreditCardCredit.Amount)))
                                sSQLCmd1 &= ",Amount"
                                sSQLCmd2 &= ",:Amount"
                            End If
                            If oCreditCardCredit.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oCreditCardCredit.CurrencyRef_ListID))
                                sSQLCmd1 &= ",CurrencyRef_ListID"
                                sSQLCmd2 &= ",:CurrencyRef_ListID"
                            End If
                            If oCreditCardCredit.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oCreditCardCredit.CurrencyRef_FullName))
                                sSQLCmd1 &= ",CurrencyRef_FullName"
                                sSQLCmd2 &= ",:CurrencyRef_FullName"
                            End If
                            If oCreditCardCredit.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(oCreditCardCredit.ExchangeRate)))
                                sSQLCmd1 &= ",ExchangeRate"
                                sSQLCmd2 &= ",:ExchangeRate"
                            End If
                            If oCreditCardCredit.AmountInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(oCreditCardCredit.AmountInHomeCurrency)))
                                sSQLCmd1 &= ",AmountInHomeCurrency"
                                sSQLCmd2 &= ",:AmountInHomeCurrency"
                            End If
                            If oCreditCardCredit.RefNumber <> "" Then
                                ' RefNumber is inserted as text, unchanged, matching the update
                                ' branch.
                                .Parameters.Add(New OracleParameter("RefNumber", oCreditCardCredit.RefNumber))
                                sSQLCmd1 &= ",RefNumber"
                                sSQLCmd2 &= ",:RefNumber"
                            End If
                            If oCreditCardCredit.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", oCreditCardCredit.Memo))
                                sSQLCmd1 &= ",Memo"
                                sSQLCmd2 &= ",:Memo"
                            End If
                            If oCreditCardCredit.IsTaxIncluded <> "" Then
                                ' IsTaxIncluded is sent as the text that was read, in the insert
                                ' as in the update.
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", oCreditCardCredit.IsTaxIncluded))
                                sSQLCmd1 &= ",IsTaxIncluded"
                                sSQLCmd2 &= ",:IsTaxIncluded"
                            End If
                            If oCreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                                ' Sales tax code pair, tested one half at a time as in the update
                                ' branch.
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oCreditCardCredit.SalesTaxCodeRef_ListID))
                                sSQLCmd1 &= ",SalesTaxCodeRef_ListID"
                                sSQLCmd2 &= ",:SalesTaxCodeRef_ListID"
                            End If
                            If oCreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oCreditCardCredit.SalesTaxCodeRef_FullName))
                                sSQLCmd1 &= ",SalesTaxCodeRef_FullName"
                                sSQLCmd2 &= ",:SalesTaxCodeRef_FullName"
                            End If
                            If oCreditCardCredit.ExternalGUID <> "" Then
                                ' ExternalGUID text goes in unchanged, as in the update branch.
                                .Parameters.Add(New OracleParameter("ExternalGUID", oCreditCardCredit.ExternalGUID))
                                sSQLCmd1 &= ",ExternalGUID"
                                sSQLCmd2 &= ",:ExternalGUID"
                            End If
                            If oCreditCardCredit.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", oCreditCardCredit.UserData))
                                sSQLCmd1 &= ",UserData"
                                sSQLCmd2 &= ",:UserData"
                            End If

                            ' The column list and the value list are built in step, so column
                            ' names and placeholders line up one to one. Example: with only TxnID
                            ' and Amount set, the text is "INSERT INTO creditcardcredit (
                            ' TxnID,Amount ) VALUES ( :TxnID,:Amount )".
                            sSQLCmd &= sSQLCmd1 & " ) VALUES ( " & sSQLCmd2 & " )"
                            ' The connection is attached only now, so the text and parameters are
                            ' complete before the statement can run.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sSQLCmd
                        End With

                        ' Like the update, this insert stands on its own once it returns. The
                        ' header row is therefore already in the table before any child line for
                        ' it is written in the passes below.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' The insert counter moves only after a successful insert.
                        gRowsAdded += 1
                    End If
                    ' Progress is reported as added plus updated against gtotalRecord. Failed
                    ' records are never counted, so the reported figure can end below the total.
                    RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                    ' These totals are summed only for records whose header write succeeded,
                    ' because an exception skips these lines. They are the denominators reported
                    ' with ChildRecordEvent in the passes below.
                    totalexpenseLineRetListCount = totalexpenseLineRetListCount + oCreditCardCredit.expenseLineRetList.Count
                    ' Each Count is read from the record's own list. Example: three records with
                    ' 2, 0 and 4 expense lines, all of whose headers are written, leave
                    ' totalexpenseLineRetListCount at 6. If one of these lists were Nothing, the
                    ' read would throw here after the header had been written and counted, and the
                    ' record would still be logged as an error.
                    totalitemLineRetListCount = totalitemLineRetListCount + oCreditCardCredit.itemLineRetList.Count
                    ' Only the item group lines themselves are counted here, not the item lines
                    ' inside each group.
                    totalitemGroupLineRetListCount = totalitemGroupLineRetListCount + oCreditCardCredit.itemGroupLineRetList.Count

                Catch ex As Exception
                    ' The log line holds the SQL text as far as it had been built, with
                    ' placeholder names but no values. If a conversion throws while the text is
                    ' being built, the logged statement is partial. No counter moves for a failed
                    ' record.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oCreditCardCredit.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                    ' commandOracle is class-level and may still be Nothing before the first
                    ' command is created, hence the guard. If the failure came after a successful
                    ' Dispose, the same command is disposed again here.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' NewError receives the table name, the step text and the exception message.
                    ' The log entry above is what carries the TxnID and the statement text.
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                End Try
            Next oCreditCardCredit

        Finally
        End Try

        ' Child rows are written only after every header has been processed, in three passes over
        ' the same list: expense lines, item lines, then item group lines. Each pass walks every
        ' record, including ones whose header write failed above.
        If gSupportSubTablesPopulate = True Then

            Try
                ' Expense pass. It walks the same list a second time, after all headers, so a
                ' record's lines are written even when a later record's header failed.
                For Each oRec In _CreditCardCreditList
                    ' A record with no expense lines is skipped entirely, including the delete.
                    ' Any expense rows it already has in the database are left untouched.
                    If oRec.expenseLineRetList.Count > 0 Then
                        '1 TxnID can contain multiple LineItems, delete all entries first     
                        Try
                            ' Cancel is checked per record that has expense lines. Exiting here
                            ' skips the item and item group passes as well, and leaves earlier
                            ' records' child rows as written.
                            If gCancel = True Then
                                ' Raised just before leaving, as in the header loop. Earlier
                                ' records' child rows stay written, and this record's expense rows
                                ' have not yet been deleted, because the check comes before the
                                ' delete.
                                RaiseEvent CancelEvent()

                                Exit Sub
                            End If

                            ' All existing expense lines for this TxnID are removed before any
                            ' insert, so a rerun replaces the lines instead of adding duplicates.
                            ' If an insert fails partway, the catch ends this record's list. The
                            ' old rows are then gone and only the lines before the failure are in
                            ' the table.
                            DeleteChildRecordFromDB("expenselineret", oRec.TxnID)

                            ' ChildTableEvent names the table being written. The empty name raised
                            ' after the list marks the end of that table for this record.
                            RaiseEvent ChildTableEvent("ExpenseLineRet")
                            ' Every record in this pass gets the same status text. The table-name
                            ' event just above is what changes from one pass to the next.
                            RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                            ' The row counter restarts at 1 for each record, while the total
                            ' passed with it covers all records.
                            Dim currentrowCount As Long = 0
                            ' Lines are inserted in list order. SeqNum, when set, is written as
                            ' given and is not derived from this position.
                            For Each oExpenseLineRet In oRec.expenseLineRetList
                                currentrowCount += 1
                                ' Progress is reported before the insert, so the count includes a
                                ' line that may still fail.
                                RaiseEvent ChildRecordEvent(currentrowCount, totalexpenseLineRetListCount)
                                ' Both halves are cleared for each line. Otherwise the previous
                                ' line's columns would be carried into this insert.
                                sSQLCmd1 = ""
                                sSQLCmd2 = ""

                                sSQLCmd = "INSERT INTO expenselineret ( "

                                ' A new command for each line, so one line's parameters cannot
                                ' leak into the next.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    ' TxnLineID opens both lists without a comma. Each later
                                    ' column adds its own leading comma, keeping the two lists
                                    ' aligned.
                                    If oExpenseLineRet.TxnLineID <> "" Then
                                        ' TxnLineID is the first column in both lists, so whenever
                                        ' it is present it is the first positional parameter.
                                        .Parameters.Add(New OracleParameter("TxnLineID", oExpenseLineRet.TxnLineID))
                                        sSQLCmd1 &= "TxnLineID"
                                        sSQLCmd2 &= ":TxnLineID"
                                    End If
                                    If oExpenseLineRet.AccountRef_ListID <> "" Then
                                        ' Account reference pair for the line, tested one half at
                                        ' a time as in the header.
                                        .Parameters.Add(New OracleParameter("AccountRef_ListID", oExpenseLineRet.AccountRef_ListID))
                                        sSQLCmd1 &= ",AccountRef_ListID"
                                        sSQLCmd2 &= ",:AccountRef_ListID"
                                    End If
                                    If oExpenseLineRet.AccountRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("AccountRef_FullName", oExpenseLineRet.AccountRef_FullName))
                                        sSQLCmd1 &= ",AccountRef_FullName"
                                        sSQLCmd2 &= ",:AccountRef_FullName"
                                    End If
                                    If oExpenseLineRet.Amount <> "" Then
                                        ' Line amounts use the same culture-dependent decimal
                                        ' conversion as the header. A failure ends this record's
                                        ' expense list in the catch.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oExpenseLineRet.Amount)))
                                        sSQLCmd1 &= ",Amount"
                                        sSQLCmd2 &= ",:Amount"
                                    End If
                                    If oExpenseLineRet.Memo <> "" Then
                                        ' The line Memo is bound as data, like the header Memo.
                                        .Parameters.Add(New OracleParameter("Memo", oExpenseLineRet.Memo))
                                        sSQLCmd1 &= ",Memo"
                                        sSQLCmd2 &= ",:Memo"
                                    End If
                                    If oExpenseLineRet.CustomerRef_ListID <> "" Then
                                        ' Customer reference pair, each half written only when
                                        ' non-empty.
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", oExpenseLineRet.CustomerRef_ListID))
                                        sSQLCmd1 &= ",CustomerRef_ListID"
                                        sSQLCmd2 &= ",:CustomerRef_ListID"
                                    End If
                                    If oExpenseLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", oExpenseLineRet.CustomerRef_FullName))
                                        sSQLCmd1 &= ",CustomerRef_FullName"
                                        sSQLCmd2 &= ",:CustomerRef_FullName"
                                    End If
                                    If oExpenseLineRet.ClassRef_ListID <> "" Then
                                        ' Class reference pair, tested one half at a time.
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", oExpenseLineRet.ClassRef_ListID))
                                        sSQLCmd1 &= ",ClassRef_ListID"
                                        sSQLCmd2 &= ",:ClassRef_ListID"
                                    End If
                                    If oExpenseLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", oExpenseLineRet.ClassRef_FullName))
                                        sSQLCmd1 &= ",ClassRef_FullName"
                                        sSQLCmd2 &= ",:ClassRef_FullName"
                                    End If
                                    If oExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        ' Sales tax code pair for the line, tested one half at a
                                        ' time.
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oExpenseLineRet.SalesTaxCodeRef_ListID))
                                        sSQLCmd1 &= ",SalesTaxCodeRef_ListID"
                                        sSQLCmd2 &= ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If oExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oExpenseLineRet.SalesTaxCodeRef_FullName))
                                        sSQLCmd1 &= ",SalesTaxCodeRef_FullName"
                                        sSQLCmd2 &= ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If oExpenseLineRet.BillableStatus <> "" Then
                                        ' BillableStatus is passed as the text that was read, so
                                        ' whatever status word the source uses is stored
                                        ' unchanged.
                                        .Parameters.Add(New OracleParameter("BillableStatus", oExpenseLineRet.BillableStatus))
                                        sSQLCmd1 &= ",BillableStatus"
                                        sSQLCmd2 &= ",:BillableStatus"
                                    End If
                                    If oExpenseLineRet.SalesRepRef_ListID <> "" Then
                                        ' Sales rep reference pair, tested one half at a time.
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oExpenseLineRet.SalesRepRef_ListID))
                                        sSQLCmd1 &= ",SalesRepRef_ListID"
                                        sSQLCmd2 &= ",:SalesRepRef_ListID"
                                    End If
                                    If oExpenseLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oExpenseLineRet.SalesRepRef_FullName))
                                        sSQLCmd1 &= ",SalesRepRef_FullName"
                                        sSQLCmd2 &= ",:SalesRepRef_FullName"
                                    End If


                                    ' Fifteen numbered custom field columns follow, in numeric
                                    ' order, each written only when its value is non-empty. The
                                    ' order matters because the parameters bind by position.
                                    If oExpenseLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", oExpenseLineRet.CustomField1))
                                        sSQLCmd1 &= ",CustomField1"
                                        sSQLCmd2 &= ",:CustomField1"
                                    End If
                                    If oExpenseLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", oExpenseLineRet.CustomField2))
                                        sSQLCmd1 &= ",CustomField2"
                                        sSQLCmd2 &= ",:CustomField2"
                                    End If
                                    If oExpenseLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", oExpenseLineRet.CustomField3))
                                        sSQLCmd1 &= ",CustomField3"
                                        sSQLCmd2 &= ",:CustomField3"
                                    End If
                                    If oExpenseLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", oExpenseLineRet.CustomField4))
                                        sSQLCmd1 &= ",CustomField4"
                                        sSQLCmd2 &= ",:CustomField4"
                                    End If
                                    If oExpenseLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", oExpenseLineRet.CustomField5))
                                        sSQLCmd1 &= ",CustomField5"
                                        sSQLCmd2 &= ",:CustomField5"
                                    End If
                                    If oExpenseLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", oExpenseLineRet.CustomField6))
                                        sSQLCmd1 &= ",CustomField6"
                                        sSQLCmd2 &= ",:CustomField6"
                                    End If
                                    If oExpenseLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", oExpenseLineRet.CustomField7))
                                        sSQLCmd1 &= ",CustomField7"
                                        sSQLCmd2 &= ",:CustomField7"
                                    End If
                                    If oExpenseLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", oExpenseLineRet.CustomField8))
                                        sSQLCmd1 &= ",CustomField8"
                                        sSQLCmd2 &= ",:CustomField8"
                                    End If
                                    If oExpenseLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", oExpenseLineRet.CustomField9))
                                        sSQLCmd1 &= ",CustomField9"
                                        sSQLCmd2 &= ",:CustomField9"
                                    End If
                                    If oExpenseLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", oExpenseLineRet.CustomField10))
                                        sSQLCmd1 &= ",CustomField10"
                                        sSQLCmd2 &= ",:CustomField10"
                                    End If
                                    If oExpenseLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", oExpenseLineRet.CustomField11))
                                        sSQLCmd1 &= ",CustomField11"
                                        sSQLCmd2 &= ",:CustomField11"
                                    End If
                                    If oExpenseLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", oExpenseLineRet.CustomField12))
                                        sSQLCmd1 &= ",CustomField12"
                                        sSQLCmd2 &= ",:CustomField12"
                                    End If
                                    If oExpenseLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", oExpenseLineRet.CustomField13))
                                        sSQLCmd1 &= ",CustomField13"
                                        sSQLCmd2 &= ",:CustomField13"
                                    End If
                                    If oExpenseLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", oExpenseLineRet.CustomField14))
                                        sSQLCmd1 &= ",CustomField14"
                                        sSQLCmd2 &= ",:CustomField14"
                                    End If
                                    If oExpenseLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", oExpenseLineRet.CustomField15))
                                        sSQLCmd1 &= ",CustomField15"
                                        sSQLCmd2 &= ",:CustomField15"
                                    End If

                                    ' PARENT_IDKEY is written only when non-empty, like every
                                    ' other text column here.
                                    If oExpenseLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", oExpenseLineRet.PARENT_IDKEY))
                                        sSQLCmd1 &= ",PARENT_IDKEY"
                                        sSQLCmd2 &= ",:PARENT_IDKEY"
                                    End If
                                    ' -1 marks an unset SeqNum and leaves the column out. Any
                                    ' other value is sent as text, so 3 is sent as "3" and the
                                    ' database does the conversion.
                                    If oExpenseLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", oExpenseLineRet.SeqNum.ToString()))
                                        sSQLCmd1 &= ",SeqNum"
                                        sSQLCmd2 &= ",:SeqNum"
                                    End If

                                    ' Example: a line with TxnLineID, Amount and SeqNum gives
                                    ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum )
                                    ' VALUES ( :TxnLineID,:Amount,:SeqNum )".
                                    sSQLCmd &= sSQLCmd1 & " ) VALUES ( " & sSQLCmd2 & " )"
                                    ' Text, parameters and connection are all in place before
                                    ' execution, as for the header.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With
                                ' The row count that ExecuteNonQuery returns is not read. Moving
                                ' on to the next line only requires that no exception was thrown.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next oExpenseLineRet
                            ' The empty table name is raised only after every line of this record
                            ' has succeeded. When the catch runs instead, no end marker is raised
                            ' for this record.
                            RaiseEvent ChildTableEvent("")
                            ' The expense total is kept across records, so every record reports
                            ' its progress against the total for all records.

                        Catch ex As Exception
                            ' This catch covers the cancel check, the delete and the inserts for
                            ' one record. After logging, the loop continues with the next record.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oRec.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Same guard as in the header catch, because the failure may have come
                            ' before this record's first command was created.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' Each failed record produces one NewError entry, however many of its
                            ' lines were already written.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                        End Try
                    End If

                Next oRec

            Finally

            End Try

            Try
                ' Item pass. This is the third walk over the list, and it starts only after the
                ' expense pass has finished every record.
                For Each oRec In _CreditCardCreditList
                    ' As with expense lines, a record with no item lines skips the delete, so any
                    ' item rows it already has remain.
                    If oRec.itemLineRetList.Count > 0 Then
                        '1 TxnID can contain multiple LineItems, delete all entries first     
                        Try
                            ' Cancel is checked again here, for each record that has item lines. A
                            ' cancel at this point leaves all expense lines written and skips the
                            ' group pass.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()

                                Exit Sub
                            End If

                            ' The delete is keyed by the transaction's TxnID and runs before the
                            ' first insert, making this a replace for the record's direct item
                            ' lines.
                            DeleteChildRecordFromDB("itemlineret", oRec.TxnID)

                            ' Table event for direct item lines. Item lines nested in groups later
                            ' go to the same table, but under the ItemGroupLine event.
                            RaiseEvent ChildTableEvent("ItemLineRet")
                            RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                            ' A per-record counter that restarts at zero, as in the expense pass.
                            Dim currentrowCount As Long = 0
                            For Each oItemLineRet In oRec.itemLineRetList
                                currentrowCount += 1
                                ' The item total counts only top-level item lines. Lines nested
                                ' inside groups are not included and raise no progress event.
                                RaiseEvent ChildRecordEvent(currentrowCount, totalitemLineRetListCount)
                                ' Cleared for each line, for the same reason as in the expense
                                ' pass.
                                sSQLCmd1 = ""
                                sSQLCmd2 = ""

                                sSQLCmd = "INSERT INTO itemlineret ( "

                                ' A new command for each item line.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    ' TxnLineID heads both lists, as in the other child tables.
                                    If oItemLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", oItemLineRet.TxnLineID))
                                        sSQLCmd1 &= "TxnLineID"
                                        sSQLCmd2 &= ":TxnLineID"
                                    End If
                                    If oItemLineRet.ItemRef_ListID <> "" Then
                                        ' Item reference pair, tested one half at a time.
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", oItemLineRet.ItemRef_ListID))
                                        sSQLCmd1 &= ",ItemRef_ListID"
                                        sSQLCmd2 &= ",:ItemRef_ListID"
                                    End If
                                    If oItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", oItemLineRet.ItemRef_FullName))
                                        sSQLCmd1 &= ",ItemRef_FullName"
                                        sSQLCmd2 &= ",:ItemRef_FullName"
                                    End If
                                    If oItemLineRet.SalesRepRef_ListID <> "" Then
                                        ' Sales rep reference pair for the item line.
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oItemLineRet.SalesRepRef_ListID))
                                        sSQLCmd1 &= ",SalesRepRef_ListID"
                                        sSQLCmd2 &= ",:SalesRepRef_ListID"
                                    End If
                                    If oItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oItemLineRet.SalesRepRef_FullName))
                                        sSQLCmd1 &= ",SalesRepRef_FullName"
                                        sSQLCmd2 &= ",:SalesRepRef_FullName"
                                    End If
                                    If oItemLineRet.InvSiteRef_ListID <> "" Then
                                        ' The inventory site and site location references are four
                                        ' separate columns, and each is written only when its own
                                        ' value is non-empty.
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", oItemLineRet.InvSiteRef_ListID))
                                        sSQLCmd1 &= ",InvSiteRef_ListID"
                                        sSQLCmd2 &= ",:InvSiteRef_ListID"
                                    End If
                                    If oItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", oItemLineRet.InvSiteRef_FullName))
                                        sSQLCmd1 &= ",InvSiteRef_FullName"
                                        sSQLCmd2 &= ",:InvSiteRef_FullName"
                                    End If
                                    If oItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", oItemLineRet.InvSiteLocRef_ListID))
                                        sSQLCmd1 &= ",InvSiteLocRef_ListID"
                                        sSQLCmd2 &= ",:InvSiteLocRef_ListID"
                                    End If
                                    If oItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", oItemLineRet.InvSiteLocRef_FullName))
                                        sSQLCmd1 &= ",InvSiteLocRef_FullName"
                                        sSQLCmd2 &= ",:InvSiteLocRef_FullName"
                                    End If
                                    If oItemLineRet.SerialNumber <> "" Then
                                        ' SerialNumber and LotNumber are passed as text with no
                                        ' format check.
                                        .Parameters.Add(New OracleParameter("SerialNumber", oItemLineRet.SerialNumber))
                                        sSQLCmd1 &= ",SerialNumber"
                                        sSQLCmd2 &= ",:SerialNumber"
                                    End If
                                    If oItemLineRet.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", oItemLineRet.LotNumber))
                                        sSQLCmd1 &= ",LotNumber"
                                        sSQLCmd2 &= ",:LotNumber"
                                    End If
                                    If oItemLineRet.Desc <> "" Then
                                        ' The Desc property is written to the Description column;
                                        ' the parameter name follows the column name.
                                        .Parameters.Add(New OracleParameter("Description", oItemLineRet.Desc))
                                        sSQLCmd1 &= ",Description"
                                        sSQLCmd2 &= ",:Description"
                                    End If
                                    If oItemLineRet.Quantity <> "" Then
                                        ' Quantity, Cost and Amount are converted with the current
                                        ' culture. Unit and reference fields are passed as text.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oItemLineRet.Quantity)))
                                        sSQLCmd1 &= ",Quantity"
                                        sSQLCmd2 &= ",:Quantity"
                                    End If
                                    If oItemLineRet.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure is text and is not checked against the
                                        ' override unit set fields that follow.
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", oItemLineRet.UnitOfMeasure))
                                        sSQLCmd1 &= ",UnitOfMeasure"
                                        sSQLCmd2 &= ",:UnitOfMeasure"
                                    End If
                                    If oItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        ' Override unit set reference pair, tested one half at a
                                        ' time.
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oItemLineRet.OverrideUOMSetRef_ListID))
                                        sSQLCmd1 &= ",OverrideUOMSetRef_ListID"
                                        sSQLCmd2 &= ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If oItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oItemLineRet.OverrideUOMSetRef_FullName))
                                        sSQLCmd1 &= ",OverrideUOMSetRef_FullName"
                                        sSQLCmd2 &= ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If oItemLineRet.Cost <> "" Then
                                        ' Cost is parsed the same way as Quantity and Amount. Line
                                        ' amounts are never compared with or summed against the
                                        ' header Amount here.
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(oItemLineRet.Cost)))
                                        sSQLCmd1 &= ",Cost"
                                        sSQLCmd2 &= ",:Cost"
                                    End If
                                    If oItemLineRet.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oItemLineRet.Amount)))
                                        sSQLCmd1 &= ",Amount"
                                        sSQLCmd2 &= ",:Amount"
                                    End If
                                    If oItemLineRet.CustomerRef_ListID <> "" Then
                                        ' Customer and class reference pairs for the item line,
                                        ' each half written on its own.
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", oItemLineRet.CustomerRef_ListID))
                                        sSQLCmd1 &= ",CustomerRef_ListID"
                                        sSQLCmd2 &= ",:CustomerRef_ListID"
                                    End If
                                    If oItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", oItemLineRet.CustomerRef_FullName))
                                        sSQLCmd1 &= ",CustomerRef_FullName"
                                        sSQLCmd2 &= ",:CustomerRef_FullName"
                                    End If
                                    If oItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", oItemLineRet.ClassRef_ListID))
                                        sSQLCmd1 &= ",ClassRef_ListID"
                                        sSQLCmd2 &= ",:ClassRef_ListID"
                                    End If
                                    If oItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", oItemLineRet.ClassRef_FullName))
                                        sSQLCmd1 &= ",ClassRef_FullName"
                                        sSQLCmd2 &= ",:ClassRef_FullName"
                                    End If
                                    If oItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oItemLineRet.SalesTaxCodeRef_ListID))
                                        sSQLCmd1 &= ",SalesTaxCodeRef_ListID"
                                        sSQLCmd2 &= ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If oItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oItemLineRet.SalesTaxCodeRef_FullName))
                                        sSQLCmd1 &= ",SalesTaxCodeRef_FullName"
                                        sSQLCmd2 &= ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If oItemLineRet.BillableStatus <> "" Then
                                        ' BillableStatus is passed as read, as for expense lines.
                                        .Parameters.Add(New OracleParameter("BillableStatus", oItemLineRet.BillableStatus))
                                        sSQLCmd1 &= ",BillableStatus"
                                        sSQLCmd2 &= ",:BillableStatus"
                                    End If
                                    ' LinkedTxnID and LinkedTxnLineID are written only when
                                    ' non-empty, as separate columns.
                                    If oItemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", oItemLineRet.LinkedTxnID))
                                        sSQLCmd1 &= ",LinkedTxnID"
                                        sSQLCmd2 &= ",:LinkedTxnID"
                                    End If
                                    If oItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", oItemLineRet.LinkedTxnLineID))
                                        sSQLCmd1 &= ",LinkedTxnLineID"
                                        sSQLCmd2 &= ",:LinkedTxnLineID"
                                    End If


                                    ' The same fifteen custom field columns as the expense lines,
                                    ' in the same order.
                                    If oItemLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", oItemLineRet.CustomField1))
                                        sSQLCmd1 &= ",CustomField1"
                                        sSQLCmd2 &= ",:CustomField1"
                                    End If
                                    If oItemLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", oItemLineRet.CustomField2))
                                        sSQLCmd1 &= ",CustomField2"
                                        sSQLCmd2 &= ",:CustomField2"
                                    End If
                                    If oItemLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", oItemLineRet.CustomField3))
                                        sSQLCmd1 &= ",CustomField3"
                                        sSQLCmd2 &= ",:CustomField3"
                                    End If
                                    If oItemLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", oItemLineRet.CustomField4))
                                        sSQLCmd1 &= ",CustomField4"
                                        sSQLCmd2 &= ",:CustomField4"
                                    End If
                                    If oItemLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", oItemLineRet.CustomField5))
                                        sSQLCmd1 &= ",CustomField5"
                                        sSQLCmd2 &= ",:CustomField5"
                                    End If
                                    If oItemLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", oItemLineRet.CustomField6))
                                        sSQLCmd1 &= ",CustomField6"
                                        sSQLCmd2 &= ",:CustomField6"
                                    End If
                                    If oItemLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", oItemLineRet.CustomField7))
                                        sSQLCmd1 &= ",CustomField7"
                                        sSQLCmd2 &= ",:CustomField7"
                                    End If
                                    If oItemLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", oItemLineRet.CustomField8))
                                        sSQLCmd1 &= ",CustomField8"
                                        sSQLCmd2 &= ",:CustomField8"
                                    End If
                                    If oItemLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", oItemLineRet.CustomField9))
                                        sSQLCmd1 &= ",CustomField9"
                                        sSQLCmd2 &= ",:CustomField9"
                                    End If
                                    If oItemLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", oItemLineRet.CustomField10))
                                        sSQLCmd1 &= ",CustomField10"
                                        sSQLCmd2 &= ",:CustomField10"
                                    End If
                                    If oItemLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", oItemLineRet.CustomField11))
                                        sSQLCmd1 &= ",CustomField11"
                                        sSQLCmd2 &= ",:CustomField11"
                                    End If
                                    If oItemLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", oItemLineRet.CustomField12))
                                        sSQLCmd1 &= ",CustomField12"
                                        sSQLCmd2 &= ",:CustomField12"
                                    End If
                                    If oItemLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", oItemLineRet.CustomField13))
                                        sSQLCmd1 &= ",CustomField13"
                                        sSQLCmd2 &= ",:CustomField13"
                                    End If
                                    If oItemLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", oItemLineRet.CustomField14))
                                        sSQLCmd1 &= ",CustomField14"
                                        sSQLCmd2 &= ",:CustomField14"
                                    End If
                                    If oItemLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", oItemLineRet.CustomField15))
                                        sSQLCmd1 &= ",CustomField15"
                                        sSQLCmd2 &= ",:CustomField15"
                                    End If

                                    ' PARENT_IDKEY is written as read, and only when non-empty.
                                    If oItemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", oItemLineRet.PARENT_IDKEY))
                                        sSQLCmd1 &= ",PARENT_IDKEY"
                                        sSQLCmd2 &= ",:PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is appended only when non-empty. Top-level
                                    ' item lines usually reach this point with it empty, and then
                                    ' the column is left out.
                                    If oItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", oItemLineRet.GroupPARENT_IDKEY))
                                        sSQLCmd1 &= ",GroupPARENT_IDKEY"
                                        sSQLCmd2 &= ",:GroupPARENT_IDKEY"
                                    End If
                                    ' Same -1 sentinel for SeqNum as in the expense pass.
                                    If oItemLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", oItemLineRet.SeqNum.ToString()))
                                        sSQLCmd1 &= ",SeqNum"
                                        sSQLCmd2 &= ",:SeqNum"
                                    End If

                                    ' The column and value lists are closed here. Their order
                                    ' matches the order the parameters were added, as positional
                                    ' binding requires.
                                    sSQLCmd &= sSQLCmd1 & " ) VALUES ( " & sSQLCmd2 & " )"
                                    ' The connection, type and text are set together before
                                    ' execution, as in the other passes.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With
                                ' Runs this line as its own statement. A failure skips the rest of
                                ' this record's item lines and the end-of-table event.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next oItemLineRet
                            ' Raised only after all of this record's direct item lines have
                            ' succeeded.
                            RaiseEvent ChildTableEvent("")
                            ' The item total is kept across records, as in the expense pass.

                        Catch ex As Exception
                            ' A failure anywhere in one record's item lines is logged, and the
                            ' remaining lines of that record are not written.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oRec.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Same guard against a command that was never created.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' One NewError entry per failed record in this pass.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                        End Try
                    End If

                Next oRec

            Finally

            End Try

            Try
                ' Group pass, the last walk over the list. It writes the group rows and, inside
                ' each group, that group's own item lines.
                For Each oRec In _CreditCardCreditList
                    ' A record with no item group lines skips both the group delete and the nested
                    ' item line deletes.
                    If oRec.itemGroupLineRetList.Count > 0 Then
                        '1 TxnID can contain multiple LineItems, delete all entries first     
                        Try
                            ' A cancel here leaves the expense and item passes complete for every
                            ' record, and leaves group rows written for earlier records only.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()

                                Exit Sub
                            End If

                            ' Existing group rows are removed by the transaction's TxnID before
                            ' the groups are reinserted.
                            DeleteChildRecordFromDB("itemgrouplineret", oRec.TxnID)

                            ' The table name raised for groups is "ItemGroupLine", not the table
                            ' name itemgrouplineret.
                            RaiseEvent ChildTableEvent("ItemGroupLine")
                            ' Status text for groups. The item lines nested inside each group
                            ' raise no status of their own.
                            RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                            ' Counts group rows only, restarting for each record.
                            Dim currentrowCount As Long = 0
                            For Each oItemGroupLineRet In oRec.itemGroupLineRetList
                                currentrowCount += 1
                                ' Only group rows raise progress; the item lines inside each group
                                ' do not.
                                RaiseEvent ChildRecordEvent(currentrowCount, totalitemGroupLineRetListCount)
                                ' Cleared for each group, because the previous group's nested
                                ' lines used the same variables.
                                sSQLCmd1 = ""
                                sSQLCmd2 = ""

                                sSQLCmd = "INSERT INTO itemgrouplineret ( "

                                ' A new command for each group row.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    If oItemGroupLineRet.TxnLineID <> "" Then
                                        ' The group's TxnLineID is also the key passed to the
                                        ' nested itemlineret delete after this insert, which is
                                        ' how the group is tied to its nested lines in that step.
                                        .Parameters.Add(New OracleParameter("TxnLineID", oItemGroupLineRet.TxnLineID))
                                        sSQLCmd1 &= "TxnLineID"
                                        sSQLCmd2 &= ":TxnLineID"
                                    End If
                                    If oItemGroupLineRet.ItemRef_ListID <> "" Then
                                        ' A group row can carry an ItemRef pair as well as an
                                        ' ItemGroupRef pair. Each of the four values is tested
                                        ' separately.
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", oItemGroupLineRet.ItemRef_ListID))
                                        sSQLCmd1 &= ",ItemRef_ListID"
                                        sSQLCmd2 &= ",:ItemRef_ListID"
                                    End If
                                    If oItemGroupLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", oItemGroupLineRet.ItemRef_FullName))
                                        sSQLCmd1 &= ",ItemRef_FullName"
                                        sSQLCmd2 &= ",:ItemRef_FullName"
                                    End If
                                    If oItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", oItemGroupLineRet.ItemGroupRef_ListID))
                                        sSQLCmd1 &= ",ItemGroupRef_ListID"
                                        sSQLCmd2 &= ",:ItemGroupRef_ListID"
                                    End If
                                    If oItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", oItemGroupLineRet.ItemGroupRef_FullName))
                                        sSQLCmd1 &= ",ItemGroupRef_FullName"
                                        sSQLCmd2 &= ",:ItemGroupRef_FullName"
                                    End If
                                    If oItemGroupLineRet.Desc <> "" Then
                                        ' Desc goes to the Description column, as for item lines.
                                        .Parameters.Add(New OracleParameter("Description", oItemGroupLineRet.Desc))
                                        sSQLCmd1 &= ",Description"
                                        sSQLCmd2 &= ",:Description"
                                    End If
                                    If oItemGroupLineRet.Quantity <> "" Then
                                        ' Group Quantity uses the same culture-dependent decimal
                                        ' parse as item quantities.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oItemGroupLineRet.Quantity)))
                                        sSQLCmd1 &= ",Quantity"
                                        sSQLCmd2 &= ",:Quantity"
                                    End If
                                    If oItemGroupLineRet.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure and the override unit set pair are passed
                                        ' as text, as for item lines.
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", oItemGroupLineRet.UnitOfMeasure))
                                        sSQLCmd1 &= ",UnitOfMeasure"
                                        sSQLCmd2 &= ",:UnitOfMeasure"
                                    End If
                                    If oItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oItemGroupLineRet.OverrideUOMSetRef_ListID))
                                        sSQLCmd1 &= ",OverrideUOMSetRef_ListID"
                                        sSQLCmd2 &= ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If oItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oItemGroupLineRet.OverrideUOMSetRef_FullName))
                                        sSQLCmd1 &= ",OverrideUOMSetRef_FullName"
                                        sSQLCmd2 &= ",:OverrideUOMSetRef_FullName"
                                    End If
                                    ' TotalAmount is the only decimal column converted for a
                                    ' group; Quantity is the other numeric value.
                                    If oItemGroupLineRet.TotalAmount <> "" Then
                                        .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(oItemGroupLineRet.TotalAmount)))
                                        sSQLCmd1 &= ",TotalAmount"
                                        sSQLCmd2 &= ",:TotalAmount"
                                    End If

                                    ' Fifteen custom field columns, in the same order as in the
                                    ' other child tables.
                                    If oItemGroupLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", oItemGroupLineRet.CustomField1))
                                        sSQLCmd1 &= ",CustomField1"
                                        sSQLCmd2 &= ",:CustomField1"
                                    End If
                                    If oItemGroupLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", oItemGroupLineRet.CustomField2))
                                        sSQLCmd1 &= ",CustomField2"
                                        sSQLCmd2 &= ",:CustomField2"
                                    End If
                                    If oItemGroupLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", oItemGroupLineRet.CustomField3))
                                        sSQLCmd1 &= ",CustomField3"
                                        sSQLCmd2 &= ",:CustomField3"
                                    End If
                                    If oItemGroupLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", oItemGroupLineRet.CustomField4))
                                        sSQLCmd1 &= ",CustomField4"
                                        sSQLCmd2 &= ",:CustomField4"
                                    End If
                                    If oItemGroupLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", oItemGroupLineRet.CustomField5))
                                        sSQLCmd1 &= ",CustomField5"
                                        sSQLCmd2 &= ",:CustomField5"
                                    End If
                                    If oItemGroupLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", oItemGroupLineRet.CustomField6))
                                        sSQLCmd1 &= ",CustomField6"
                                        sSQLCmd2 &= ",:CustomField6"
                                    End If
                                    If oItemGroupLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", oItemGroupLineRet.CustomField7))
                                        sSQLCmd1 &= ",CustomField7"
                                        sSQLCmd2 &= ",:CustomField7"
                                    End If
                                    If oItemGroupLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", oItemGroupLineRet.CustomField8))
                                        sSQLCmd1 &= ",CustomField8"
                                        sSQLCmd2 &= ",:CustomField8"
                                    End If
                                    If oItemGroupLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", oItemGroupLineRet.CustomField9))
                                        sSQLCmd1 &= ",CustomField9"
                                        sSQLCmd2 &= ",:CustomField9"
                                    End If
                                    If oItemGroupLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", oItemGroupLineRet.CustomField10))
                                        sSQLCmd1 &= ",CustomField10"
                                        sSQLCmd2 &= ",:CustomField10"
                                    End If
                                    If oItemGroupLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", oItemGroupLineRet.CustomField11))
                                        sSQLCmd1 &= ",CustomField11"
                                        sSQLCmd2 &= ",:CustomField11"
                                    End If
                                    If oItemGroupLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", oItemGroupLineRet.CustomField12))
                                        sSQLCmd1 &= ",CustomField12"
                                        sSQLCmd2 &= ",:CustomField12"
                                    End If
                                    If oItemGroupLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", oItemGroupLineRet.CustomField13))
                                        sSQLCmd1 &= ",CustomField13"
                                        sSQLCmd2 &= ",:CustomField13"
                                    End If
                                    If oItemGroupLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", oItemGroupLineRet.CustomField14))
                                        sSQLCmd1 &= ",CustomField14"
                                        sSQLCmd2 &= ",:CustomField14"
                                    End If
                                    If oItemGroupLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", oItemGroupLineRet.CustomField15))
                                        sSQLCmd1 &= ",CustomField15"
                                        sSQLCmd2 &= ",:CustomField15"
                                    End If

                                    If oItemGroupLineRet.PARENT_IDKEY <> "" Then
                                        ' The group's PARENT_IDKEY is written as read. No
                                        ' GroupPARENT_IDKEY column is written for a group row
                                        ' itself.
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", oItemGroupLineRet.PARENT_IDKEY))
                                        sSQLCmd1 &= ",PARENT_IDKEY"
                                        sSQLCmd2 &= ",:PARENT_IDKEY"
                                    End If
                                    ' Same -1 sentinel for SeqNum as the other child tables.
                                    If oItemGroupLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", oItemGroupLineRet.SeqNum.ToString()))
                                        sSQLCmd1 &= ",SeqNum"
                                        sSQLCmd2 &= ",:SeqNum"
                                    End If

                                    ' Example: a group with TxnLineID and TotalAmount gives
                                    ' "INSERT INTO itemgrouplineret ( TxnLineID,TotalAmount )
                                    ' VALUES ( :TxnLineID,:TotalAmount )".
                                    sSQLCmd &= sSQLCmd1 & " ) VALUES ( " & sSQLCmd2 & " )"
                                    ' Text, parameters and connection are complete before the
                                    ' group insert runs.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With
                                ' The group row is inserted before its nested item lines, and the
                                ' nested delete runs only after this insert succeeds.
                                commandOracle.ExecuteNonQuery()
                                ' Disposed before the nested delete, so the nested statements use
                                ' their own commands.
                                commandOracle.Dispose()

                                '<ItemGroupLineRet>
                                DeleteChildRecordFromDB("itemlineret", oItemGroupLineRet.TxnLineID)
                                ' The itemlineret delete just above is passed the group line's
                                ' TxnLineID, not the transaction's TxnID. Item lines nested in a
                                ' group are therefore replaced group by group, apart from the
                                ' plain item lines handled in the previous pass.
                                For Each oItemLineRet In oItemGroupLineRet.itemLineRetList
                                    ' Cleared for each nested line, because the group insert and
                                    ' earlier nested lines used the same variables.
                                    sSQLCmd1 = ""
                                    sSQLCmd2 = ""

                                    ' Nested lines go into the same itemlineret table as top-level
                                    ' item lines, using the same column rules.
                                    sSQLCmd = "INSERT INTO itemlineret ( "

                                    ' A new command for each nested line, so no parameters from
                                    ' the group insert carry over.
                                    commandOracle = New OracleCommand
                                    With commandOracle
                                        .Parameters.Clear()

                                        ' This is the nested line's own TxnLineID, not the group's
                                        ' TxnLineID that keyed the delete above.
                                        If oItemLineRet.TxnLineID <> "" Then
                                            .Parameters.Add(New OracleParameter("TxnLineID", oItemLineRet.TxnLineID))
                                            sSQLCmd1 &= "TxnLineID"
                                            sSQLCmd2 &= ":TxnLineID"
                                        End If
                                        ' The nested line's item reference pair, tested one half
                                        ' at a time.
                                        If oItemLineRet.ItemRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_ListID", oItemLineRet.ItemRef_ListID))
                                            sSQLCmd1 &= ",ItemRef_ListID"
                                            sSQLCmd2 &= ",:ItemRef_ListID"
                                        End If
                                        If oItemLineRet.ItemRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_FullName", oItemLineRet.ItemRef_FullName))
                                            sSQLCmd1 &= ",ItemRef_FullName"
                                            sSQLCmd2 &= ",:ItemRef_FullName"
                                        End If
                                        If oItemLineRet.SalesRepRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oItemLineRet.SalesRepRef_ListID))
                                            sSQLCmd1 &= ",SalesRepRef_ListID"
                                            sSQLCmd2 &= ",:SalesRepRef_ListID"
                                        End If
                                        If oItemLineRet.SalesRepRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oItemLineRet.SalesRepRef_FullName))
                                            sSQLCmd1 &= ",SalesRepRef_FullName"
                                            sSQLCmd2 &= ",:SalesRepRef_FullName"
                                        End If
                                        ' The four inventory site and location columns, each
                                        ' written only when its own value is non-empty.
                                        If oItemLineRet.InvSiteRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", oItemLineRet.InvSiteRef_ListID))
                                            sSQLCmd1 &= ",InvSiteRef_ListID"
                                            sSQLCmd2 &= ",:InvSiteRef_ListID"
                                        End If
                                        If oItemLineRet.InvSiteRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", oItemLineRet.InvSiteRef_FullName))
                                            sSQLCmd1 &= ",InvSiteRef_FullName"
                                            sSQLCmd2 &= ",:InvSiteRef_FullName"
                                        End If
                                        If oItemLineRet.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", oItemLineRet.InvSiteLocRef_ListID))
                                            sSQLCmd1 &= ",InvSiteLocRef_ListID"
                                            sSQLCmd2 &= ",:InvSiteLocRef_ListID"
                                        End If
                                        If oItemLineRet.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", oItemLineRet.InvSiteLocRef_FullName))
                                            sSQLCmd1 &= ",InvSiteLocRef_FullName"
                                            sSQLCmd2 &= ",:InvSiteLocRef_FullName"
                                        End If
                                        If oItemLineRet.SerialNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("SerialNumber", oItemLineRet.SerialNumber))
                                            sSQLCmd1 &= ",SerialNumber"
                                            sSQLCmd2 &= ",:SerialNumber"
                                        End If
                                        If oItemLineRet.LotNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("LotNumber", oItemLineRet.LotNumber))
                                            sSQLCmd1 &= ",LotNumber"
                                            sSQLCmd2 &= ",:LotNumber"
                                        End If
                                        If oItemLineRet.Desc <> "" Then
                                            .Parameters.Add(New OracleParameter("Description", oItemLineRet.Desc))
                                            sSQLCmd1 &= ",Description"
                                            sSQLCmd2 &= ",:Description"
                                        End If
                                        ' Nested Quantity, Cost and Amount use the same
                                        ' conversions as direct item lines. A failure here leaves
                                        ' the group row written, with only the nested lines that
                                        ' came before the failure.
                                        If oItemLineRet.Quantity <> "" Then
                                            .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(oItemLineRet.Quantity)))
                                            sSQLCmd1 &= ",Quantity"
                                            sSQLCmd2 &= ",:Quantity"
                                        End If
                                        If oItemLineRet.UnitOfMeasure <> "" Then
                                            .Parameters.Add(New OracleParameter("UnitOfMeasure", oItemLineRet.UnitOfMeasure))
                                            sSQLCmd1 &= ",UnitOfMeasure"
                                            sSQLCmd2 &= ",:UnitOfMeasure"
                                        End If
                                        If oItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", oItemLineRet.OverrideUOMSetRef_ListID))
                                            sSQLCmd1 &= ",OverrideUOMSetRef_ListID"
                                            sSQLCmd2 &= ",:OverrideUOMSetRef_ListID"
                                        End If
                                        If oItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", oItemLineRet.OverrideUOMSetRef_FullName))
                                            sSQLCmd1 &= ",OverrideUOMSetRef_FullName"
                                            sSQLCmd2 &= ",:OverrideUOMSetRef_FullName"
                                        End If
                                        If oItemLineRet.Cost <> "" Then
                                            .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(oItemLineRet.Cost)))
                                            sSQLCmd1 &= ",Cost"
                                            sSQLCmd2 &= ",:Cost"
                                        End If
                                        If oItemLineRet.Amount <> "" Then
                                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(oItemLineRet.Amount)))
                                            sSQLCmd1 &= ",Amount"
                                            sSQLCmd2 &= ",:Amount"
                                        End If
                                        If oItemLineRet.CustomerRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", oItemLineRet.CustomerRef_ListID))
                                            sSQLCmd1 &= ",CustomerRef_ListID"
                                            sSQLCmd2 &= ",:CustomerRef_ListID"
                                        End If
                                        If oItemLineRet.CustomerRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", oItemLineRet.CustomerRef_FullName))
                                            sSQLCmd1 &= ",CustomerRef_FullName"
                                            sSQLCmd2 &= ",:CustomerRef_FullName"
                                        End If
                                        If oItemLineRet.ClassRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_ListID", oItemLineRet.ClassRef_ListID))
                                            sSQLCmd1 &= ",ClassRef_ListID"
                                            sSQLCmd2 &= ",:ClassRef_ListID"
                                        End If
                                        If oItemLineRet.ClassRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_FullName", oItemLineRet.ClassRef_FullName))
                                            sSQLCmd1 &= ",ClassRef_FullName"
                                            sSQLCmd2 &= ",:ClassRef_FullName"
                                        End If
                                        If oItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oItemLineRet.SalesTaxCodeRef_ListID))
                                            sSQLCmd1 &= ",SalesTaxCodeRef_ListID"
                                            sSQLCmd2 &= ",:SalesTaxCodeRef_ListID"
                                        End If
                                        If oItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oItemLineRet.SalesTaxCodeRef_FullName))
                                            sSQLCmd1 &= ",SalesTaxCodeRef_FullName"
                                            sSQLCmd2 &= ",:SalesTaxCodeRef_FullName"
                                        End If
                                        If oItemLineRet.BillableStatus <> "" Then
                                            .Parameters.Add(New OracleParameter("BillableStatus", oItemLineRet.BillableStatus))
                                            sSQLCmd1 &= ",BillableStatus"
                                            sSQLCmd2 &= ",:BillableStatus"
                                        End If
                                        ' Linked transaction columns are handled as for direct
                                        ' item lines.
                                        If oItemLineRet.LinkedTxnID <> "" Then
                                            .Parameters.Add(New OracleParameter("LinkedTxnID", oItemLineRet.LinkedTxnID))
                                            sSQLCmd1 &= ",LinkedTxnID"
                                            sSQLCmd2 &= ",:LinkedTxnID"
                                        End If
                                        If oItemLineRet.LinkedTxnLineID <> "" Then
                                            .Parameters.Add(New OracleParameter("LinkedTxnLineID", oItemLineRet.LinkedTxnLineID))
                                            sSQLCmd1 &= ",LinkedTxnLineID"
                                            sSQLCmd2 &= ",:LinkedTxnLineID"
                                        End If


                                        ' Custom fields in the same fifteen-column order as
                                        ' elsewhere.
                                        If oItemLineRet.CustomField1 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField1", oItemLineRet.CustomField1))
                                            sSQLCmd1 &= ",CustomField1"
                                            sSQLCmd2 &= ",:CustomField1"
                                        End If
                                        If oItemLineRet.CustomField2 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField2", oItemLineRet.CustomField2))
                                            sSQLCmd1 &= ",CustomField2"
                                            sSQLCmd2 &= ",:CustomField2"
                                        End If
                                        If oItemLineRet.CustomField3 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField3", oItemLineRet.CustomField3))
                                            sSQLCmd1 &= ",CustomField3"
                                            sSQLCmd2 &= ",:CustomField3"
                                        End If
                                        If oItemLineRet.CustomField4 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField4", oItemLineRet.CustomField4))
                                            sSQLCmd1 &= ",CustomField4"
                                            sSQLCmd2 &= ",:CustomField4"
                                        End If
                                        If oItemLineRet.CustomField5 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField5", oItemLineRet.CustomField5))
                                            sSQLCmd1 &= ",CustomField5"
                                            sSQLCmd2 &= ",:CustomField5"
                                        End If
                                        If oItemLineRet.CustomField6 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField6", oItemLineRet.CustomField6))
                                            sSQLCmd1 &= ",CustomField6"
                                            sSQLCmd2 &= ",:CustomField6"
                                        End If
                                        If oItemLineRet.CustomField7 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField7", oItemLineRet.CustomField7))
                                            sSQLCmd1 &= ",CustomField7"
                                            sSQLCmd2 &= ",:CustomField7"
                                        End If
                                        If oItemLineRet.CustomField8 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField8", oItemLineRet.CustomField8))
                                            sSQLCmd1 &= ",CustomField8"
                                            sSQLCmd2 &= ",:CustomField8"
                                        End If
                                        If oItemLineRet.CustomField9 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField9", oItemLineRet.CustomField9))
                                            sSQLCmd1 &= ",CustomField9"
                                            sSQLCmd2 &= ",:CustomField9"
                                        End If
                                        If oItemLineRet.CustomField10 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField10", oItemLineRet.CustomField10))
                                            sSQLCmd1 &= ",CustomField10"
                                            sSQLCmd2 &= ",:CustomField10"
                                        End If
                                        If oItemLineRet.CustomField11 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField11", oItemLineRet.CustomField11))
                                            sSQLCmd1 &= ",CustomField11"
                                            sSQLCmd2 &= ",:CustomField11"
                                        End If
                                        If oItemLineRet.CustomField12 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField12", oItemLineRet.CustomField12))
                                            sSQLCmd1 &= ",CustomField12"
                                            sSQLCmd2 &= ",:CustomField12"
                                        End If
                                        If oItemLineRet.CustomField13 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField13", oItemLineRet.CustomField13))
                                            sSQLCmd1 &= ",CustomField13"
                                            sSQLCmd2 &= ",:CustomField13"
                                        End If
                                        If oItemLineRet.CustomField14 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField14", oItemLineRet.CustomField14))
                                            sSQLCmd1 &= ",CustomField14"
                                            sSQLCmd2 &= ",:CustomField14"
                                        End If
                                        If oItemLineRet.CustomField15 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField15", oItemLineRet.CustomField15))
                                            sSQLCmd1 &= ",CustomField15"
                                            sSQLCmd2 &= ",:CustomField15"
                                        End If

                                        ' The nested line's PARENT_IDKEY is written as read,
                                        ' separately from GroupPARENT_IDKEY below.
                                        If oItemLineRet.PARENT_IDKEY <> "" Then
                                            .Parameters.Add(New OracleParameter("PARENT_IDKEY", oItemLineRet.PARENT_IDKEY))
                                            sSQLCmd1 &= ",PARENT_IDKEY"
                                            sSQLCmd2 &= ",:PARENT_IDKEY"
                                        End If
                                        ' For nested lines, GroupPARENT_IDKEY is where a non-empty
                                        ' value ties the row to its group.
                                        If oItemLineRet.GroupPARENT_IDKEY <> "" Then
                                            .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", oItemLineRet.GroupPARENT_IDKEY))
                                            sSQLCmd1 &= ",GroupPARENT_IDKEY"
                                            sSQLCmd2 &= ",:GroupPARENT_IDKEY"
                                        End If
                                        ' Same -1 sentinel for SeqNum as above.
                                        If oItemLineRet.SeqNum <> -1 Then
                                            .Parameters.Add(New OracleParameter("SeqNum", oItemLineRet.SeqNum.ToString()))
                                            sSQLCmd1 &= ",SeqNum"
                                            sSQLCmd2 &= ",:SeqNum"
                                        End If

                                        ' The same closing step as for direct item lines. The
                                        ' column list and the value list match because they were
                                        ' built together.
                                        sSQLCmd &= sSQLCmd1 & " ) VALUES ( " & sSQLCmd2 & " )"
                                        ' The connection is set only after the text and parameters
                                        ' for the nested line are complete.
                                        .Connection = oConnOracle
                                        .CommandType = CommandType.Text
                                        .CommandText = sSQLCmd
                                    End With

                                    ' A failed nested insert jumps to the record's catch. The
                                    ' remaining nested lines and the remaining groups of this
                                    ' record are then not written.
                                    commandOracle.ExecuteNonQuery()
                                    ' Disposed after each nested line, before the next one builds
                                    ' its own command.
                                    commandOracle.Dispose()

                                Next oItemLineRet

                                '</ItemGroupLineRet>

                            Next oItemGroupLineRet
                            ' The end-of-table event is raised once per record, after all of its
                            ' groups and their nested lines.
                            RaiseEvent ChildTableEvent("")
                            ' The group total is kept across records, as in the other passes.

                        Catch ex As Exception
                            ' Logged with the TxnID of the record and the last statement text
                            ' built, which may belong to a group or to a nested item line.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oRec.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                            ' Same guard as in the other catches, because the failure may have
                            ' come before any command for this record was created.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            ' NewError is called once for the failing record, with the same
                            ' message that was logged.
                            NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                        End Try

                    End If
                Next oRec

            Finally

            End Try

        End If

    End Sub
#End Region

#End Region
#End Region
End Class
