#Region "Import Directives"
Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
#End Region

Partial Public Class Transactions
    'Functions for populating data
    Private Sub AccessPopulate(ByVal _transactionList As List(Of Transaction))
        ' Upserts each record into the Access table through oConnAccess, which the caller must
        ' already have opened. Each record is looked up by TxnID and updated if found, otherwise
        ' inserted. No database transaction wraps the loop, so rows written before a cancel or an
        ' error stay written.
        Dim commandStr As String = ""
        ' sqlstmt lives at method scope so the Catch block can log the statement of the record
        ' that failed. It is cleared at the start of each record, so a failure during the lookup
        ' logs an empty statement instead of the previous record's SQL.
        Dim sqlstmt As String = ""
        ' Fields1 and Fields2 belong to the insert branch only. They are reset there before every
        ' insert, so the update branch never reads them and one record's lists never reach the
        ' next.
        Dim Fields1 As String = ""
        Dim Fields2 As String = ""
        ' Declared as Object because the provider decides which numeric type COUNT(*) returns, and
        ' the > 0 test below relies on late binding. It is declared outside the loop, so its value
        ' carries from one record to the next.
        Dim nRecs As Object = 0

        ' Each record gets its own Try, so an exception ends only that record and the loop moves
        ' on to the next one. A cancel is the only way out before the list is finished. An empty
        ' list raises no events at all.
        For Each lTransaction As Transaction In _transactionList
            Try
                ' Checked before each record. A cancel leaves the rest of the list unwritten and
                ' raises CancelEvent.
                If gCancel = True Then
                    ' CancelEvent is raised while the counters still hold whatever the earlier
                    ' records added. No RecordEvent follows for the record that was interrupted.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves directly from inside the Try and the For Each, so none of
                    ' the remaining records is looked up or written.
                    Exit Sub
                End If
                sqlstmt = ""
                ' The status text carries no record number and is the same for every record.
                ' Listeners that want progress figures get them from RecordEvent after the write.
                RaiseEvent StatusEvent("Sending to database: Transaction")

                ' The lookup runs only when one of these flags holds. When none does, nRecs keeps
                ' its starting 0 and every record goes straight to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Reached when any one of the three flags holds. VB's Or evaluates all three
                    ' operands, so every flag is read on each record. COUNT(*) always returns one
                    ' row, so nRecs gets a number even when nothing matches.
                    commandStr = "SELECT COUNT(*) FROM [transaction] WHERE TxnID = @TxnID"
                    ' commandAccess is a class-level field that both the lookup and the later
                    ' write assign, so each step replaces the previous reference. The lookup
                    ' receives its connection through the constructor, while the write command
                    ' gets it later through .Connection.
                    commandAccess = New OleDbCommand(commandStr, oConnAccess)
                    ' A TxnID that is Nothing is sent as an empty string, so the parameter always
                    ' carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(lTransaction.TxnID, ""))
                    'Execute the query
                    nRecs = commandAccess.ExecuteScalar
                    ' The count has already been copied into nRecs, so the lookup command can be
                    ' released before the write command is built on the same field.
                    commandAccess.Dispose()
                End If

                ' Worked case: no stored row with this TxnID gives 0 and the record is inserted.
                ' One row gives 1 and it is updated. A TxnID stored twice gives 2, and the
                ' update's WHERE TxnID clause then matches both rows.
                If nRecs > 0 Then
                    ' Every SET piece except the TimeCreated one begins with a comma. When
                    ' TimeCreated is present the text reads "Set TimeCreated =@TimeCreated,..."
                    ' directly. When it is blank the text starts "Set ," and the Replace further
                    ' down removes that comma.
                    sqlstmt = "UPDATE [transaction] Set "
                    ' A new command is made for each update with no connection yet. The connection
                    ' and text are attached just before it runs.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' In VB a string that is Nothing compares equal to "", so a field absent
                        ' from the reply is treated the same as an empty one.
                        If lTransaction.TimeCreated <> "" Then
                            ' A TimeCreated that cannot be read as a date throws here, before
                            ' anything is sent. The Catch then logs sqlstmt as far as it was
                            ' built, which is only the UPDATE prefix.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            sqlstmt = sqlstmt & "TimeCreated =@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            sqlstmt = sqlstmt & ",TimeModified=@TimeModified"
                        End If


                        ' Text fields always appear in the SET list and are written as NULL when
                        ' empty, so a value cleared in QuickBooks is cleared here too. Dates and
                        ' amounts are set only when present, so an empty one keeps the old column
                        ' value.
                        If lTransaction.TxnType <> "" Then .Parameters.AddWithValue("@TxnType", lTransaction.TxnType) Else .Parameters.AddWithValue("@TxnType", Convert.DBNull)
                        ' The TxnType piece is appended unconditionally, so the SET list is never
                        ' empty. Even a record whose dates and amounts are all blank still runs an
                        ' update that sets its blank text columns to NULL.
                        sqlstmt = sqlstmt & ",TxnType=@TxnType"

                        ' Each one-line If/Else adds exactly one parameter whichever branch runs.
                        ' This keeps the number of parameters equal to the number of placeholders
                        ' appended on the next line, which positional binding depends on.
                        If lTransaction.TxnLineID <> "" Then .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID) Else .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",TxnLineID=@TxnLineID"

                        If lTransaction.EntityRef_ListID <> "" Then .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID) Else .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_ListID=@EntityRef_ListID"

                        If lTransaction.EntityRef_FullName <> "" Then .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName) Else .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_FullName=@EntityRef_FullName"

                        If lTransaction.AccountRef_ListID <> "" Then .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID) Else .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_ListID=@AccountRef_ListID"

                        If lTransaction.AccountRef_FullName <> "" Then .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName) Else .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_FullName=@AccountRef_FullName"

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            sqlstmt = sqlstmt & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is handled as text, so it follows the always-set rule: a blank
                        ' one is written as NULL, not skipped.
                        If lTransaction.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber) Else .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        sqlstmt = sqlstmt & ",RefNumber=@RefNumber"

                        If lTransaction.Amount <> "" Then
                            ' Convert.ToDecimal and Convert.ToDateTime read text using the current
                            ' culture. A value they cannot read throws, and only this record is
                            ' skipped.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            sqlstmt = sqlstmt & ",Amount=@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID) Else .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If lTransaction.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName) Else .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If lTransaction.ExchangeRate <> "" Then
                            ' A rate such as "1.25" is bound as the Decimal 1.25. A blank rate
                            ' adds no parameter and no SET piece, so the stored rate stays as it
                            ' was.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            sqlstmt = sqlstmt & ",ExchangeRate=@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", lTransaction.AmountInHomeCurrency)
                            sqlstmt = sqlstmt & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If


                        ' MEMO is an Access SQL keyword, so the column is bracketed. The parameter
                        ' name does not matter because OleDb binds parameters by position, in the
                        ' order they were added.
                        If lTransaction.Memo <> "" Then .Parameters.AddWithValue("@FooMemo", lTransaction.Memo) Else .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        sqlstmt = sqlstmt & ",[Memo]=@FooMemo"

                        ' UserData is the one text field that is set only when non-empty. A blank
                        ' UserData therefore keeps the stored value instead of becoming NULL.
                        If lTransaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            sqlstmt = sqlstmt & ",UserData=@UserData"
                        End If

                        ' Worked example: with TimeCreated blank and TimeModified present, the
                        ' text reads "UPDATE [transaction] Set
                        ' ,TimeModified=@TimeModified,TxnType=@TxnType,...", and this Replace
                        ' turns it into "UPDATE [transaction] Set TimeModified=@TimeModified,...".
                        ' When TimeCreated is present there is no comma after Set, and nothing
                        ' changes.
                        sqlstmt = sqlstmt.Replace("UPDATE [transaction] Set ,", "UPDATE [transaction] Set ")
                        ' TxnID is added last because its placeholder comes last in the statement.
                        ' With positional binding, moving this block or any field block above it
                        ' would put values into the wrong columns.
                        If lTransaction.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            ' The WHERE clause is appended after the Replace, so the Replace only
                            ' ever sees the SET part of the statement.
                            sqlstmt = sqlstmt & " WHERE TxnID=@TxnID"
                        End If


                        ' Connection and command text are assigned after the parameters.
                        ' OleDbCommand only needs them in place by the time ExecuteNonQuery runs.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' The affected row count is not checked, so the update is counted even when no
                    ' row matched.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' The counter rises only after ExecuteNonQuery returns. If the update throws,
                    ' control goes to the Catch and neither counter changes for this record.
                    gRowsUpdated += 1

                Else
                    ' Both lists live at method scope, so they are emptied here. Without this, the
                    ' second insert would carry the first record's column and placeholder lists.
                    Fields1 = ""
                    Fields2 = ""
                    ' Worked example: a record with only TxnID "ABC" and Amount "12.50" builds
                    ' "INSERT INTO [transaction] ( TxnID,Amount ) VALUES ( @TxnID,@Amount )" with
                    ' two parameters, added as TxnID then Amount.
                    sqlstmt = "INSERT INTO [transaction] ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' Fields1 holds column names and Fields2 the matching placeholders. The
                        ' two grow in step, and the parameters are added in that same order, which
                        ' positional binding requires.
                        If lTransaction.TxnID <> "" Then
                            ' TxnID is the one column appended without a leading comma, so it
                            ' opens both lists. Each later column brings its own comma in front.
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            Fields1 = Fields1 & "TxnID"
                            Fields2 = Fields2 & "@TxnID"
                        End If

                        If lTransaction.TimeCreated <> "" Then
                            ' Dates are bound as parsed DateTime values rather than the record's
                            ' text. The parsing follows the same current-culture rule as in the
                            ' update branch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            Fields1 = Fields1 & ",TimeCreated"
                            Fields2 = Fields2 & ",@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            Fields1 = Fields1 & ",TimeModified"
                            Fields2 = Fields2 & ",@TimeModified"
                        End If

                        ' Unlike the update, empty text fields are left out of the insert, so
                        ' those columns take their defaults.
                        If lTransaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", lTransaction.TxnType)
                            Fields1 = Fields1 & ",TxnType"
                            Fields2 = Fields2 & ",@TxnType"
                        End If

                        If lTransaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID)
                            Fields1 = Fields1 & ",TxnLineID"
                            Fields2 = Fields2 & ",@TxnLineID"
                        End If

                        If lTransaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID)
                            Fields1 = Fields1 & ",EntityRef_ListID"
                            Fields2 = Fields2 & ",@EntityRef_ListID"
                        End If

                        If lTransaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName)
                            Fields1 = Fields1 & ",EntityRef_FullName"
                            Fields2 = Fields2 & ",@EntityRef_FullName"
                        End If

                        If lTransaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID)
                            Fields1 = Fields1 & ",AccountRef_ListID"
                            Fields2 = Fields2 & ",@AccountRef_ListID"
                        End If

                        If lTransaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName)
                            Fields1 = Fields1 & ",AccountRef_FullName"
                            Fields2 = Fields2 & ",@AccountRef_FullName"
                        End If

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            Fields1 = Fields1 & ",TxnDate"
                            Fields2 = Fields2 & ",@TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber)
                            Fields1 = Fields1 & ",RefNumber"
                            Fields2 = Fields2 & ",@RefNumber"
                        End If

                        If lTransaction.Amount <> "" Then
                            ' An Amount of "12.50" is bound as the Decimal 12.50, so the column
                            ' receives a number rather than text.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            Fields1 = Fields1 & ",Amount"
                            Fields2 = Fields2 & ",@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID)
                            Fields1 = Fields1 & ",CurrencyRef_ListID"
                            Fields2 = Fields2 & ",@CurrencyRef_ListID"
                        End If

                        If lTransaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName)
                            Fields1 = Fields1 & ",CurrencyRef_FullName"
                            Fields2 = Fields2 & ",@CurrencyRef_FullName"
                        End If

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            Fields1 = Fields1 & ",ExchangeRate"
                            Fields2 = Fields2 & ",@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            ' In this branch AmountInHomeCurrency goes through Convert.ToDecimal.
                            ' Text that cannot be read as a number throws, and the record is
                            ' skipped without an insert.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(lTransaction.AmountInHomeCurrency))
                            Fields1 = Fields1 & ",AmountInHomeCurrency"
                            Fields2 = Fields2 & ",@AmountInHomeCurrency"
                        End If

                        If lTransaction.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", lTransaction.Memo)
                            ' The column is bracketed here as in the update branch. The @FooMemo
                            ' placeholder name does not need to match the column name.
                            Fields1 = Fields1 & ",[Memo]"
                            Fields2 = Fields2 & ",@FooMemo"
                        End If

                        If lTransaction.UserData <> "" Then
                            ' UserData joins the insert only when non-empty, matching the update
                            ' branch.
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            Fields1 = Fields1 & ",UserData"
                            Fields2 = Fields2 & ",@UserData"
                        End If

                        ' With every field present this builds INSERT INTO [transaction] (
                        ' TxnID,TimeCreated,... ) VALUES ( @TxnID,@TimeCreated,... ).
                        sqlstmt = sqlstmt & Fields1 & " ) VALUES ( " & Fields2 & " )"
                        ' The statement text is complete at this point. Assigning it after the
                        ' parameters is fine because nothing runs until ExecuteNonQuery.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' If the provider rejects the insert, the exception goes to the Catch with
                    ' sqlstmt holding the full INSERT text, and gRowsAdded is left unchanged.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
                ' gRowsAdded and gRowsUpdated are not reset in this class, so the reported count
                ' runs across every batch of the run against gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log entry includes the SQL text and the TxnID but not the parameter values.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & lTransaction.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName)
                ' NewError receives the table name, a stage label and the exception message only.
                ' The TxnID and the SQL text go only into the log line above.
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub

#Region "SQL Server DB"
    ''' <summary>
    ''' Same upsert as AccessPopulate, through oConnSQL, which must already be open. SQL Azure uses
    ''' this path too.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _transactionList As List(Of Transaction))
        'Functions for populating data
        Dim commandStr As String = ""
        ' Kept at method scope, as in the Access writer, so the Catch block can report the
        ' statement of the record that failed.
        Dim sqlstmt As String = ""
        Dim Fields1 As String = ""
        Dim Fields2 As String = ""
        ' When all three lookup flags are false, nRecs is never assigned and stays 0, so every
        ' record in the list takes the insert branch.
        Dim nRecs As Object = 0

        ' Records are written one at a time in list order. A failing record is caught inside the
        ' loop, and the next one is still written.
        For Each lTransaction As Transaction In _transactionList
            Try
                ' The cancel flag is read once per record, before any database work. A cancel
                ' raised while a record is being written therefore takes effect at the next
                ' record.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: Transaction")

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Square brackets quote the table name in SQL Server, as they do in Access.
                    commandStr = "SELECT COUNT(*) FROM [transaction] WHERE TxnID = @TxnID"
                    ' commandSQL is a class-level field shared by the lookup and the write of the
                    ' same record. Each assignment replaces the previous command.
                    commandSQL = New SqlCommand(commandStr, oConnSQL)
                    ' An empty string matches only stored rows whose TxnID is empty. A record
                    ' without a TxnID therefore normally counts 0 and is sent to the insert
                    ' branch.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(lTransaction.TxnID, ""))
                    'Execute the query
                    nRecs = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                ' SqlClient returns COUNT(*) as an Integer, and the comparison is late bound as in
                ' the Access writer.
                If nRecs > 0 Then
                    ' The Replace below searches for this exact prefix followed by a comma. Any
                    ' change to the spelling, casing or spacing here must be made in both places.
                    sqlstmt = "UPDATE [transaction] Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' The empty-field rule matches the Access writer: dates and amounts are
                        ' set only when present, and text fields become NULL when empty.
                        If lTransaction.TimeCreated <> "" Then
                            ' As in the Access writer, this piece opens the SET list without a
                            ' comma, and every later piece supplies its own.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            sqlstmt = sqlstmt & "TimeCreated =@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            sqlstmt = sqlstmt & ",TimeModified=@TimeModified"
                        End If


                        ' AddWithValue takes the parameter's database type from the .NET value, so
                        ' strings go as nvarchar, decimals as decimal and dates as datetime.
                        If lTransaction.TxnType <> "" Then .Parameters.AddWithValue("@TxnType", lTransaction.TxnType) Else .Parameters.AddWithValue("@TxnType", Convert.DBNull)
                        sqlstmt = sqlstmt & ",TxnType=@TxnType"

                        If lTransaction.TxnLineID <> "" Then .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID) Else .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",TxnLineID=@TxnLineID"

                        If lTransaction.EntityRef_ListID <> "" Then .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID) Else .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_ListID=@EntityRef_ListID"

                        If lTransaction.EntityRef_FullName <> "" Then .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName) Else .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_FullName=@EntityRef_FullName"

                        If lTransaction.AccountRef_ListID <> "" Then .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID) Else .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_ListID=@AccountRef_ListID"

                        If lTransaction.AccountRef_FullName <> "" Then .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName) Else .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_FullName=@AccountRef_FullName"

                        ' TxnDate is bound as a DateTime only when present, so a blank TxnDate
                        ' leaves the stored date in place.
                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            sqlstmt = sqlstmt & ",TxnDate=@TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber) Else .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        sqlstmt = sqlstmt & ",RefNumber=@RefNumber"

                        If lTransaction.Amount <> "" Then
                            ' An Amount of "1250.00" is bound as the Decimal 1250.00. A blank
                            ' Amount adds neither a parameter nor a SET piece, so the stored
                            ' amount is kept.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            sqlstmt = sqlstmt & ",Amount=@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID) Else .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If lTransaction.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName) Else .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            sqlstmt = sqlstmt & ",ExchangeRate=@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", lTransaction.AmountInHomeCurrency)
                            sqlstmt = sqlstmt & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If


                        ' SqlClient binds parameters by name, so the order of the Add calls does
                        ' not need to follow the statement. The @Memo name must still match its
                        ' placeholder exactly.
                        If lTransaction.Memo <> "" Then .Parameters.AddWithValue("@Memo", lTransaction.Memo) Else .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        sqlstmt = sqlstmt & ",Memo=@Memo"

                        If lTransaction.UserData <> "" Then
                            ' UserData is the only text field that is set just when present, so a
                            ' blank value leaves the stored UserData untouched.
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            sqlstmt = sqlstmt & ",UserData=@UserData"
                        End If

                        ' Worked example: with TimeCreated blank, "UPDATE [transaction] Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE [transaction] Set
                        ' TimeModified=@TimeModified,...". With TimeCreated present there is no
                        ' comma after Set, and the text is left alone.
                        sqlstmt = sqlstmt.Replace("UPDATE [transaction] Set ,", "UPDATE [transaction] Set ")
                        If lTransaction.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            ' The WHERE clause comes after the Replace, so the Replace works only
                            ' on the SET part.
                            sqlstmt = sqlstmt & " WHERE TxnID=@TxnID"
                        End If


                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' ExecuteNonQuery returns the affected-row count, which is not read here. The
                    ' counter below goes up whenever the statement runs without throwing.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else
                    ' Reset for each insert because these lists persist across passes of the loop.
                    Fields1 = ""
                    Fields2 = ""
                    ' The insert lists only the fields that are non-empty. With TxnID "ABC" and
                    ' Memo "x", the text becomes "INSERT INTO [transaction] ( TxnID,Memo ) VALUES
                    ' ( @TxnID,@Memo )".
                    sqlstmt = "INSERT INTO [transaction] ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' The column list and the placeholder list are built in step, as in the
                        ' Access writer.
                        If lTransaction.TxnID <> "" Then
                            ' TxnID opens both lists without a comma, and every later field adds
                            ' its own.
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            Fields1 = Fields1 & "TxnID"
                            Fields2 = Fields2 & "@TxnID"
                        End If

                        If lTransaction.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            Fields1 = Fields1 & ",TimeCreated"
                            Fields2 = Fields2 & ",@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            Fields1 = Fields1 & ",TimeModified"
                            Fields2 = Fields2 & ",@TimeModified"
                        End If

                        ' Text fields join the insert only when non-empty. With name binding,
                        ' leaving one out drops only its parameter and does not shift the others.
                        If lTransaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", lTransaction.TxnType)
                            Fields1 = Fields1 & ",TxnType"
                            Fields2 = Fields2 & ",@TxnType"
                        End If

                        If lTransaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID)
                            Fields1 = Fields1 & ",TxnLineID"
                            Fields2 = Fields2 & ",@TxnLineID"
                        End If

                        If lTransaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID)
                            Fields1 = Fields1 & ",EntityRef_ListID"
                            Fields2 = Fields2 & ",@EntityRef_ListID"
                        End If

                        If lTransaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName)
                            Fields1 = Fields1 & ",EntityRef_FullName"
                            Fields2 = Fields2 & ",@EntityRef_FullName"
                        End If

                        If lTransaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID)
                            Fields1 = Fields1 & ",AccountRef_ListID"
                            Fields2 = Fields2 & ",@AccountRef_ListID"
                        End If

                        If lTransaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName)
                            Fields1 = Fields1 & ",AccountRef_FullName"
                            Fields2 = Fields2 & ",@AccountRef_FullName"
                        End If

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            Fields1 = Fields1 & ",TxnDate"
                            Fields2 = Fields2 & ",@TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber)
                            Fields1 = Fields1 & ",RefNumber"
                            Fields2 = Fields2 & ",@RefNumber"
                        End If

                        If lTransaction.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            Fields1 = Fields1 & ",Amount"
                            Fields2 = Fields2 & ",@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID)
                            Fields1 = Fields1 & ",CurrencyRef_ListID"
                            Fields2 = Fields2 & ",@CurrencyRef_ListID"
                        End If

                        If lTransaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName)
                            Fields1 = Fields1 & ",CurrencyRef_FullName"
                            Fields2 = Fields2 & ",@CurrencyRef_FullName"
                        End If

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            Fields1 = Fields1 & ",ExchangeRate"
                            Fields2 = Fields2 & ",@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            ' Here AmountInHomeCurrency is converted with Convert.ToDecimal. Text
                            ' that is not a number throws, and the record is skipped.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(lTransaction.AmountInHomeCurrency))
                            Fields1 = Fields1 & ",AmountInHomeCurrency"
                            Fields2 = Fields2 & ",@AmountInHomeCurrency"
                        End If

                        If lTransaction.Memo <> "" Then
                            ' Memo is written without brackets in this statement. The @Memo
                            ' parameter name must match the @Memo placeholder because SqlClient
                            ' binds by name.
                            .Parameters.AddWithValue("@Memo", lTransaction.Memo)
                            Fields1 = Fields1 & ",Memo"
                            Fields2 = Fields2 & ",@Memo"
                        End If

                        If lTransaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            Fields1 = Fields1 & ",UserData"
                            Fields2 = Fields2 & ",@UserData"
                        End If

                        ' Each block above appends to both lists together, so the column list and
                        ' the placeholder list always hold the same number of entries when they
                        ' are joined here.
                        sqlstmt = sqlstmt & Fields1 & " ) VALUES ( " & Fields2 & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' If the insert throws, the Catch logs the full INSERT text and gRowsAdded is
                    ' not incremented.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
                ' Progress counts rows sent to the database across the run, the same as the other
                ' writers.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The record is logged and skipped, and the loop goes on with the next one.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & lTransaction.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName)
                ' The stage label passed to NewError names SQL Server, so errors from this path
                ' can be told apart from the other writers' errors.
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub
#End Region

#Region "MySQL Server DB"
    ''' <summary>
    ''' Same upsert as AccessPopulate, through oConnMySQL, which must already be open.
    ''' </summary>
    Private Sub MySQLServerPopulate(_transactionList As List(Of Transaction))
        'Functions for populating data
        Dim commandStr As String = ""
        ' As in the other writers, sqlstmt persists at method scope and is cleared per record, so
        ' the Catch logs only the current record's statement.
        Dim sqlstmt As String = ""
        Dim Fields1 As String = ""
        Dim Fields2 As String = ""
        ' nRecs keeps its last value between records. When the lookup is skipped for the whole
        ' run, it stays 0.
        Dim nRecs As Object = 0

        ' Records are handled in list order. Each one is either updated or inserted, never both.
        For Each lTransaction As Transaction In _transactionList
            Try
                ' Checked at the top of each record. Records already sent stay written, and the
                ' rest are not attempted.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: Transaction")

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Backticks quote the table name in MySQL.
                    commandStr = "SELECT COUNT(*) FROM `transaction` WHERE TxnID = @TxnID"
                    ' commandMySQL is a class-level field reused for the lookup and the write. The
                    ' constructor binds the lookup to oConnMySQL, which must already be open.
                    commandMySQL = New MySqlCommand(commandStr, oConnMySQL)
                    ' MySqlCommand uses @ placeholders and binds them by name, so the order of
                    ' parameters does not matter here.
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(lTransaction.TxnID, ""))
                    'Execute the query
                    nRecs = commandMySQL.ExecuteScalar()
                    ' The count is already in nRecs, so the lookup command is released before the
                    ' write command takes over the same field.
                    commandMySQL.Dispose()
                End If

                ' MySQL returns COUNT(*) as a 64-bit integer, and the late-bound comparison with 0
                ' still applies.
                If nRecs > 0 Then
                    ' The Replace further down looks for this exact prefix followed by a comma, so
                    ' the two strings must be changed together.
                    sqlstmt = "UPDATE `transaction` Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TimeCreated opens the SET list without a comma, and the other pieces
                        ' bring their own.
                        If lTransaction.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            sqlstmt = sqlstmt & "TimeCreated =@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            sqlstmt = sqlstmt & ",TimeModified=@TimeModified"
                        End If


                        ' As in the other writers, text fields are always set and become NULL when
                        ' empty.
                        If lTransaction.TxnType <> "" Then .Parameters.AddWithValue("@TxnType", lTransaction.TxnType) Else .Parameters.AddWithValue("@TxnType", Convert.DBNull)
                        ' Because this piece is always appended, the SET list can never be empty,
                        ' even when every date and amount is blank.
                        sqlstmt = sqlstmt & ",TxnType=@TxnType"

                        If lTransaction.TxnLineID <> "" Then .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID) Else .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",TxnLineID=@TxnLineID"

                        If lTransaction.EntityRef_ListID <> "" Then .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID) Else .Parameters.AddWithValue("@EntityRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_ListID=@EntityRef_ListID"

                        If lTransaction.EntityRef_FullName <> "" Then .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName) Else .Parameters.AddWithValue("@EntityRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",EntityRef_FullName=@EntityRef_FullName"

                        If lTransaction.AccountRef_ListID <> "" Then .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID) Else .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_ListID=@AccountRef_ListID"

                        If lTransaction.AccountRef_FullName <> "" Then .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName) Else .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",AccountRef_FullName=@AccountRef_FullName"

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            sqlstmt = sqlstmt & ",TxnDate=@TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber) Else .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        sqlstmt = sqlstmt & ",RefNumber=@RefNumber"

                        If lTransaction.Amount <> "" Then
                            ' A blank Amount leaves the stored value. "99.5" is bound as the
                            ' Decimal 99.5.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            sqlstmt = sqlstmt & ",Amount=@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID) Else .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If lTransaction.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName) Else .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        sqlstmt = sqlstmt & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            sqlstmt = sqlstmt & ",ExchangeRate=@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", lTransaction.AmountInHomeCurrency)
                            sqlstmt = sqlstmt & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If


                        ' Memo is unquoted in the MySQL statement. The @Memo name must match its
                        ' placeholder because MySqlCommand binds by name.
                        If lTransaction.Memo <> "" Then .Parameters.AddWithValue("@Memo", lTransaction.Memo) Else .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        sqlstmt = sqlstmt & ",Memo=@Memo"

                        If lTransaction.UserData <> "" Then
                            ' Set only when present, so a blank UserData keeps the stored value,
                            ' as in the other writers.
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            sqlstmt = sqlstmt & ",UserData=@UserData"
                        End If

                        ' Worked example: "UPDATE `transaction` Set
                        ' ,TimeModified=@TimeModified,TxnType=@TxnType,..." becomes "UPDATE
                        ' `transaction` Set TimeModified=@TimeModified,TxnType=@TxnType,...". When
                        ' TimeCreated is present, the search string is not found and nothing
                        ' changes.
                        sqlstmt = sqlstmt.Replace("UPDATE `transaction` Set ,", "UPDATE `transaction` Set ")
                        If lTransaction.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            ' Appended after the Replace, so the Replace never touches the WHERE
                            ' clause.
                            sqlstmt = sqlstmt & " WHERE TxnID=@TxnID"
                        End If


                        ' The write command gets its connection here rather than in the
                        ' constructor, so the connection must still be open when this runs.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' The affected-row count is not read, so the update is counted as long as no
                    ' exception is thrown.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsUpdated changes only after a successful ExecuteNonQuery. A failure
                    ' leaves it as it was.
                    gRowsUpdated += 1

                Else
                    ' Emptied for each insert because both lists persist across records.
                    Fields1 = ""
                    Fields2 = ""
                    ' Only non-empty fields are listed, so the remaining columns take their MySQL
                    ' defaults.
                    sqlstmt = "INSERT INTO `transaction` ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID starts both lists without a comma, and every later field adds its
                        ' own.
                        If lTransaction.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", lTransaction.TxnID)
                            Fields1 = Fields1 & "TxnID"
                            Fields2 = Fields2 & "@TxnID"
                        End If

                        If lTransaction.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated))
                            Fields1 = Fields1 & ",TimeCreated"
                            Fields2 = Fields2 & ",@TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(lTransaction.TimeModified))
                            Fields1 = Fields1 & ",TimeModified"
                            Fields2 = Fields2 & ",@TimeModified"
                        End If

                        If lTransaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", lTransaction.TxnType)
                            Fields1 = Fields1 & ",TxnType"
                            Fields2 = Fields2 & ",@TxnType"
                        End If

                        If lTransaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", lTransaction.TxnLineID)
                            Fields1 = Fields1 & ",TxnLineID"
                            Fields2 = Fields2 & ",@TxnLineID"
                        End If

                        If lTransaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", lTransaction.EntityRef_ListID)
                            Fields1 = Fields1 & ",EntityRef_ListID"
                            Fields2 = Fields2 & ",@EntityRef_ListID"
                        End If

                        If lTransaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", lTransaction.EntityRef_FullName)
                            Fields1 = Fields1 & ",EntityRef_FullName"
                            Fields2 = Fields2 & ",@EntityRef_FullName"
                        End If

                        If lTransaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", lTransaction.AccountRef_ListID)
                            Fields1 = Fields1 & ",AccountRef_ListID"
                            Fields2 = Fields2 & ",@AccountRef_ListID"
                        End If

                        If lTransaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", lTransaction.AccountRef_FullName)
                            Fields1 = Fields1 & ",AccountRef_FullName"
                            Fields2 = Fields2 & ",@AccountRef_FullName"
                        End If

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lTransaction.TxnDate))
                            Fields1 = Fields1 & ",TxnDate"
                            Fields2 = Fields2 & ",@TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", lTransaction.RefNumber)
                            Fields1 = Fields1 & ",RefNumber"
                            Fields2 = Fields2 & ",@RefNumber"
                        End If

                        If lTransaction.Amount <> "" Then
                            ' Amount is bound as a Decimal. Text that Convert.ToDecimal cannot
                            ' read throws, and the record is skipped.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lTransaction.Amount))
                            Fields1 = Fields1 & ",Amount"
                            Fields2 = Fields2 & ",@Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", lTransaction.CurrencyRef_ListID)
                            Fields1 = Fields1 & ",CurrencyRef_ListID"
                            Fields2 = Fields2 & ",@CurrencyRef_ListID"
                        End If

                        If lTransaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", lTransaction.CurrencyRef_FullName)
                            Fields1 = Fields1 & ",CurrencyRef_FullName"
                            Fields2 = Fields2 & ",@CurrencyRef_FullName"
                        End If

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate))
                            Fields1 = Fields1 & ",ExchangeRate"
                            Fields2 = Fields2 & ",@ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            ' In the insert, AmountInHomeCurrency is converted to Decimal before
                            ' binding, the same as Amount.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(lTransaction.AmountInHomeCurrency))
                            Fields1 = Fields1 & ",AmountInHomeCurrency"
                            Fields2 = Fields2 & ",@AmountInHomeCurrency"
                        End If

                        If lTransaction.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", lTransaction.Memo)
                            Fields1 = Fields1 & ",Memo"
                            Fields2 = Fields2 & ",@Memo"
                        End If

                        If lTransaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", lTransaction.UserData)
                            Fields1 = Fields1 & ",UserData"
                            Fields2 = Fields2 & ",@UserData"
                        End If

                        ' Worked example: a record with only TxnID and TxnDate gives "INSERT INTO
                        ' `transaction` ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                        sqlstmt = sqlstmt & Fields1 & " ) VALUES ( " & Fields2 & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' A failing insert goes to the Catch with the full INSERT text in sqlstmt, and
                    ' gRowsAdded stays unchanged.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Incremented only after the insert has run without an exception.
                    gRowsAdded += 1
                End If
                ' The count here includes rows written by earlier batches, because the global
                ' counters are not reset in this method.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log line names MySQL and includes the TxnID and sqlstmt. sqlstmt is empty
                ' when the failure came from the lookup, because it is cleared before each record.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & lTransaction.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName)
                ' Only the message reaches NewError. The TxnID and the statement appear only in
                ' the log line above.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub
#End Region

#Region "Oracle DB"
    ''' <summary>
    ''' Same upsert as AccessPopulate, through oConnOracle, which must already be open.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _transactionList As List(Of Transaction))
        'Functions for populating data
        Dim commandStr As String = ""
        ' As in the other writers, these strings persist across records and are reset where each
        ' branch needs them.
        Dim sqlstmt As String = ""
        Dim Fields1 As String = ""
        Dim Fields2 As String = ""
        ' Declared as Object so that the late-bound comparison below can take whatever numeric
        ' type the provider returns for COUNT(*).
        Dim nRecs As Object = 0

        For Each lTransaction As Transaction In _transactionList
            Try
                ' The cancel check comes before any Oracle call, so a cancelled run never starts a
                ' lookup for the next record.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: Transaction")


                ' The lookup runs under the same three flags as in the other writers. With none of
                ' them set, nRecs stays 0 and every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Oracle uses :name placeholders. The table name is unquoted, so Oracle
                    ' resolves it in upper case as TRANSACTION.
                    commandStr = "SELECT COUNT(*) FROM transaction WHERE TxnID = :TxnID"
                    ' commandOracle is a class-level field reused for the lookup and the write.
                    ' The constructor binds the lookup to oConnOracle, which must already be open.
                    commandOracle = New OracleCommand(commandStr, oConnOracle)
                    ' OracleCommand binds by position unless BindByName is set, and it is not set
                    ' here. This lookup has only one parameter.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(lTransaction.TxnID, "")))
                    'Execute the query
                    nRecs = commandOracle.ExecuteScalar()
                    ' The count is already held in nRecs, so the lookup command is released before
                    ' the write command replaces it.
                    commandOracle.Dispose()
                End If

                ' ODP.NET returns COUNT(*) as a decimal, and the comparison with 0 is late bound.
                If nRecs > 0 Then
                    ' The table name is unquoted here. The Replace further down must use the same
                    ' prefix text, or the leading comma survives when TimeCreated is blank.
                    sqlstmt = "UPDATE transaction Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If lTransaction.TimeCreated <> "" Then
                            ' TimeCreated opens the SET list without a comma. The OracleParameter
                            ' name has no colon, which appears only in the SQL text.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated)))
                            sqlstmt = sqlstmt & "TimeCreated =:TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(lTransaction.TimeModified)))
                            sqlstmt = sqlstmt & ",TimeModified=:TimeModified"
                        End If


                        ' Unlike the other writers, empty text fields are left out of the Oracle
                        ' update, so a value cleared in QuickBooks keeps its old content here.
                        If lTransaction.TxnType <> "" Then
                            ' Each block adds its parameter and appends its placeholder together,
                            ' so the parameters stay in placeholder order whichever fields are
                            ' blank. Positional binding needs that order.
                            .Parameters.Add(New OracleParameter("TxnType", lTransaction.TxnType))
                            sqlstmt = sqlstmt & ",TxnType=:TxnType"
                        End If

                        If lTransaction.TxnLineID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnLineID", lTransaction.TxnLineID))
                            sqlstmt = sqlstmt & ",TxnLineID=:TxnLineID"
                        End If

                        If lTransaction.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", lTransaction.EntityRef_ListID))
                            sqlstmt = sqlstmt & ",EntityRef_ListID=:EntityRef_ListID"
                        End If

                        If lTransaction.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", lTransaction.EntityRef_FullName))
                            sqlstmt = sqlstmt & ",EntityRef_FullName=:EntityRef_FullName"
                        End If

                        If lTransaction.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", lTransaction.AccountRef_ListID))
                            sqlstmt = sqlstmt & ",AccountRef_ListID=:AccountRef_ListID"
                        End If

                        If lTransaction.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", lTransaction.AccountRef_FullName))
                            sqlstmt = sqlstmt & ",AccountRef_FullName=:AccountRef_FullName"
                        End If

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(lTransaction.TxnDate)))
                            sqlstmt = sqlstmt & ",TxnDate=:TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", lTransaction.RefNumber))
                            sqlstmt = sqlstmt & ",RefNumber=:RefNumber"
                        End If

                        If lTransaction.Amount <> "" Then
                            ' Amount is bound as a Decimal. A blank Amount adds nothing, so the
                            ' stored amount is kept.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(lTransaction.Amount)))
                            sqlstmt = sqlstmt & ",Amount=:Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", lTransaction.CurrencyRef_ListID))
                            sqlstmt = sqlstmt & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If lTransaction.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", lTransaction.CurrencyRef_FullName))
                            sqlstmt = sqlstmt & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate)))
                            sqlstmt = sqlstmt & ",ExchangeRate=:ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", lTransaction.AmountInHomeCurrency))
                            sqlstmt = sqlstmt & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If

                        If lTransaction.Memo <> "" Then
                            ' Memo is unquoted in the Oracle statement, and like the other Oracle
                            ' text fields it is added only when non-empty.
                            .Parameters.Add(New OracleParameter("Memo", lTransaction.Memo))
                            sqlstmt = sqlstmt & ",Memo=:Memo"
                        End If
                        If lTransaction.UserData <> "" Then
                            ' UserData follows the same present-only rule as the rest of the
                            ' Oracle update.
                            .Parameters.Add(New OracleParameter("UserData", lTransaction.UserData))
                            sqlstmt = sqlstmt & ",UserData=:UserData"
                        End If

                        ' Worked example: with only TxnType and Amount present, "UPDATE
                        ' transaction Set ,TxnType=:TxnType,Amount=:Amount" becomes "UPDATE
                        ' transaction Set TxnType=:TxnType,Amount=:Amount". The parameters were
                        ' added as TxnType then Amount, which matches the placeholders.
                        sqlstmt = sqlstmt.Replace("UPDATE transaction Set ,", "UPDATE transaction Set ")
                        ' With positional binding, TxnID must stay the last parameter added,
                        ' matching its place after WHERE.
                        If lTransaction.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", lTransaction.TxnID))
                            ' Appended after the Replace, so the Replace sees only the SET part.
                            sqlstmt = sqlstmt & " WHERE TxnID=:TxnID"
                        End If


                        ' The write command gets its connection only here, after the statement and
                        ' parameters are complete.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' The affected-row count is not read. Any exception goes to the Catch before
                    ' the counter below is reached.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counts the update only when ExecuteNonQuery returned normally.
                    gRowsUpdated += 1
                Else
                    ' Emptied for each insert because these lists persist across records.
                    Fields1 = ""
                    Fields2 = ""
                    sqlstmt = "INSERT INTO transaction ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' Parameters are added in the same order as the placeholders in Fields2.
                        ' With positional binding, moving a block in one list but not the other
                        ' puts values into the wrong columns.
                        If lTransaction.TxnID <> "" Then
                            ' TxnID opens both lists without a comma, and each later field adds
                            ' its own.
                            .Parameters.Add(New OracleParameter("TxnID", lTransaction.TxnID))
                            Fields1 = Fields1 & "TxnID"
                            Fields2 = Fields2 & ":TxnID"
                        End If

                        If lTransaction.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(lTransaction.TimeCreated)))
                            Fields1 = Fields1 & ",TimeCreated"
                            Fields2 = Fields2 & ",:TimeCreated"
                        End If

                        If lTransaction.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(lTransaction.TimeModified)))
                            Fields1 = Fields1 & ",TimeModified"
                            Fields2 = Fields2 & ",:TimeModified"
                        End If

                        If lTransaction.TxnType <> "" Then
                            .Parameters.Add(New OracleParameter("TxnType", lTransaction.TxnType))
                            Fields1 = Fields1 & ",TxnType"
                            Fields2 = Fields2 & ",:TxnType"
                        End If

                        If lTransaction.TxnLineID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnLineID", lTransaction.TxnLineID))
                            Fields1 = Fields1 & ",TxnLineID"
                            Fields2 = Fields2 & ",:TxnLineID"
                        End If

                        If lTransaction.EntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_ListID", lTransaction.EntityRef_ListID))
                            Fields1 = Fields1 & ",EntityRef_ListID"
                            Fields2 = Fields2 & ",:EntityRef_ListID"
                        End If

                        If lTransaction.EntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("EntityRef_FullName", lTransaction.EntityRef_FullName))
                            Fields1 = Fields1 & ",EntityRef_FullName"
                            Fields2 = Fields2 & ",:EntityRef_FullName"
                        End If

                        If lTransaction.AccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_ListID", lTransaction.AccountRef_ListID))
                            Fields1 = Fields1 & ",AccountRef_ListID"
                            Fields2 = Fields2 & ",:AccountRef_ListID"
                        End If

                        If lTransaction.AccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("AccountRef_FullName", lTransaction.AccountRef_FullName))
                            Fields1 = Fields1 & ",AccountRef_FullName"
                            Fields2 = Fields2 & ",:AccountRef_FullName"
                        End If

                        If lTransaction.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(lTransaction.TxnDate)))
                            Fields1 = Fields1 & ",TxnDate"
                            Fields2 = Fields2 & ",:TxnDate"
                        End If

                        If lTransaction.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", lTransaction.RefNumber))
                            Fields1 = Fields1 & ",RefNumber"
                            Fields2 = Fields2 & ",:RefNumber"
                        End If

                        If lTransaction.Amount <> "" Then
                            ' Amount is bound as a Decimal, and text that cannot be read as a
                            ' number throws before the insert is sent.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(lTransaction.Amount)))
                            Fields1 = Fields1 & ",Amount"
                            Fields2 = Fields2 & ",:Amount"
                        End If

                        If lTransaction.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", lTransaction.CurrencyRef_ListID))
                            Fields1 = Fields1 & ",CurrencyRef_ListID"
                            Fields2 = Fields2 & ",:CurrencyRef_ListID"
                        End If

                        If lTransaction.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", lTransaction.CurrencyRef_FullName))
                            Fields1 = Fields1 & ",CurrencyRef_FullName"
                            Fields2 = Fields2 & ",:CurrencyRef_FullName"
                        End If

                        If lTransaction.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(lTransaction.ExchangeRate)))
                            Fields1 = Fields1 & ",ExchangeRate"
                            Fields2 = Fields2 & ",:ExchangeRate"
                        End If

                        If lTransaction.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is converted to Decimal in the insert, the same
                            ' as Amount and ExchangeRate.
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(lTransaction.AmountInHomeCurrency)))
                            Fields1 = Fields1 & ",AmountInHomeCurrency"
                            Fields2 = Fields2 & ",:AmountInHomeCurrency"
                        End If

                        If lTransaction.Memo <> "" Then
                            ' Memo is unquoted here, matching the Oracle update.
                            .Parameters.Add(New OracleParameter("Memo", lTransaction.Memo))
                            Fields1 = Fields1 & ",Memo"
                            Fields2 = Fields2 & ",:Memo"
                        End If

                        If lTransaction.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", lTransaction.UserData))
                            Fields1 = Fields1 & ",UserData"
                            Fields2 = Fields2 & ",:UserData"
                        End If

                        ' Worked example: a record with TxnID and Amount gives "INSERT INTO
                        ' transaction ( TxnID,Amount ) VALUES ( :TxnID,:Amount )", with the
                        ' parameters added as TxnID then Amount.
                        sqlstmt = sqlstmt & Fields1 & " ) VALUES ( " & Fields2 & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' A failing insert goes to the Catch with the full INSERT text in sqlstmt, and
                    ' nothing is counted for this record.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Incremented only after the insert has run without an exception.
                    gRowsAdded += 1
                End If

                ' Progress is raised after each record, whether it was an insert or an update.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' A failing record is logged with its TxnID and SQL text and skipped, and the loop
                ' carries on.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & lTransaction.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName)
                ' NewError receives the table name, the Oracle stage label and the exception
                ' message. The TxnID and SQL text go only into the log line above.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub
#End Region

End Class
