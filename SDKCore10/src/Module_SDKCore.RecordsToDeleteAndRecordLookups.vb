' Reads rows from whichever of four database backends gDatabaseSchema.DbType selects: rows whose
' Operation column is 'delete', or rows matching a ListID, FullName or TxnID value. Each public
' function forwards to a helper for that backend. The helper builds the query text, stores the
' command and reader in module-level fields shared by every call for that backend, runs it on the
' module's open connection, and returns the open reader. On failure a helper logs the error,
' records it with NewError, may clear gConnectionOpen, and returns Nothing. Closing the returned
' reader is left to the caller, and the next call overwrites the field without closing the earlier
' reader.
Imports Enumerations
Imports IxlaTra
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient

Partial Module Module_SDKCore

#Region "Public Members"


#Region "SQL Objects"
#End Region

#Region "Access Objects"
#End Region

#Region "MySQL Objects"
#End Region

#Region "Oracle Objects"
#End Region

#End Region


#Region "Record By ID"

    ''' <summary>
    ''' Returns the backend's own reader type boxed as Object, and Azure shares the SqlClient path.
    ''' Callers must cast to the reader that matches gDatabaseSchema.DbType.
    ''' </summary>
    Public Function GetDataRecordsToDeleteByTableName(ByVal _tableNameDB As String) As Object
        ' Each backend helper catches its own exceptions, so this handler mainly covers failures
        ' while the database type is being read.
        Try
            ' Azure and SQL Server share the SqlClient helper because both are reached through
            ' oConnSQL.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsToDeleteByTableNameAccess(_tableNameDB)
                Case DatabaseType.MySQL
                    Return GetDataRecordsToDeleteByTableNameMySql(_tableNameDB)
                Case DatabaseType.Oracle
                    Return GetDataRecordsToDeleteByTableNameOracle(_tableNameDB)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetDataRecordsToDeleteByTableNameSql(_tableNameDB)
            End Select
            ' There is no Case Else, so an unrecognised database type falls through to Nothing.
            ' That is the same result a failed query gives, so callers cannot tell the two apart.
            Return Nothing
        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, (ex.Message & ". Method: GetDataRecordsByTableName"), gMyName, False)
            ' Delete lookups report "ModuleDLL" as the error source, while the record lookups
            ' further down report the table name instead.
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects every column of the rows flagged for deletion in one table through SqlClient, and
    ''' returns the live reader still positioned before its first row.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameSql(ByVal _tableNameDB As String) As SqlDataReader
        Try
            Dim tablename As String = ""
            Dim sqlQuery As String
            ' Clearing the shared field first means a query that throws returns Nothing from the
            ' catch block rather than a reader left over from an earlier call.
            dataReaderSql = Nothing
            sqlQuery = ""

            ' These three table names collide with SQL keywords, so they are bracket-delimited.
            ' For example, "transaction" becomes "[transaction]". Any other name goes into the
            ' query text as given, so it must be a real table name.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            ' For "check" this yields: SELECT * FROM [check] WHERE Operation = 'delete'.
            sqlQuery = "SELECT * FROM " & tablename & " WHERE " & "Operation = 'delete'"

            ' commandSQL is a module field, so this replaces whatever command an earlier call left
            ' there. oConnSQL must already be open for ExecuteReader to succeed.
            commandSQL = New SqlCommand(sqlQuery, oConnSQL)

            ' The reader keeps oConnSQL busy until the caller closes it, and SqlClient allows only
            ' one open reader per connection unless the connection enables multiple active result
            ' sets.
            dataReaderSql = commandSQL.ExecuteReader()

            Return dataReaderSql

        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB + ". Error: " & ex.Message & ". GetDataRecordsToDeleteByTableNameSql"), gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameSql", ex.Message, "")
            ' String.Contains is an ordinal, case-sensitive test, so only messages containing
            ' "Connection" with a capital C mark the connection as closed for the rest of the
            ' module.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' The field was cleared at the top of the Try, so this returns Nothing unless the
            ' failure came after the reader was assigned.
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the SqlClient delete helper but through OleDb on oConnAccess. It uses the same
    ''' bracket quoting, since Access accepts square-bracket identifiers.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameAccess(ByVal _tableNameDB As String) As OleDbDataReader
        Try
            Dim tablename As String = ""
            ' The value is concatenated in, so the final text matches the SqlClient version
            ' exactly: Operation = 'delete'.
            Dim operationValue As String = "delete"
            Dim sqlQuery As String
            dataReaderAccess = Nothing
            sqlQuery = ""

            ' Access gets the same bracket rule as SQL Server, so "currency" becomes "[currency]".
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            sqlQuery = "SELECT * FROM " & tablename & " WHERE " & "Operation = '" & operationValue & "'"

            ' Replaces the shared commandAccess field; oConnAccess has to be open beforehand.
            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)

            dataReaderAccess = commandAccess.ExecuteReader()

            Return dataReaderAccess

        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB + ". Error: " & ex.Message & ". GetDataRecordsToDeleteByTableNameAccess"), gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' The Oracle path does not quote names. It renames "check" to "checks" and passes
    ''' "transaction" and "currency" through unchanged.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameOracle(ByVal _tableNameDB As String) As OracleDataReader
        Try
            Dim tablename As String = ""
            Dim sqlQuery As String
            Dim operationValue As String = "delete"
            dataReaderOracle = Nothing
            sqlQuery = ""

            ' For example, "check" produces SELECT * FROM checks WHERE Operation = 'delete'. Every
            ' other name, including "transaction", is used as written.
            If _tableNameDB = "check" Then
                tablename = "checks"
            Else
                tablename = _tableNameDB
            End If

            sqlQuery = "SELECT * FROM " & tablename & " WHERE " & "Operation = '" & operationValue & "'"

            ' Replaces the shared commandOracle field and runs on oConnOracle, which must already
            ' be open.
            commandOracle = New OracleCommand(sqlQuery, oConnOracle)

            dataReaderOracle = commandOracle.ExecuteReader()

            Return dataReaderOracle

        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB + ". Error: " & ex.Message & ". GetDataRecordsToDeleteByTableNameOracle"), gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' MySQL variant of the delete lookup. The same three keyword-like names are delimited with
    ''' backticks instead of brackets.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameMySql(ByVal _tableNameDB As String) As MySqlDataReader
        Try
            Dim tablename As String = ""
            Dim operationValue As String = "delete"
            Dim sqlQuery As String
            dataReaderMySql = Nothing
            sqlQuery = ""

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                ' For example, "currency" becomes `currency`, giving SELECT * FROM `currency`
                ' WHERE Operation = 'delete'.
                tablename = "`" & _tableNameDB & "`"
            Else
                tablename = _tableNameDB
            End If

            sqlQuery = "SELECT * FROM " & tablename & " WHERE " & "Operation = '" & operationValue & "'"

            ' Replaces the shared commandMySQL field; oConnMySQL has to be open beforehand.
            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)

            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql

        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB + ". Error: " & ex.Message & ". GetDataRecordsToDeleteByTableNameMySql"), gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a ListID lookup to the backend helper. The helpers return their reader as Object,
    ''' so the caller still casts to the provider's reader type.
    ''' </summary>
    Public Function GetTableRecordFromDatabaseByListID(ByVal _tableNameDB As String, ByVal _ListID As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByListIDAccess(_tableNameDB, _ListID)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByListIDSql(_tableNameDB, _ListID)
                Case DatabaseType.MySQL
                    Return GetTableRecordFromDatabaseByListIDMySql(_tableNameDB, _ListID)
                Case DatabaseType.Oracle
                    Return GetTableRecordFromDatabaseByListIDOracle(_tableNameDB, _ListID)
            End Select
            ' An unrecognised database type returns Nothing, just as a failed lookup does.
            Return Nothing
        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, (ex.Message & ". Method: GetTableRecordFromDatabaseByListID"), gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByListID", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up rows by ListID through OleDb. The ID is bound as a parameter, so quotes inside it
    ''' need no escaping, but the table name is still concatenated into the text.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByListIDAccess(ByVal _tableNameDB As String, ByVal _ListID As String) As Object
        Try
            dataReaderAccess = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "ListID=@ListID"

            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)

            ' OleDb binds parameters by position, not by name, so this single value fills the
            ' single placeholder regardless of the "@ListID" spelling.
            commandAccess.Parameters.AddWithValue("@ListID", _ListID)

            ' CommandBehavior.Default behaves like the plain ExecuteReader call: closing the
            ' reader leaves the shared connection open.
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)

            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByListIDAccess"), gMyName, False)
            ' Lookup helpers pass the table name as the first NewError argument, unlike the delete
            ' helpers, which pass "ModuleDLL".
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' SqlClient ListID lookup. Zero, one or several rows may come back, and the caller must call
    ''' Read before accessing the first row.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByListIDSql(ByVal _tableNameDB As String, ByVal _ListID As String) As Object
        Try
            dataReaderSql = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "ListID=@ListID"

            commandSQL = New SqlCommand(sqlQuery, oConnSQL)

            ' AddWithValue infers the SQL type from the .NET value, so a String ListID is sent as
            ' NVarChar.
            commandSQL.Parameters.AddWithValue("@ListID", _ListID)

            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByListIDSql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDSql", ex.Message, "")
            ' Same ordinal "Connection" test as the other helpers, so a case-different message
            ' leaves gConnectionOpen unchanged.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' MySQL ListID lookup, with backtick quoting for the three keyword-like table names.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByListIDMySql(ByVal _tableNameDB As String, ByVal _ListID As String) As Object
        Try
            dataReaderMySql = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "`" & _tableNameDB & "`"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "ListID=@ListID"

            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)

            ' MySqlClient resolves @-prefixed names in the text, so the parameter name must match
            ' the placeholder "@ListID".
            commandMySQL.Parameters.AddWithValue("@ListID", _ListID)

            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByListIDMySql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Oracle ListID lookup. It applies the check-to-checks rename used by the Oracle delete helper
    ''' and leaves other names unquoted.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByListIDOracle(ByVal _tableNameDB As String, ByVal _ListID As String) As Object
        Try
            dataReaderOracle = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Then
                tablename = "checks"
            Else
                tablename = _tableNameDB
            End If

            ' Oracle placeholders use a colon prefix. The parameter added below is named without
            ' it.
            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "ListID=:ListID"

            commandOracle = New OracleCommand(sqlQuery, oConnOracle)

            ' CObj makes the constructor take the name/value overload. With one placeholder the
            ' parameter binds correctly whether the command binds by name or by position.
            commandOracle.Parameters.Add(New OracleParameter("ListID", CObj(_ListID)))

            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)

            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByListIDOracle"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a FullName lookup. A FullName need not be unique, so the returned reader may hold
    ''' more than one row.
    ''' </summary>
    Public Function GetTableRecordFromDatabaseByFullName(ByVal _tableNameDB As String, ByVal _FullName As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByFullNameAccess(_tableNameDB, _FullName)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByFullNameSql(_tableNameDB, _FullName)
                Case DatabaseType.MySQL
                    Return GetTableRecordFromDatabaseByFullNameMySql(_tableNameDB, _FullName)
                Case DatabaseType.Oracle
                    Return GetTableRecordFromDatabaseByFullNameOracle(_tableNameDB, _FullName)
            End Select
            Return Nothing
        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, (ex.Message & ". Method: GetTableRecordFromDatabaseByFullName"), gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByFullName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Access FullName lookup: same quoting, positional parameter binding and error path as the
    ''' Access ListID helper, with the filter on FullName.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameAccess(ByVal _tableNameDB As String, ByVal _FullName As String) As Object
        Try
            dataReaderAccess = Nothing

            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "FullName=@FullName"

            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)

            ' The FullName value is passed as a parameter, so names containing apostrophes need no
            ' escaping.
            commandAccess.Parameters.AddWithValue("@FullName", _FullName)

            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)

            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByFullNameAccess"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' SqlClient FullName lookup that reuses the shared commandSQL and dataReaderSql fields, so a
    ''' reader from an earlier call should be closed first.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameSql(ByVal _tableNameDB As String, ByVal _FullName As String) As Object
        Try
            dataReaderSql = Nothing

            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "FullName=@FullName"

            commandSQL = New SqlCommand(sqlQuery, oConnSQL)

            ' The String value is sent as NVarChar by AddWithValue's type inference.
            commandSQL.Parameters.AddWithValue("@FullName", _FullName)

            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByFullNameSql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' MySQL FullName lookup, with backtick-delimited names for check, transaction and currency.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameMySql(ByVal _tableNameDB As String, ByVal _FullName As String) As Object
        Try
            dataReaderMySql = Nothing

            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "`" & _tableNameDB & "`"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "FullName=@FullName"

            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)

            commandMySQL.Parameters.AddWithValue("@FullName", _FullName)

            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByFullNameMySql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Oracle FullName lookup. For example, table "check" and FullName "A" run SELECT * FROM checks
    ''' WHERE FullName=:FullName with "A" bound.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameOracle(ByVal _tableNameDB As String, ByVal _FullName As String) As Object
        Try
            dataReaderOracle = Nothing

            Dim tablename As String = ""
            If _tableNameDB = "check" Then
                tablename = "checks"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "FullName=:FullName"

            commandOracle = New OracleCommand(sqlQuery, oConnOracle)

            ' The parameter name omits the colon used in the query text. The value is boxed so the
            ' name/value overload is chosen.
            commandOracle.Parameters.Add(New OracleParameter("FullName", CObj(_FullName)))

            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)

            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByFullNameOracle"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a TxnID lookup to the backend helper, following the same pattern as the ListID
    ''' and FullName dispatchers.
    ''' </summary>
    Public Function GetTableRecordFromDatabaseByTxnID(ByVal _tableNameDB As String, ByVal _TxnID As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByTxnIDAccess(_tableNameDB, _TxnID)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByTxnIDSql(_tableNameDB, _TxnID)
                Case DatabaseType.MySQL
                    Return GetTableRecordFromDatabaseByTxnIDMySql(_tableNameDB, _TxnID)
                Case DatabaseType.Oracle
                    Return GetTableRecordFromDatabaseByTxnIDOracle(_tableNameDB, _TxnID)
            End Select
            Return Nothing
        Catch ex As Exception
            'This catch will stop the loop cause it will be handled outside main call
            glog.LogEntry(gError, (ex.Message & ". Method: GetTableRecordFromDatabaseByTxnID"), gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByTxnID", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Access TxnID lookup: the same structure as the ListID version, with the filter on the TxnID
    ''' column.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDAccess(ByVal _tableNameDB As String, ByVal _TxnID As String) As Object
        Try
            dataReaderAccess = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "TxnID=@TxnID"

            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)

            ' As with the other OleDb lookups, the parameter binds by position to the single
            ' placeholder.
            commandAccess.Parameters.AddWithValue("@TxnID", _TxnID)

            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)

            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByTxnIDAccess"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function

    Private Function GetTableRecordFromDatabaseByTxnIDSql(ByVal _tableNameDB As String, ByVal _TxnID As String) As Object
        Try
            dataReaderSql = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "[" & _tableNameDB & "]"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "TxnID=@TxnID"

            commandSQL = New SqlCommand(sqlQuery, oConnSQL)

            commandSQL.Parameters.AddWithValue("@TxnID", _TxnID)

            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByTxnIDSql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' Returns the cleared field, so callers see Nothing after a failed lookup and must
            ' check for it before casting.
            Return dataReaderSql
        End Try
    End Function

    Private Function GetTableRecordFromDatabaseByTxnIDMySql(ByVal _tableNameDB As String, ByVal _TxnID As String) As Object
        Try
            dataReaderMySql = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tablename = "`" & _tableNameDB & "`"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "TxnID=@TxnID"

            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)

            commandMySQL.Parameters.AddWithValue("@TxnID", _TxnID)

            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ", GetTableRecordFromDatabaseByTxnIDMySql"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Oracle TxnID lookup. Only "check" is renamed; "transaction" is passed to Oracle unquoted.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDOracle(ByVal _tableNameDB As String, ByVal _TxnID As String) As Object
        Try
            dataReaderOracle = Nothing
            Dim tablename As String = ""
            If _tableNameDB = "check" Then
                tablename = "checks"
            Else
                tablename = _tableNameDB
            End If

            Dim sqlQuery As String = "SELECT * FROM " & tablename & " WHERE " & "TxnID=:TxnID"

            commandOracle = New OracleCommand(sqlQuery, oConnOracle)

            ' The parameter is named TxnID without the colon, and its value is boxed to select the
            ' name/value constructor.
            commandOracle.Parameters.Add(New OracleParameter("TxnID", CObj(_TxnID)))

            ' The reader is stored in the shared dataReaderOracle field and returned open. The
            ' caller closes it, and closing it leaves oConnOracle open.
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)

            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, ("Error getting record from Database. Table: " + _tableNameDB & ex.Message & ". GetTableRecordFromDatabaseByTxnIDOracle"), gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function

#End Region

End Module
