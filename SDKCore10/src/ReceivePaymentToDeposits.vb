' Copies ReceivePaymentToDeposit records from QuickBooks into one relational table in Access, SQL
' Server or Azure, MySQL or Oracle. Populate and RefreshFromQB each send a query and check the
' status globals. They then parse the XML response into receivePaymenttoDepositList through
' WalkReceivePaymentToDepositQueryRs and WalkReceivePaymentToDepositRet, and pass the list to
' SendResponseToDatabase, which picks one writer by database type. Each writer upserts record by
' record: a COUNT lookup by TxnID chooses between an UPDATE and an INSERT, each parameterized and
' built only from non-empty fields. State moves through shared globals such as gResponse,
' gStatusCode, gCancel and the connection objects, so the steps must run in order: request,
' GetAttributes, parsing, writing.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10
Imports Enumerations
''' <summary>
''' Holds the records of one run and writes them out. The methods pass data through the shared
''' receivePaymenttoDepositList and through globals rather than through parameters; the only results
''' handed back are the Booleans of Populate and RefreshFromQB.
''' </summary>
Public Class ReceivePaymentToDeposits

    ''' <summary>
    ''' Filled only by WalkReceivePaymentToDepositRet and read by the four writers. Populate and
    ''' RefreshFromQB replace it with a new empty list at the start of each run, so records from an
    ''' earlier run are not written again.
    ''' </summary>
    Public receivePaymenttoDepositList As List(Of ReceivePaymentToDeposit)

    ''' <summary>
    ''' Used for the QuickBooks request, the trace saves and the NewError entries. The XML element
    ''' names parsed below are written out as literals and are not built from this constant.
    ''' </summary>
    Public Const TableNameQB = "ReceivePaymentToDeposit"
    ''' <summary>
    ''' Used by the COUNT lookup, table creation and deletes. The UPDATE and INSERT statements spell
    ''' the table name as a literal, so renaming the table means changing both this constant and
    ''' those strings.
    ''' </summary>
    Public Const TableNameDB = "receivepaymenttodeposit"
    Public Const EnumTableName As qbTableName = qbTableName.ReceivePaymentToDeposit

    Public Const InsertAllows = False
    Public Const UpdateAllows = False
    Public Const DeleteAllows = False
    Public Const FullPopulate = True

    ''' <summary>
    ''' Raised with plain progress text at each stage of a run; the writers raise it once for every
    ''' record they send.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever gCancel is seen set. Populate also raises it when no database connection can
    ''' be opened, just before it returns False, so listeners handle that case like a user cancel.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Creates the list so that it is not Nothing before the first Populate or RefreshFromQB runs.
    ''' </summary>
    Public Sub New()

        receivePaymenttoDepositList = New List(Of ReceivePaymentToDeposit)
    End Sub

    ''' <summary>
    ''' Full load: queries every record, prepares the table, opens the connection and writes the
    ''' list. Returns False on cancel, an empty response, status -1, a failed connection or an
    ''' exception. Returns True after writing, and also when QuickBooks answers with any status
    ''' other than 0 or -1, so a caller counts such a table as done.
    ''' </summary>
    Public Function Populate() As Boolean

        Try
            glog.LogEntry(gInfo, "Populating ReceivePaymentToDeposit Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ReceivePaymentToDeposit Table.")

            ' The progress counter is reset here and again just before writing, so anyone reading
            ' gRecordSent during the query sees zero.
            gRecordSent = 0
            receivePaymenttoDepositList = New List(Of ReceivePaymentToDeposit)
            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancel is checked before and after the QuickBooks call and again after parsing. All
            ' three checks come before the table is created or cleared, so a cancel at any of
            ' these stages leaves the database as it was.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The checks and the parser below read gResponse and the status globals after this
            ' call, so the request has to come first.
            SendRequestToQB(TableNameQB, qbTableName.ReceivePaymentToDeposit)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty gResponse means there is no XML to parse; gStatusMessage is logged as the
            ' reason and the run fails.
            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' The branches below read gStatusCode and gStatusMessage after this call: "-1" is a
            ' hard failure, "0" leads to parsing and writing, and any other code is treated as a
            ' status reported by QuickBooks.
            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then
                ' The response is saved for tracing before it is parsed, so the saved copy
                ' reflects what the parser received.
                TracePopulateSave(TableNameQB, "")
                'Walk the xml file and process records
                WalkReceivePaymentToDepositQueryRs()
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord is the list size after parsing. Ret nodes that failed to parse were
                ' never added, so they are not counted here and are never written.
                gtotalRecord = receivePaymenttoDepositList.Count
                gRecordSent = 0

                'gTableHasRecords would be 2 time consumming. gAppendData can be either blank or del at this point
                If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                    ' Reached only when all three parts of the condition hold: gAppendData is
                    ' "del", tables are built from scratch and the table is known to have no
                    ' records. In every other case the existing table is kept and
                    ' DeleteRecordFromDB is called on it instead.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                Else
                    DeleteRecordFromDB(TableNameDB, True)
                End If

                ' The connection is opened only after the table has been prepared and before any
                ' record is written. If it fails, CancelEvent is raised and nothing is written.
                If OpenDatabaseConnection() = False Then
                    glog.LogEntry(gError, "Error Populating ReceivePaymentToDeposit Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Returns True whatever the per-record outcome, because the writers only log
                ' failed records and pass them to NewError; the counters gRowsAdded and
                ' gRowsUpdated show how many rows went through.
                SendResponseToDatabase()
                Return True
            Else
                ' An exact string match. Any other wording, including the same text with a prefix,
                ' falls to the warning branch. Both branches return True, so an empty table does
                ' not count as a failed Populate.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    'This is ok..
                    glog.LogEntry(gInfo, "ReceivePaymentToDeposit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gWarning, "Could not populate ReceivePaymentToDeposit Table. " & gStatusMessage, gMyName, False)
                End If
                Return True

            End If
        Catch ex As Exception
            ' An exception from any step is logged, recorded with NewError and turned into False;
            ' it is not rethrown to the caller.
            glog.LogEntry(gError, "Error Populating ReceivePaymentToDeposit  Table. " & ex.Message(), gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message(), "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental run: optionally handles deleted transactions, sends the refresh query, then
    ''' parses and writes. Unlike Populate it neither prepares the table nor opens a connection, so
    ''' the table must exist and the writer's connection must already be open. Every non-zero status
    ''' returns False, including the two no-match messages.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        'AppendData can be either blank or del at this point

        Try
            glog.LogEntry(gInfo, "Refreshing ReceivePaymentToDeposit Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ReceivePaymentToDeposit Table.")
            ' Same reset as in Populate: counters and list are cleared so the refresh writes only
            ' what this query returns.
            gRecordSent = 0
            receivePaymenttoDepositList = New List(Of ReceivePaymentToDeposit)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted transactions are handled before the refresh query. HandlesDeletedTxnFromQB
            ' catches its own exceptions, so a failure there does not stop the refresh.
            If gHandlesDeletedTxnFromQB Then
                HandlesDeletedTxnFromQB()
            End If
            ' The refresh request replaces the SendRequestToQB call used by Populate. The checks
            ' below expect the same globals to be set afterwards.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ReceivePaymentToDeposit)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' As in Populate: with no response text there is nothing to parse, and the stored
            ' status message is logged.
            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Status 0 takes the same parse-and-write path as Populate, but the table is not
            ' prepared first. Existing rows are found by the COUNT lookup and updated in place,
            ' new TxnIDs are inserted, and rows the query does not return are left as they are.
            If gStatusCode = "0" Then
                ' The refresh trace save takes only the table name, unlike the two-argument save
                ' in Populate.
                TraceRefreshSave(TableNameQB)
                'Walk the xml file and process records
                WalkReceivePaymentToDepositQueryRs()
                RaiseEvent StatusEvent("Sending records to database")

                ' Last cancel point before writing; after this the writers check gCancel once per
                ' record.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = receivePaymenttoDepositList.Count
                gRecordSent = 0


                ' Uses the same writers as Populate. No connection is opened here, so
                ' SendResponseToDatabase depends on the connection already being open.
                SendResponseToDatabase()
                Return True
            Else
                ' The first message is logged as meaning nothing has changed since the last run;
                ' the prefixed form is logged as it stands. Both are informational, yet every
                ' branch returns False, as does any other status.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "ReceivePaymentToDeposit table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                ElseIf gStatusMessage = "ReceivePaymentToDeposit table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                Else
                    ' Any other non-zero status is logged as an error, and the table is left
                    ' unchanged.
                    glog.LogEntry(gError, "Error Refreshing ReceivePaymentToDeposit table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ReceivePaymentToDeposit table. " & ex.Message(), gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message(), "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fetches the deleted transactions of this type. Two independent flags decide what happens
    ''' next: gDeleteDeletedRecordsFromDatabase removes the matching rows, and
    ''' gSendDeletedRecordsToDatabase records each deletion in the database. Both can apply in one
    ''' run, and both loops read the same gTxnDeletedRetList.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ReceivePaymentToDeposit)
            GetAttributesTxnDeleted()

            ' Only status 0 from GetAttributesTxnDeleted leads to any change; any other status
            ' leaves the tables untouched and writes no log entry.
            If gStatusCode = "0" Then
                ' Fills gTxnDeletedRetList, which both loops below read.
                WalkTxnDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' Created once, before the loop, and passed to both delete calls. A deletion
                    ' is logged only when the flag is True after both calls.
                    Dim OkToDelete As Boolean = True
                    For Each TxnDeletedRetObject As TxnDeletedRet In gTxnDeletedRetList
                        ' Each deleted TxnID is removed from this table first and then from the
                        ' shared transaction table, so the two tables are cleaned in the same
                        ' pass.
                        DeleteTxnRecordFromDB(TableNameDB, TxnDeletedRetObject.TxnID, OkToDelete)
                        'The Txn table is usefull to detect a delete such as an check in the check table that became a BillPayment
                        'from the billpayment table
                        DeleteTxnRecordFromDB("transaction", TxnDeletedRetObject.TxnID, OkToDelete)

                        If OkToDelete Then
                            ' The deleted transaction is logged under its own source name, which
                            ' keeps these entries apart from the table's normal log lines.
                            glog.LogEntry(gInfo, TxnDeletedRetObject.PrintData(), "TxnDeleted", False)
                        End If
                    Next
                End If

                ' Runs after the delete loop has finished, over the same list, and does not depend
                ' on whether the deletes took place.
                If gSendDeletedRecordsToDatabase Then
                    For Each TxnDeletedRetObject As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(TxnDeletedRetObject)
                    Next
                End If

            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so RefreshFromQB goes on to its own
            ' query.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ReceivePaymentToDeposit table. " & ex.Message(), gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message(), "")

        End Try

    End Sub

    ''' <summary>
    ''' Azure is written through the same path as SQLServer. Any other DbType matches no case
    ''' and writes nothing, without a log entry. Exceptions that reach this level are only logged,
    ''' and NewError is not called.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try

            ' Each writer walks the whole list and uses a global connection and command object for
            ' its backend (oConnAccess, oConnSQL, oConnMySQL or oConnOracle). None of them opens
            ' that connection itself.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ReceivePaymentToDeposit Response to database. " & ex.Message(), gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each record through OleDb as an upsert. A failure on one record is logged with its
    ''' TxnID and SQL text and passed to NewError, and the loop moves on, so one bad value does not
    ''' stop the batch.
    ''' </summary>
    Private Sub AccessPopulate()

        Dim getID As String = ""
        Dim sql As String = ""
        Dim SQLattrib As String = ""
        Dim SQLvals As String = ""
        ' Declared outside the loop and assigned only by the lookup, so when the lookup is skipped
        ' it keeps its last value. On the first record that value is 0, which sends the record to
        ' INSERT.
        Dim count As Object = 0

        For Each _ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try

                ' Cancel is checked once per record, so rows written before the cancel stay in the
                ' table when the loop returns.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                sql = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")

                ' The lookup runs when user data fields are supported, when gAppendData is blank
                ' or when the table already has rows. Otherwise, for example with "del" on an
                ' empty table, records are inserted without a lookup.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    getID = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(getID, oConnAccess)
                    ' If with two arguments turns a Nothing TxnID into an empty string, so the
                    ' parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_ReceivePaymentToDeposit.TxnID, ""))
                    count = commandAccess.ExecuteScalar()
                End If

                ' ExecuteScalar returns the COUNT as an Object, and the comparison converts it at
                ' run time. Any count above zero chooses UPDATE.
                If count > 0 Then

                    ' Example: a record with only TxnID, TxnLineID and Amount filled builds
                    ' "UPDATE receivepaymenttodeposit Set TxnLineID=@TxnLineID,Amount=@Amount
                    ' WHERE TxnID=@TxnID", and every other column in the row keeps its stored
                    ' value.
                    sql = "UPDATE receivepaymenttodeposit" & " Set "
                    ' The command is created without a connection. The connection, type and text
                    ' are set only after all parameters and the SQL have been built.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnLineID is always in the SET list, written as DBNull when empty. That
                        ' gives the statement a first column without a leading comma, so every
                        ' later column can add its own comma, and it also clears a stored line ID
                        ' that QuickBooks no longer returns.
                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                        Else
                            .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        End If
                        sql += "TxnLineID=@TxnLineID"

                        ' Every optional column follows the same rule: it is added to SET and to
                        ' the parameters only when non-empty, so a blank value never overwrites
                        ' data already in the row.
                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            sql += ",TxnType=@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            sql += ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            sql += ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        ' Dates and numbers arrive as XML text and are converted with Convert,
                        ' which uses the current culture. Text that does not parse throws, and the
                        ' per-record catch logs it and skips that record.
                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            sql += ",TxnDate=@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            sql += ",RefNumber=@RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            sql += ",Amount=@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            sql += ",ExchangeRate=@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            sql += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' OleDb binds parameters by position, not by name, so they are added in
                        ' the same order as their placeholders appear: TxnLineID, then the
                        ' optional SET columns, and TxnID last to match the WHERE clause. A new
                        ' column must be added to both lists at the same point.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            sql += " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' The counters grow only after ExecuteNonQuery returns, so a statement that
                    ' fails is not counted.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' The column list and the value list are built in step, one entry each per
                    ' non-empty field, and the parameters are added in the same order for OleDb's
                    ' positional binding.
                    SQLattrib = ""
                    SQLvals = ""

                    sql = "INSERT INTO receivepaymenttodeposit" & " ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma; every later
                        ' column carries its own comma, so the lists start correctly when TxnID is
                        ' filled.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            SQLattrib += "TxnID"
                            SQLvals += "@TxnID"
                        End If

                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                            SQLattrib += ",TxnLineID"
                            SQLvals += ",@TxnLineID"
                        End If

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            SQLattrib += ",TxnType"
                            SQLvals += ",@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            SQLattrib += ",CustomerRef_ListID"
                            SQLvals += ",@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            SQLattrib += ",CustomerRef_FullName"
                            SQLvals += ",@CustomerRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            SQLattrib += ",TxnDate"
                            SQLvals += ",@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            SQLattrib += ",RefNumber"
                            SQLvals += ",@RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            SQLattrib += ",Amount"
                            SQLvals += ",@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            SQLattrib += ",CurrencyRef_ListID"
                            SQLvals += ",@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            SQLattrib += ",CurrencyRef_FullName"
                            SQLvals += ",@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            SQLattrib += ",ExchangeRate"
                            SQLvals += ",@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            SQLattrib += ",AmountInHomeCurrency"
                            SQLvals += ",@AmountInHomeCurrency"
                        End If

                        ' Example: with TxnID and Amount filled this gives "INSERT INTO
                        ' receivepaymenttodeposit ( TxnID,Amount ) VALUES ( @TxnID,@Amount )". Any
                        ' column left out is filled by the table's default.
                        sql = sql & SQLattrib & " ) VALUES ( " & SQLvals & " )"


                        .Connection = oConnAccess
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the insert succeeds, in parallel with gRowsUpdated in the
                    ' update branch.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The log includes the SQL built so far. Because sql is reset at the start of each
                ' record, the text belongs to the failing record, and it is empty when the failure
                ' came from the COUNT lookup.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _ReceivePaymentToDeposit.TxnID & ". " & sql & " " & ex.Message(), gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message(), "")

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same upsert as AccessPopulate, over oConnSQL, and also used for Azure. SqlClient binds @
    ''' parameters by name, so here the order of the Add calls does not decide which value fills
    ''' which placeholder.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim getID As String = ""
        Dim sql As String = ""
        Dim SQLattrib As String = ""
        Dim SQLvals As String = ""
        Dim count As Object = 0

        For Each _ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList

            Try

                ' Per-record cancel check, as in AccessPopulate; rows already sent are kept.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                sql = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")

                ' Same three-way condition as the other writers; when it is false, count keeps its
                ' earlier value and the record goes by that value.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    getID = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(getID, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_ReceivePaymentToDeposit.TxnID, ""))
                    ' COUNT(*) comes back from SqlClient as a boxed integer, compared with zero
                    ' below.
                    count = commandSQL.ExecuteScalar()
                End If

                If count > 0 Then

                    ' The SET list starts with TxnLineID and adds only non-empty fields, so empty
                    ' QuickBooks values leave the stored columns unchanged.
                    sql = "UPDATE receivepaymenttodeposit" & " Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                        Else
                            ' Convert.DBNull makes SqlClient send SQL NULL. A parameter whose
                            ' value is Nothing would not be sent at all, and the statement would
                            ' then fail for a missing parameter.
                            .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        End If
                        sql += "TxnLineID=@TxnLineID"

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            sql += ",TxnType=@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            sql += ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            sql += ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        ' A TxnDate that cannot be parsed in the current culture throws here,
                        ' before anything is executed, and only this record is skipped.
                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            sql += ",TxnDate=@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            sql += ",RefNumber=@RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            sql += ",Amount=@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            sql += ",ExchangeRate=@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            sql += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' TxnID supplies the WHERE value; with name binding it can be added at any
                        ' point, but it is kept last to match the other writers.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            sql += " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    ' Executes on oConnSQL, which the command was given after it was built.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' The value lists are cleared for each record, because they are declared
                    ' outside the loop and would otherwise gather columns from earlier records.
                    SQLattrib = ""
                    SQLvals = ""

                    sql = "INSERT INTO receivepaymenttodeposit" & " ( "

                    commandSQL = New System.Data.SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' As in the Access writer, TxnID opens the column list without a comma,
                        ' and every later column adds its own.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            SQLattrib += "TxnID"
                            SQLvals += "@TxnID"
                        End If

                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                            SQLattrib += ",TxnLineID"
                            SQLvals += ",@TxnLineID"
                        End If

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            SQLattrib += ",TxnType"
                            SQLvals += ",@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            SQLattrib += ",CustomerRef_ListID"
                            SQLvals += ",@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            SQLattrib += ",CustomerRef_FullName"
                            SQLvals += ",@CustomerRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            SQLattrib += ",TxnDate"
                            SQLvals += ",@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            SQLattrib += ",RefNumber"
                            SQLvals += ",@RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            SQLattrib += ",Amount"
                            SQLvals += ",@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            SQLattrib += ",CurrencyRef_ListID"
                            SQLvals += ",@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            SQLattrib += ",CurrencyRef_FullName"
                            SQLvals += ",@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            SQLattrib += ",ExchangeRate"
                            SQLvals += ",@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            SQLattrib += ",AmountInHomeCurrency"
                            SQLvals += ",@AmountInHomeCurrency"
                        End If

                        ' Same statement shape as in Access, with @ placeholders matched by name.
                        sql = sql & SQLattrib & " ) VALUES ( " & SQLvals & " )"


                        .Connection = oConnSQL
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Failures are handled per record as in AccessPopulate; the message text and the
                ' NewError label name the backend.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _ReceivePaymentToDeposit.TxnID & ". " & sql & " " & ex.Message(), gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message(), "")

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same upsert over oConnMySQL with MySqlCommand. The @ placeholders and AddWithValue match the
    ''' SQL Server writer, and MySQL Connector/NET binds them by name.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim getID As String = ""
        Dim sql As String = ""
        Dim SQLattrib As String = ""
        Dim SQLvals As String = ""
        Dim count As Object = 0

        For Each _ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                sql = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")

                ' Lookup condition identical to the other writers, so the choice between UPDATE
                ' and INSERT is the same on every backend.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    getID = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(getID, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_ReceivePaymentToDeposit.TxnID, ""))
                    ' The COUNT comes back boxed from MySQL and is compared with zero below.
                    count = commandMySQL.ExecuteScalar()
                End If

                If count > 0 Then

                    ' Example: a record with TxnID, TxnLineID empty and RefNumber filled builds
                    ' "UPDATE receivepaymenttodeposit Set
                    ' TxnLineID=@TxnLineID,RefNumber=@RefNumber WHERE TxnID=@TxnID", with
                    ' TxnLineID sent as NULL.
                    sql = "UPDATE receivepaymenttodeposit" & " Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                        Else
                            ' DBNull stores NULL in TxnLineID when QuickBooks returned no line ID
                            ' for the record.
                            .Parameters.AddWithValue("@TxnLineID", Convert.DBNull)
                        End If
                        sql += "TxnLineID=@TxnLineID"

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            sql += ",TxnType=@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            sql += ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            sql += ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            sql += ",TxnDate=@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            sql += ",RefNumber=@RefNumber"
                        End If

                        ' Amount is converted with Convert.ToDecimal in the current culture; text
                        ' that does not parse throws here, and the catch skips the record.
                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            sql += ",Amount=@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            sql += ",ExchangeRate=@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            sql += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' The WHERE clause is added last, after every SET column.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            sql += " WHERE TxnID=@TxnID"
                        End If


                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    ' The command is disposed after each statement and a new one is created for
                    ' the next record.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    SQLattrib = ""
                    SQLvals = ""

                    ' The INSERT is built the same way as in the other writers, with its column
                    ' and value lists kept in step.
                    sql = "INSERT INTO receivepaymenttodeposit" & " ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _ReceivePaymentToDeposit.TxnID)
                            SQLattrib += "TxnID"
                            SQLvals += "@TxnID"
                        End If

                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _ReceivePaymentToDeposit.TxnLineID)
                            SQLattrib += ",TxnLineID"
                            SQLvals += ",@TxnLineID"
                        End If

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _ReceivePaymentToDeposit.TxnType)
                            SQLattrib += ",TxnType"
                            SQLvals += ",@TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID)
                            SQLattrib += ",CustomerRef_ListID"
                            SQLvals += ",@CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName)
                            SQLattrib += ",CustomerRef_FullName"
                            SQLvals += ",@CustomerRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate))
                            SQLattrib += ",TxnDate"
                            SQLvals += ",@TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _ReceivePaymentToDeposit.RefNumber)
                            SQLattrib += ",RefNumber"
                            SQLvals += ",@RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount))
                            SQLattrib += ",Amount"
                            SQLvals += ",@Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID)
                            SQLattrib += ",CurrencyRef_ListID"
                            SQLvals += ",@CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName)
                            SQLattrib += ",CurrencyRef_FullName"
                            SQLvals += ",@CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate))
                            SQLattrib += ",ExchangeRate"
                            SQLvals += ",@ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency))
                            SQLattrib += ",AmountInHomeCurrency"
                            SQLvals += ",@AmountInHomeCurrency"
                        End If

                        ' Example: TxnID, TxnType and TxnDate filled gives "INSERT INTO
                        ' receivepaymenttodeposit ( TxnID,TxnType,TxnDate ) VALUES (
                        ' @TxnID,@TxnType,@TxnDate )".
                        sql = sql & SQLattrib & " ) VALUES ( " & SQLvals & " )"


                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Per-record failure: logged with the TxnID and the SQL built so far, recorded
                ' with NewError, and the loop continues.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _ReceivePaymentToDeposit.TxnID & ". " & sql & " " & ex.Message(), gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message(), "")

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Oracle variant: placeholders use a colon prefix, and each OracleParameter is named without
    ''' the colon. ODP.NET binds by position unless BindByName is set, which this code never does,
    ''' so as with Access the Add order must follow the placeholder order exactly.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim getID As String = ""
        Dim sql As String = ""
        Dim SQLattrib As String = ""
        Dim SQLvals As String = ""
        Dim count As Object = 0

        For Each _ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList

            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                sql = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")

                ' Same lookup condition as the other writers; only the placeholder syntax differs.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    getID = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(getID, oConnOracle)
                    ' One positional parameter fills :TxnID, and a Nothing TxnID is sent as an
                    ' empty string.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(_ReceivePaymentToDeposit.TxnID, "")))
                    count = commandOracle.ExecuteScalar()
                End If

                If count > 0 Then

                    ' The same SET-list rules as the other writers, written with colon
                    ' placeholders.
                    sql = "UPDATE receivepaymenttodeposit" & " Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' Because binding is positional, TxnLineID must stay the first parameter
                        ' here, matching its first place in the SET list.
                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", _ReceivePaymentToDeposit.TxnLineID))
                        Else
                            ' DBNull sends NULL for TxnLineID, so a missing line ID clears the
                            ' stored one.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", Convert.DBNull))
                        End If
                        sql += "TxnLineID=:TxnLineID"

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", _ReceivePaymentToDeposit.TxnType))
                            sql += ",TxnType=:TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID))
                            sql += ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName))
                            sql += ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        ' The converted DateTime is passed as the parameter value, and the
                        ' provider infers the Oracle type from it.
                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate)))
                            sql += ",TxnDate=:TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", _ReceivePaymentToDeposit.RefNumber))
                            sql += ",RefNumber=:RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount)))
                            sql += ",Amount=:Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID))
                            sql += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName))
                            sql += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate)))
                            sql += ",ExchangeRate=:ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency)))
                            sql += ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If

                        ' TxnID is added after every SET parameter, matching its last place in the
                        ' WHERE clause; a new SET column has to be inserted before this point, or
                        ' the values would bind to the wrong placeholders.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _ReceivePaymentToDeposit.TxnID))
                            sql += " WHERE TxnID=:TxnID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    ' Counted as updated only after the statement succeeds.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    SQLattrib = ""
                    SQLvals = ""

                    ' For the INSERT, the parameter order has to match the column list, which has
                    ' to match the VALUES list, since all three are built in the same pass.
                    sql = "INSERT INTO receivepaymenttodeposit" & " ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID opens both lists without a comma and is the first positional
                        ' parameter.
                        If _ReceivePaymentToDeposit.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _ReceivePaymentToDeposit.TxnID))
                            SQLattrib += "TxnID"
                            SQLvals += ":TxnID"
                        End If

                        If _ReceivePaymentToDeposit.TxnLineID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", _ReceivePaymentToDeposit.TxnLineID))
                            SQLattrib += ",TxnLineID"
                            SQLvals += ",:TxnLineID"
                        End If

                        If _ReceivePaymentToDeposit.TxnType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", _ReceivePaymentToDeposit.TxnType))
                            SQLattrib += ",TxnType"
                            SQLvals += ",:TxnType"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", _ReceivePaymentToDeposit.CustomerRef_ListID))
                            SQLattrib += ",CustomerRef_ListID"
                            SQLvals += ",:CustomerRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", _ReceivePaymentToDeposit.CustomerRef_FullName))
                            SQLattrib += ",CustomerRef_FullName"
                            SQLvals += ",:CustomerRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(_ReceivePaymentToDeposit.TxnDate)))
                            SQLattrib += ",TxnDate"
                            SQLvals += ",:TxnDate"
                        End If

                        If _ReceivePaymentToDeposit.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", _ReceivePaymentToDeposit.RefNumber))
                            SQLattrib += ",RefNumber"
                            SQLvals += ",:RefNumber"
                        End If

                        If _ReceivePaymentToDeposit.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(_ReceivePaymentToDeposit.Amount)))
                            SQLattrib += ",Amount"
                            SQLvals += ",:Amount"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", _ReceivePaymentToDeposit.CurrencyRef_ListID))
                            SQLattrib += ",CurrencyRef_ListID"
                            SQLvals += ",:CurrencyRef_ListID"
                        End If

                        If _ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", _ReceivePaymentToDeposit.CurrencyRef_FullName))
                            SQLattrib += ",CurrencyRef_FullName"
                            SQLvals += ",:CurrencyRef_FullName"
                        End If

                        If _ReceivePaymentToDeposit.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(_ReceivePaymentToDeposit.ExchangeRate)))
                            SQLattrib += ",ExchangeRate"
                            SQLvals += ",:ExchangeRate"
                        End If

                        If _ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(_ReceivePaymentToDeposit.AmountInHomeCurrency)))
                            SQLattrib += ",AmountInHomeCurrency"
                            SQLvals += ",:AmountInHomeCurrency"
                        End If

                        ' Example: TxnID and ExchangeRate filled gives "INSERT INTO
                        ' receivepaymenttodeposit ( TxnID,ExchangeRate ) VALUES (
                        ' :TxnID,:ExchangeRate )", and the two parameters bind in that order.
                        sql = sql & SQLattrib & " ) VALUES ( " & SQLvals & " )"


                        .Connection = oConnOracle
                        .CommandType = CommandType.Text

                        .CommandText = sql
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' Logged with the TxnID and the partial SQL, as in the other writers, then
                ' recorded with NewError; the next record is still tried.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _ReceivePaymentToDeposit.TxnID & ". " & sql & " " & ex.Message(), gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message(), "")

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Parses gResponse into records. Only the first ReceivePaymentToDepositQueryRs element is
    ''' checked and stored in gResponseNode. The XPath "//ReceivePaymentToDepositRet" starts at the
    ''' document root whatever the context node is, so every such element in the whole response is
    ''' processed.
    ''' </summary>
    Private Sub WalkReceivePaymentToDepositQueryRs()
        Try
            Dim XMLdoc As New XmlDocument
            ' A response that is not well-formed XML throws here; the catch below logs it, and the
            ' list stays empty, so the writers then have nothing to write.
            XMLdoc.LoadXml(gResponse)

            Dim nodes As XmlNodeList
            nodes = XMLdoc.GetElementsByTagName("ReceivePaymentToDepositQueryRs")

            If nodes.Count > 0 Then

                gResponseNode = nodes.Item(0)

                ' gStatusCode must hold an integer here. Non-numeric text throws, and the catch
                ' leaves no records parsed; callers reach this method only with status "0".
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    Dim childlist As XmlNodeList
                    childlist = gResponseNode.SelectNodes("//ReceivePaymentToDepositRet")
                    For i As Integer = 0 To childlist.Count - 1
                        Dim n As XmlNode = childlist.Item(i)
                        ' Each Ret node adds at most one record. A node that fails is dropped
                        ' inside WalkReceivePaymentToDepositRet, and the loop goes on to the next
                        ' one.
                        WalkReceivePaymentToDepositRet(n)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors here end parsing for the whole response. The callers still write whatever the
            ' list already holds.
            glog.LogEntry(gError, "Error Parsing ReceivePaymentToDeposit Table." & ex.Message(), gMyName, False)
            NewError(TableNameQB, "WalkReceivePaymentToDepositQueryRs", ex.Message(), "")
        End Try
    End Sub
    ''' <summary>
    ''' Maps one ReceivePaymentToDepositRet element to a record. Each child is optional and copied
    ''' as its InnerText string. An absent element leaves the property unset, and since VB string
    ''' comparison treats Nothing as equal to "", the writers skip it just like an empty value.
    ''' </summary>
    Private Sub WalkReceivePaymentToDepositRet(ReceivePaymentToDepositRet As XmlNode)
        Try
            ' A Nothing node adds no record and raises no error.
            If ReceivePaymentToDepositRet Is Nothing Then
                Return
            End If

            ' The record is built in full before it is added, so a failure partway through leaves
            ' nothing from this node in the list.
            Dim _ReceivePaymentToDeposit As New ReceivePaymentToDeposit

            With _ReceivePaymentToDeposit
                'TxnID
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./TxnID") Is Nothing) Then
                    .TxnID = ReceivePaymentToDepositRet.SelectSingleNode("./TxnID").InnerText
                End If
                'TxnLineID
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./TxnLineID") Is Nothing) Then
                    .TxnLineID = ReceivePaymentToDepositRet.SelectSingleNode("./TxnLineID").InnerText
                End If
                'TxnType
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./TxnType") Is Nothing) Then
                    .TxnType = ReceivePaymentToDepositRet.SelectSingleNode("./TxnType").InnerText
                End If
                'CustomerRef_ListID
                'CustomerRef_FullName
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef") Is Nothing) Then
                    If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing) Then
                        .CustomerRef_ListID = ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If

                    If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing) Then
                        .CustomerRef_FullName = ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                'TxnDate
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./TxnDate") Is Nothing) Then
                    ' TxnDate stays as text here; it is converted to DateTime only by the writers,
                    ' so a bad date fails at write time, not at parse time.
                    .TxnDate = ReceivePaymentToDepositRet.SelectSingleNode("./TxnDate").InnerText
                End If
                'RefNumber
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./RefNumber") Is Nothing) Then
                    .RefNumber = ReceivePaymentToDepositRet.SelectSingleNode("./RefNumber").InnerText
                End If
                'Amount
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./Amount") Is Nothing) Then
                    ' Amount, ExchangeRate and AmountInHomeCurrency are also kept as text and
                    ' converted with Convert.ToDecimal only when written.
                    .Amount = ReceivePaymentToDepositRet.SelectSingleNode("./Amount").InnerText
                End If
                'CurrencyRef_ListID
                'CurrencyRef_FullName
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef") Is Nothing) Then
                    If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing) Then
                        .CurrencyRef_ListID = ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If

                    If Not (ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing) Then
                        .CurrencyRef_FullName = ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                'ExchangeRate
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./ExchangeRate") Is Nothing) Then
                    .ExchangeRate = ReceivePaymentToDepositRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                'AmountInHomeCurrency
                If Not (ReceivePaymentToDepositRet.SelectSingleNode("./AmountInHomeCurrency") Is Nothing) Then
                    .AmountInHomeCurrency = ReceivePaymentToDepositRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                End If

            End With

            ' Only a fully mapped record reaches the list; its position follows the order of the
            ' Ret nodes in the response.
            receivePaymenttoDepositList.Add(_ReceivePaymentToDeposit)

        Catch ex As Exception
            ' Logged under a fixed source name rather than gMyName, then recorded with NewError.
            ' The record is not added, and parsing goes on with the next node.
            glog.LogEntry(gError, ex.Message(), "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkReceivePaymentToDepositRet", ex.Message(), "")
        End Try
    End Sub

End Class
