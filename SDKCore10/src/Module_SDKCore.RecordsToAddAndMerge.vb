' Finds rows flagged by their Operation column ('add', 'update', 'merge' or 'refresh') and returns
' an open data reader from whichever engine gDatabaseSchema.DbType names. Each public function
' only switches on that type and forwards to a private function for one provider, and SQL Server
' and Azure share the SqlClient path. The private functions share module-level state: each one
' clears and then reassigns its provider's dataReader field, replaces its command field, and runs
' on an oConn connection it never opens itself. On failure they log through glog and NewError,
' clear gConnectionOpen when the message mentions a connection, and return Nothing. The caller
' must read and close the returned reader before running another command on the same connection.
Option Strict Off
Option Explicit On

Imports Enumerations
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Module Module_SDKCore

    'SQL Database

    'Access DataBase

    'MySQL components

    'Oracle components

#Region "Refresh"

    ''' <summary>
    ''' Returns a MySQL reader over every column of the rows in the named table whose Operation is
    ''' 'refresh'. The table name goes into the SQL text exactly as passed, so "check" gives SELECT
    ''' * FROM `check` WHERE Operation = 'refresh' and "Items" gives SELECT * FROM Items WHERE
    ''' Operation = 'refresh'.
    ''' </summary>
    Private Function GetRecordToRefreshByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim sTableName As String = ""

            ' set the managed provider data reader object to nothing
            dataReaderMySql = Nothing
            Dim strOperation As String = "refresh"
            ' Only these three names get backticks. Every other name is inserted unquoted, so it
            ' must already be a valid identifier in the connected schema.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "`" & _tableNameDB & "`"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' commandMySQL is replaced on each call and bound to the shared oConnMySQL, which must
            ' already be open. MySQL Connector allows one open reader per connection, so a reader
            ' left open by an earlier call in this module makes ExecuteReader throw.
            commandMySQL = New MySqlCommand(sql, oConnMySQL)

            ' execute the command 
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch exp As Exception
            ' dataReaderMySql was cleared before anything here can throw, and it is assigned only
            ' after ExecuteReader succeeds. The value returned from this handler is therefore
            ' always Nothing.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". GetRecordToRefreshByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetRecordToRefreshByTableNameMySql", exp.Message, "")
            ' String.Contains is an ordinal, case-sensitive test. Only messages containing
            ' "Connection" with that exact capitalisation clear gConnectionOpen, and every other
            ' failure leaves the flag as it was.
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
#End Region


#Region "SelectCountRecordsToUpdateByTableName"
    ''' <summary>
    ''' Returns a reader whose single row holds the number of rows marked 'update' in the named
    ''' table. No return type is declared, so under Option Strict Off the result is Object and the
    ''' caller must cast it to the provider's reader or use late binding. An unrecognised DbType
    ''' returns Nothing, the same value a failed query gives, so callers cannot tell the two cases
    ''' apart.
    ''' </summary>
    Public Function SelectCountRecordsToUpdateByTableName(_tableNameDB As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return SelectCountRecordsToUpdateByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLServer
                    Return SelectCountRecordsToUpdateByTableNameSql(_tableNameDB)
                ' Azure uses the same SqlClient path as SQL Server.
                Case DatabaseType.Azure
                    Return SelectCountRecordsToUpdateByTableNameSql(_tableNameDB)
                Case DatabaseType.MySQL
                    Return SelectCountRecordsToUpdateByTableNameMySql(_tableNameDB)
                Case DatabaseType.Oracle
                    Return SelectCountRecordsToUpdateByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            ' The provider functions catch their own errors. This handler therefore sees failures
            ' of the switch itself, for example gDatabaseSchema being Nothing.
            glog.LogEntry(gError, ex.Message & ". Method: SelectCountRecordsToUpdateByTableName", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToUpdateByTableName", ex.Message, "")
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' SqlClient variant of the 'update' count, used for both SQL Server and Azure. The reader
    ''' holds one row with one unnamed column, so the caller must call Read before taking the value
    ''' by ordinal 0.
    ''' </summary>
    Private Function SelectCountRecordsToUpdateByTableNameSql(_tableNameDB As String) As SqlDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderSql = Nothing
            ' Square brackets are SQL Server's identifier quoting. "transaction" becomes SELECT
            ' COUNT(*) FROM [transaction] WHERE Operation = 'update'.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            ' The operation value is written straight into the literal here rather than held in a
            ' variable, but the resulting text matches the other count queries.
            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = 'update'"


            ' By default SqlClient allows one open reader per connection. A reader still open from
            ' another function in this module therefore blocks this one, unless the connection
            ' string enables multiple active result sets.
            commandSQL = New SqlCommand(sql, oConnSQL)

            ' execute the command 
            dataReaderSql = commandSQL.ExecuteReader()

            Return dataReaderSql
        Catch exp As Exception

            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToUpdateByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToUpdateByTableNameSql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' OleDb variant for Access. Access SQL also quotes identifiers with square brackets, so the
    ''' statement text is identical to the SqlClient version for the same table name.
    ''' </summary>
    Private Function SelectCountRecordsToUpdateByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderAccess = Nothing
            Dim strOperation As String = "update"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' Runs on the shared oConnAccess and replaces commandAccess, so any earlier command
            ' object held only by that field is no longer referenced here.
            commandAccess = New OleDbCommand(sql, oConnAccess)

            ' execute the command 
            dataReaderAccess = commandAccess.ExecuteReader()

            Return dataReaderAccess
        Catch exp As Exception
            ' The table name is logged as passed in, before bracket quoting, which makes the log
            ' line match the caller's argument.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToUpdateByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToUpdateByTableNameAccess", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle variant. Here "check" is renamed to the table checks instead of being quoted, while
    ''' "transaction" and "currency" pass through unchanged. For example, "transaction" gives SELECT
    ''' COUNT(*) FROM transaction WHERE Operation = 'update'.
    ''' </summary>
    Private Function SelectCountRecordsToUpdateByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderOracle = Nothing
            Dim strOperation As String = "update"
            If _tableNameDB = "check" Then
                sTableName = "checks"
            Else
                ' Oracle folds unquoted identifiers to upper case, so the table must exist under
                ' the upper-case form of this name, e.g. ITEMS for "items".
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' oConnOracle must already be open. The reader returned from ExecuteReader keeps that
            ' connection in use until the caller closes it.
            commandOracle = New OracleCommand(sql, oConnOracle)

            ' execute the command 
            dataReaderOracle = commandOracle.ExecuteReader()

            Return dataReaderOracle
        Catch exp As Exception
            ' This handler mirrors the other providers: it logs the unmodified table name, records
            ' the error through NewError, and returns the cleared field.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToUpdateByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToUpdateByTableNameOracle", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try


    End Function
    ''' <summary>
    ''' MySQL variant of the 'update' count, with the same backtick rule as the refresh query. MySQL
    ''' returns COUNT(*) as a 64-bit integer, so callers should convert the value rather than read
    ''' it as a 32-bit int.
    ''' </summary>
    Private Function SelectCountRecordsToUpdateByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim sTableName As String = ""

            ' set the managed provider data reader object to nothing
            dataReaderMySql = Nothing
            Dim strOperation As String = "update"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "`" & _tableNameDB & "`"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' Shares commandMySQL and oConnMySQL with every other MySQL function in this module.
            ' The refresh, count and add readers cannot be open at the same time on this
            ' connection.
            commandMySQL = New MySqlCommand(sql, oConnMySQL)

            ' execute the command 
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToUpdateByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToUpdateByTableNameMySql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
#End Region

#Region "GetDataRecordsToMergeToQB"
    ''' <summary>
    ''' Returns a reader over every row of the fixed table ListMerge whose Operation is 'merge'. No
    ''' table name is taken, so all four providers run the same text: SELECT * FROM ListMerge WHERE
    ''' Operation = 'merge'. An unknown DbType or a failed query returns Nothing.
    ''' </summary>
    Public Function GetDataRecordsToMergeToQB()
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsToMergeToQBAccess()
                Case DatabaseType.SQLServer
                    Return GetDataRecordsToMergeToQBSql()
                Case DatabaseType.Azure
                    Return GetDataRecordsToMergeToQBSql()
                Case DatabaseType.MySQL
                    Return GetDataRecordsToMergeToQBMySql()
                Case DatabaseType.Oracle
                    Return GetDataRecordsToMergeToQBOracle()
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            ' The provider functions handle their own query errors, so this handler only logs
            ' failures of the switch, such as a missing schema object.
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsToMergeToQB", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToMergeToQB", ex.Message, "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' SqlClient variant, shared by SQL Server and Azure. ListMerge needs no quoting, so none of
    ''' the reserved-name handling used elsewhere applies.
    ''' </summary>
    Private Function GetDataRecordsToMergeToQBSql() As SqlDataReader
        Try

            Dim sTableName As String
            sTableName = "ListMerge"
            ' set the managed provider data reader object to nothing
            dataReaderSql = Nothing

            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = 'merge'"

            commandSQL = New SqlCommand(sql, oConnSQL)

            ' execute the command 
            dataReaderSql = commandSQL.ExecuteReader()

            Return dataReaderSql
        Catch exp As Exception
            ' The log text names ListMerge directly because the table is fixed, not passed in.
            glog.LogEntry(gError, "Error getting record from Database. Table: ListMerge. Error: " & exp.Message & ". GetDataRecordsToMergeToQBSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToMergeToQBSql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try

    End Function
    ''' <summary>
    ''' OleDb variant for Access. It reads the same ListMerge rows through oConnAccess and leaves
    ''' the reader in dataReaderAccess as well as returning it.
    ''' </summary>
    Private Function GetDataRecordsToMergeToQBAccess() As OleDbDataReader
        Try

            Dim sTableName As String
            sTableName = "ListMerge"
            ' set the managed provider data reader object to nothing
            dataReaderAccess = Nothing
            Dim strOperation As String = "merge"

            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"

            commandAccess = New OleDbCommand(sql, oConnAccess)

            ' execute the command 
            dataReaderAccess = commandAccess.ExecuteReader()

            Return dataReaderAccess
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: ListMerge. Error: " & exp.Message & ". GetDataRecordsToMergeToQBAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToMergeToQBAccess", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle variant. The unquoted ListMerge resolves to LISTMERGE in Oracle's catalogue.
    ''' </summary>
    Private Function GetDataRecordsToMergeToQBOracle() As OracleDataReader
        Try
            Dim sTableName As String
            sTableName = "ListMerge"
            ' set the managed provider data reader object to nothing
            dataReaderOracle = Nothing
            Dim strOperation As String = "merge"

            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"

            ' A new OracleCommand replaces commandOracle on each call, and the returned reader
            ' ties up oConnOracle until it is closed.
            commandOracle = New OracleCommand(sql, oConnOracle)

            ' execute the command 
            dataReaderOracle = commandOracle.ExecuteReader()

            Return dataReaderOracle
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: ListMerge. Error: " & exp.Message & ". GetDataRecordsToMergeToQBOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToMergeToQBOracle", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' MySQL variant. Table-name case sensitivity in MySQL depends on the server's
    ''' lower_case_table_names setting, so ListMerge may need to match the stored name exactly.
    ''' </summary>
    Private Function GetDataRecordsToMergeToQBMySql() As MySqlDataReader
        Try

            Dim sTableName As String
            sTableName = "ListMerge"
            ' The reset happens before the query runs, so a failure at any later step leaves
            ' Nothing in dataReaderMySql for the return in the handler.
            dataReaderMySql = Nothing

            Dim strOperation As String = "merge"

            Dim sql As String

            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"

            commandMySQL = New MySqlCommand(sql, oConnMySQL)

            ' execute the command 
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: ListMerge. Error: " & exp.Message & ". GetDataRecordsToMergeToQBMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToMergeToQBMySql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
#End Region

#Region "GetDataRecordsToAddByTableName"
    ''' <summary>
    ''' Returns a reader over every column of the rows in the named table whose Operation is 'add',
    ''' choosing the provider from gDatabaseSchema.DbType. Azure reuses the SqlClient function, and
    ''' an unrecognised type returns Nothing.
    ''' </summary>
    Public Function GetDataRecordsToAddByTableName(_tableNameDB As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsToAddByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLServer
                    Return GetDataRecordsToAddByTableNameSql(_tableNameDB)
                Case DatabaseType.Azure
                    Return GetDataRecordsToAddByTableNameSql(_tableNameDB)
                Case DatabaseType.MySQL
                    Return GetDataRecordsToAddByTableNameMySql(_tableNameDB)
                Case DatabaseType.Oracle
                    Return GetDataRecordsToAddByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            ' The log entry labels this method GetDataRecordsByTableName, while NewError records
            ' GetDataRecordsToAddByTableName, so searches in the two error records need different
            ' names.
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' SqlClient 'add' query for SQL Server and Azure. SELECT * returns columns in table order, so
    ''' callers that read by ordinal depend on the table's current layout.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameSql(_tableNameDB As String) As SqlDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderSql = Nothing
            Dim strOperation As String = "add"
            ' Same quoting rule as the SQL Server count functions. "currency" becomes [currency],
            ' and a name such as "Customer" is used as given.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' oConnSQL must be open and free of another active reader unless multiple active
            ' result sets are enabled. Otherwise ExecuteReader throws and the handler below
            ' returns Nothing.
            commandSQL = New SqlCommand(sql, oConnSQL)

            ' execute the command 
            dataReaderSql = commandSQL.ExecuteReader()

            Return dataReaderSql
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". GetDataRecordsToAddByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameSql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' OleDb variant for Access. Its quoting and statement text match the SqlClient version, and
    ''' the reader stays in dataReaderAccess until the next call clears it.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderAccess = Nothing
            Dim strOperation As String = "add"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            commandAccess = New OleDbCommand(sql, oConnAccess)

            ' execute the command 
            dataReaderAccess = commandAccess.ExecuteReader()

            Return dataReaderAccess
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". GetDataRecordsToAddByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameAccess", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle 'add' query. As in the Oracle counts, only "check" is mapped, to checks, so "check"
    ''' gives SELECT * FROM checks WHERE Operation = 'add'.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderOracle = Nothing
            Dim strOperation As String = "add"
            If _tableNameDB = "check" Then
                sTableName = "checks"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' The command is bound to the shared oConnOracle. The caller must close the returned
            ' reader before issuing another Oracle query through this module.
            commandOracle = New OracleCommand(sql, oConnOracle)

            ' execute the command 
            dataReaderOracle = commandOracle.ExecuteReader()

            Return dataReaderOracle
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". GetDataRecordsToAddByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameOracle", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' MySQL 'add' query with backtick quoting for check, transaction and currency. "check" gives
    ''' SELECT * FROM `check` WHERE Operation = 'add'.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameMySql(_tableNameDB As String) As MySqlDataReader

        Try

            Dim sTableName As String = ""
            dataReaderMySql = Nothing
            Dim strOperation As String = "add"

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "`" & _tableNameDB & "`"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            sql = "SELECT * FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' Replaces commandMySQL and runs on oConnMySQL. A reader from any earlier MySQL
            ' function here must be closed first, or this call fails and returns Nothing.
            commandMySQL = New MySqlCommand(sql, oConnMySQL)

            ' execute the command 
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch exp As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". GetDataRecordsToAddByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameMySql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
#End Region

#Region "SelectCountRecordsToAddByTableName"
    ''' <summary>
    ''' Returns a reader whose single row holds the number of rows marked 'add' in the named table.
    ''' It is paired with GetDataRecordsToAddByTableName, which reads those same rows. Because the
    ''' two run as separate queries, the count can differ from the rows read later if the table
    ''' changes in between.
    ''' </summary>
    Public Function SelectCountRecordsToAddByTableName(_tableNameDB As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return SelectCountRecordsToAddByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLServer
                    Return SelectCountRecordsToAddByTableNameSql(_tableNameDB)
                Case DatabaseType.Azure
                    Return SelectCountRecordsToAddByTableNameSql(_tableNameDB)
                Case DatabaseType.MySQL
                    Return SelectCountRecordsToAddByTableNameMySql(_tableNameDB)
                Case DatabaseType.Oracle
                    Return SelectCountRecordsToAddByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            ' The log entry names this method SelectCountRecordsByTableName, while NewError uses
            ' the full name SelectCountRecordsToAddByTableName.
            glog.LogEntry(gError, ex.Message & ". Method: SelectCountRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToAddByTableName", ex.Message, "")
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' SqlClient 'add' count for SQL Server and Azure. The count is the only column, at ordinal 0,
    ''' and SQL Server types COUNT(*) as a 32-bit integer.
    ''' </summary>
    Private Function SelectCountRecordsToAddByTableNameSql(_tableNameDB As String) As SqlDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderSql = Nothing
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            ' The literal 'add' is inlined here, giving for "check" the text SELECT COUNT(*) FROM
            ' [check] WHERE Operation = 'add'.
            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = 'add'"


            commandSQL = New SqlCommand(sql, oConnSQL)

            ' execute the command 
            dataReaderSql = commandSQL.ExecuteReader()

            Return dataReaderSql
        Catch exp As Exception

            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToAddByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToAddByTableNameSql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' OleDb 'add' count for Access. It uses the same brackets and statement text as the SqlClient
    ''' version and returns a one-row reader through oConnAccess.
    ''' </summary>
    Private Function SelectCountRecordsToAddByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderAccess = Nothing
            Dim strOperation As String = "add"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "[" & _tableNameDB & "]"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            commandAccess = New OleDbCommand(sql, oConnAccess)

            ' execute the command 
            dataReaderAccess = commandAccess.ExecuteReader()

            Return dataReaderAccess
        Catch exp As Exception

            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToAddByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToAddByTableNameAccess", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle 'add' count. Only "check" is rewritten to checks, so the count is taken from the same
    ''' table that GetDataRecordsToAddByTableNameOracle reads for that name.
    ''' </summary>
    Private Function SelectCountRecordsToAddByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim sTableName As String = ""
            ' set the managed provider data reader object to nothing
            dataReaderOracle = Nothing
            Dim strOperation As String = "add"
            If _tableNameDB = "check" Then
                sTableName = "checks"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String

            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            ' The Oracle count column comes back as a NUMBER, so a caller should convert the value
            ' instead of assuming a specific .NET integer type.
            commandOracle = New OracleCommand(sql, oConnOracle)

            ' execute the command 
            dataReaderOracle = commandOracle.ExecuteReader()

            Return dataReaderOracle
        Catch exp As Exception

            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToAddByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToAddByTableNameOracle", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try


    End Function
    ''' <summary>
    ''' MySQL 'add' count with the usual backtick rule. The single value is a 64-bit integer, and
    ''' the reader must be closed before any other MySQL query in this module can run on oConnMySQL.
    ''' </summary>
    Private Function SelectCountRecordsToAddByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim sTableName As String = ""

            ' set the managed provider data reader object to nothing
            dataReaderMySql = Nothing
            Dim strOperation As String = "add"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                sTableName = "`" & _tableNameDB & "`"
            Else
                sTableName = _tableNameDB
            End If


            Dim sql As String
            sql = "SELECT COUNT(*) FROM " & sTableName & " WHERE Operation = '" & strOperation & "'"


            commandMySQL = New MySqlCommand(sql, oConnMySQL)

            ' execute the command 
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch exp As Exception

            ' The log line records the table name before backtick quoting, so it shows exactly
            ' what the caller passed.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & exp.Message & ". SelectCountRecordsToAddByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "SelectCountRecordsToAddByTableNameMySql", exp.Message, "")
            If exp.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
#End Region


End Module
