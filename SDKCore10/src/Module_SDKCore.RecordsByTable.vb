' Reads rows from whichever database gDatabaseSchema.DbType selects (Access, SQL Server or Azure,
' MySQL, Oracle) and returns an open data reader typed as Object. Each public dispatcher switches
' on the type and calls a private provider function. That function builds SELECT * text, runs it
' on the module-level connection (oConnSQL, oConnAccess, oConnMySQL or oConnOracle) through the
' shared command field, stores the reader in a module-level field and returns it. On failure the
' provider function logs through glog and NewError, sets gConnectionOpen to False when the message
' mentions "Connection", and returns its reader field instead of throwing. The connection must
' already be open, and the caller owns the returned reader and should close it.
Imports System.Data.SqlClient
Imports IxlaTra
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations


Partial Module Module_SDKCore

#Region "Globals"
#End Region

#Region "Database Variables"

    'MYSQL

    'ORACLE
#End Region


    ''' <summary>
    ''' Returns Object because the reader class differs per provider, so the caller casts by DbType:
    ''' SqlDataReader for SQLServer or Azure, OleDbDataReader for Access, MySqlDataReader for MySQL,
    ''' OracleDataReader for Oracle.
    ''' </summary>
    Public Function GetDataRecordsByTableName(ByVal _tableNameDB As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsByTableNameAccess(_tableNameDB)
                ' SQL Server and Azure share one code path, and the same holds for every
                ' dispatcher below.
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsByTableNameMySql(_tableNameDB)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsByTableNameOracle(_tableNameDB)
                ' Any other DbType returns Nothing with no log entry, which is the same value the
                ' Catch below returns after logging.
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads every row of one table on oConnSQL, for both SQL Server and Azure, and leaves the
    ''' reader in dataReaderSql as well as returning it.
    ''' </summary>
    Private Function GetDataRecordsByTableNameSql(ByVal _tableNameDB As String) As SqlDataReader
        Try
            Dim sqlStr As String = ""
            Dim tableName As String = ""
            ' Clearing the shared field first means a query that throws returns Nothing from the
            ' Catch, not a reader left over from an earlier call.
            dataReaderSql = Nothing

            ' These three names are bracketed so the engine reads them as identifiers rather than
            ' keywords; for example "transaction" gives "SELECT * FROM [transaction]".
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If

            ' Any other name is used exactly as given, so "customers" gives "SELECT * FROM
            ' customers".
            sqlStr = "SELECT * FROM " & tableName
            commandSQL = New SqlCommand(sqlStr, oConnSQL)
            ' The reader stays attached to oConnSQL until it is closed. Unless the connection
            ' allows multiple active result sets, a reader from an earlier call that is still open
            ' on the same connection makes this call throw.
            dataReaderSql = commandSQL.ExecuteReader
            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message & ". GetDataRecordsByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameSql", ex.Message, "")
            ' Whether the connection is treated as lost depends only on the message text. For
            ' example, an ExecuteReader failure on a closed connection reports that it "requires
            ' an open and available Connection", which matches and sets gConnectionOpen to False.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' This is normally Nothing, because the field was cleared before the query ran.
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Does the same full-table read as the SQL Server version, through OleDb on oConnAccess, and
    ''' keeps the reader in dataReaderAccess.
    ''' </summary>
    Private Function GetDataRecordsByTableNameAccess(ByVal _tableNameDB As String) As OleDb.OleDbDataReader
        Try
            Dim sqlStr As String = ""
            Dim tableName As String = ""
            dataReaderAccess = Nothing

            ' Access uses the same square-bracket quoting for the same three names.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If

            sqlStr = "SELECT * FROM " & tableName
            commandAccess = New OleDb.OleDbCommand(sqlStr, oConnAccess)
            dataReaderAccess = commandAccess.ExecuteReader
            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message & ". GetDataRecordsByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Does the full-table read on oConnOracle and keeps the reader in dataReaderOracle.
    ''' </summary>
    Private Function GetDataRecordsByTableNameOracle(ByVal _tableNameDB As String) As OracleDataReader
        Try
            Dim sqlStr As String = ""
            Dim tableName As String = ""
            dataReaderOracle = Nothing

            ' Oracle does not quote names; instead "check" is replaced by the table name "checks".
            ' "transaction" and "currency" pass through unchanged, so "currency" gives "SELECT *
            ' FROM currency".
            If _tableNameDB = "check" Then
                tableName = "checks"
            Else
                tableName = _tableNameDB
            End If

            sqlStr = "SELECT * FROM " & tableName
            commandOracle = New OracleCommand(sqlStr, oConnOracle)
            dataReaderOracle = commandOracle.ExecuteReader
            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message & ". GetDataRecordsByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Does the full-table read on oConnMySQL and keeps the reader in dataReaderMySql.
    ''' </summary>
    Private Function GetDataRecordsByTableNameMySql(ByVal _tableNameDB As String) As MySqlDataReader
        Try
            Dim sqlStr As String = ""
            Dim tableName As String = ""
            dataReaderMySql = Nothing

            ' MySQL quotes identifiers with backticks, so "check" gives "SELECT * FROM `check`".
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "`" & _tableNameDB & "`"
            Else
                tableName = _tableNameDB
            End If

            sqlStr = "SELECT * FROM " & tableName
            commandMySQL = New MySqlCommand(sqlStr, oConnMySQL)
            dataReaderMySql = commandMySQL.ExecuteReader
            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message & ". GetDataRecordsByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of a table whose PARENT_IDKEY column equals the given key, dispatched by
    ''' DbType in the same way as the full-table reader.
    ''' </summary>
    Public Function GetDataRecordsByTableChildName(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsByTableChildNameAccess(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsByTableChildNameSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsByTableChildNameSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsByTableChildNameMySql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsByTableChildNameOracle(_tableNameDB, _PARENT_IDKEY)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableChildName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    Private Function GetDataRecordsByTableChildNameSql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As SqlDataReader
        Try
            dataReaderSql = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandSQL = New SqlCommand(sqlStr, oConnSQL)
            ' AddWithValue infers the parameter type from the .NET value, so the key is always
            ' sent as a string, whatever the column type.
            commandSQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderSql = commandSQL.ExecuteReader
            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try

    End Function

    ''' <summary>
    ''' Is the MySQL counterpart of the SQL Server child query and uses the @ parameter prefix that
    ''' MySqlCommand accepts. Its log and error entries carry the SQL Server method name.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameMySql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As MySqlDataReader
        Try
            dataReaderMySql = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandMySQL = New MySqlCommand(sqlStr, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderMySql = commandMySQL.ExecuteReader
            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try

    End Function

    Private Function GetDataRecordsByTableChildNameAccess(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            dataReaderAccess = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandAccess = New OleDb.OleDbCommand(sqlStr, oConnAccess)
            commandAccess.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderAccess = commandAccess.ExecuteReader
            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try

    End Function

    ''' <summary>
    ''' Oracle takes parameters with a colon prefix. The OracleParameter is named without it.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameOracle(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OracleDataReader
        Try
            dataReaderOracle = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"

            commandOracle = New OracleCommand(sqlStr, oConnOracle)
            ' By default ODP.NET binds parameters by position. With a single parameter, its
            ' position and its name agree.
            commandOracle.Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))

            dataReaderOracle = commandOracle.ExecuteReader
            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows whose GroupPARENT_IDKEY column equals the given key. It works like the
    ''' PARENT_IDKEY dispatcher but filters on a different column.
    ''' </summary>
    Public Function GetDataRecordsByTableChildNameGroupPARENT(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As Object

        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsByTableChildNameGroupPARENTAccess(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsByTableChildNameGroupPARENTSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsByTableChildNameGroupPARENTSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsByTableChildNameGroupPARENTMySql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsByTableChildNameGroupPARENTOracle(_tableNameDB, _GroupPARENT_IDKEY)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableChildNameGroupPARENT", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENT", ex.Message, "")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reuses dataReaderSql and commandSQL, so it overwrites whatever the full-table and child
    ''' readers last stored there.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTSql(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As SqlDataReader
        Try
            dataReaderSql = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"

            commandSQL = New SqlCommand(sqlStr, oConnSQL)
            commandSQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)

            ' CommandBehavior.Default behaves the same as the parameterless ExecuteReader used in
            ' the functions above.
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameGroupPARENTSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Filters by GroupPARENT_IDKEY on oConnMySQL and stores the result in dataReaderMySql.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTMySql(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As MySqlDataReader
        Try
            dataReaderMySql = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"

            commandMySQL = New MySqlCommand(sqlStr, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)

            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameGroupPARENTMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' As in the other Access queries, the single OleDb parameter is bound by position.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTAccess(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            dataReaderAccess = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"

            commandAccess = New OleDb.OleDbCommand(sqlStr, oConnAccess)
            commandAccess.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)

            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameGroupPARENTAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Uses the colon-prefixed bind variable and the unprefixed parameter name that ODP.NET
    ''' expects.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTOracle(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As OracleDataReader
        Try
            dataReaderOracle = Nothing
            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"

            commandOracle = New OracleCommand(sqlStr, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", _GroupPARENT_IDKEY))

            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableChildNameGroupPARENTOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Runs the same PARENT_IDKEY filter as GetDataRecordsByTableChildName. Its provider functions
    ''' keep the result in separate dataReaderDataExtRet* fields and close the previous reader held
    ''' there before querying again.
    ''' </summary>
    Public Function GetDataRecordsDataExtRetTable(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsDataExtRetTableAccess(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsDataExtRetTableSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsDataExtRetTableSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsDataExtRetTableMySql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsDataExtRetTableOracle(_tableNameDB, _PARENT_IDKEY)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsDataExtRetTable", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsDataExtRetTable", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the PARENT_IDKEY query for SQL Server and Azure and keeps the reader in
    ''' dataReaderDataExtRetSql, apart from dataReaderSql.
    ''' </summary>
    Private Function GetDataRecordsDataExtRetTableSql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As SqlDataReader
        Try
            ' Closing the previous reader frees its hold on the connection before the new command
            ' runs; ADO.NET allows Close on a reader that is already closed.
            If dataReaderDataExtRetSql IsNot Nothing Then dataReaderDataExtRetSql.Close()
            dataReaderDataExtRetSql = Nothing

            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandSQL = New SqlCommand(sqlStr, oConnSQL)
            commandSQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderDataExtRetSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            ' Only this SQL Server path disposes the command after opening the reader, so
            ' commandSQL refers to a disposed command until the next call replaces it.
            commandSQL.Dispose()
            Return dataReaderDataExtRetSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsDataExtRetTableSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsDataExtRetTableSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' If closing the previous reader throws, the field is never cleared, and this returns
            ' that earlier reader rather than Nothing.
            Return dataReaderDataExtRetSql
        End Try
    End Function

    ''' <summary>
    ''' Is the MySQL version: it closes the prior dataReaderDataExtRetMySql before running the
    ''' PARENT_IDKEY query.
    ''' </summary>
    Private Function GetDataRecordsDataExtRetTableMySql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As MySqlDataReader
        Try
            If dataReaderDataExtRetMySql IsNot Nothing Then dataReaderDataExtRetMySql.Close()
            dataReaderDataExtRetMySql = Nothing

            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandMySQL = New MySqlCommand(sqlStr, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderDataExtRetMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsDataExtRetTableMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsDataExtRetTableMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderDataExtRetMySql
        End Try
    End Function

    ''' <summary>
    ''' Is the Access version: it closes the prior dataReaderDataExtRetAccess. Its single OleDb
    ''' parameter is bound by position.
    ''' </summary>
    Private Function GetDataRecordsDataExtRetTableAccess(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            If dataReaderDataExtRetAccess IsNot Nothing Then dataReaderDataExtRetAccess.Close()
            dataReaderDataExtRetAccess = Nothing

            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandAccess = New OleDb.OleDbCommand(sqlStr, oConnAccess)
            commandAccess.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)

            dataReaderDataExtRetAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsDataExtRetTableAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsDataExtRetTableAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderDataExtRetAccess
        End Try
    End Function

    ''' <summary>
    ''' Is the Oracle version: it closes the prior dataReaderDataExtRetOracle and binds the
    ''' colon-prefixed key.
    ''' </summary>
    Private Function GetDataRecordsDataExtRetTableOracle(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OracleDataReader
        Try
            If dataReaderDataExtRetOracle IsNot Nothing Then dataReaderDataExtRetOracle.Close()
            dataReaderDataExtRetOracle = Nothing

            Dim sqlStr As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"

            commandOracle = New OracleCommand(sqlStr, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            dataReaderDataExtRetOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsDataExtRetTableOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsDataExtRetTableOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderDataExtRetOracle
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a GroupPARENT_IDKEY lookup by DbType in the same way as the other dispatchers.
    ''' </summary>
    Public Function GetDataRecordsByTableGroupPARENTName(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As Object

        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsByTableGroupPARENTNameAccess(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsByTableGroupPARENTNameMySql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsByTableGroupPARENTNameOracle(_tableNameDB, _GroupPARENT_IDKEY)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableGroupPARENTName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTName", ex.Message, "")
            ' Unlike the other dispatchers, this Catch also sets gConnectionOpen to False when the
            ' message mentions "Connection", using the same text match as the provider functions.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return Nothing
        End Try

    End Function

End Module
