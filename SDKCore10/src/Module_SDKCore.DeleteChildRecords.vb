' Records deleted list entries into the listdeleted table on Oracle, and removes rows from named
' tables on whichever database engine the shared schema selects. Each public entry point switches
' on gDatabaseSchema.DbType and hands off to a provider-specific routine; Azure and SQL Server
' share the SqlClient routine. Each routine builds a DELETE with the table name joined into the
' text and the key bound as a parameter. Routines reuse module-level connection and command
' fields, so the matching connection must already be open. Errors are caught, logged through glog
' and NewError, and a message mentioning "Connection" clears gConnectionOpen.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10

Partial Module Module_SDKCore


    ''' <summary>
    ''' Upserts one deleted-list entry in two round trips: a COUNT by ListID decides between an
    ''' UPDATE and an INSERT. Each SQL statement is built only from the fields that are non-empty,
    ''' so empty values never overwrite stored ones. In VB a Nothing string compares equal to "", so
    ''' null fields are skipped the same way as empty ones. A date string that Convert.ToDateTime
    ''' cannot parse raises an error, which is logged, and nothing is written.
    ''' </summary>
    Private Sub SendListDeletedRecordsToDatabaseOracle(_ListDeletedRet As ListDeletedRet)
        Try
            ' Holds the COUNT(*) result; it starts at 0 so the later comparison has a number even
            ' before the query runs.
            Dim obj As Object = 0
            Dim sqlInsert As String = ""
            Dim sqlQuery As String = ""
            Dim _columnNames As String = ""
            Dim _columnValues As String = ""

            'Check if record exists, if not add it to the database
            sqlQuery = "SELECT COUNT(*) FROM listdeleted WHERE ListID = :ListID"
            ' Reuses the module-level commandOracle field rather than a local, so this command
            ' replaces whatever command that field held before.
            commandOracle = New OracleCommand(sqlQuery, oConnOracle)
            ' A null ListID becomes "" so the parameter has a value. The count is then usually 0
            ' and the insert branch runs.
            commandOracle.Parameters.Add(New OracleParameter("ListID", If(_ListDeletedRet.ListID, "")))
            obj = commandOracle.ExecuteScalar()
            commandOracle.Dispose()
            ' The count comes back boxed in an Object and is compared by late binding; any value
            ' above zero means a row with this ListID already exists.
            If obj > 0 Then
                'Record exists update the record
                sqlInsert = "UPDATE listdeleted Set "
                ' A fresh command is used for the UPDATE because the counting command was disposed
                ' above. Clearing its empty parameter list has no effect.
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    ' ODP.NET binds parameters by position unless BindByName is set. Parameters
                    ' are therefore added in the same order as their placeholders appear in the
                    ' SQL text, with ListID last to match the trailing WHERE; reordering these
                    ' blocks would bind values to the wrong columns.
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.Add(New OracleParameter("ListDelType", _ListDeletedRet.ListDelType))
                        ' Only the first column is written without a leading comma. Every later
                        ' column adds its own comma, and the Replace below removes the stray one
                        ' when this first column is skipped.
                        sqlInsert += "ListDelType=:ListDelType"
                    End If
                    ' The string is parsed to a DateTime before binding, so the column receives a
                    ' date value rather than text.
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated)))
                        sqlInsert += ",TimeCreated=:TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.Add(New OracleParameter("TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted)))
                        sqlInsert += ",TimeDeleted=:TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.Add(New OracleParameter("FullName", _ListDeletedRet.FullName))
                        sqlInsert += ",FullName=:FullName"
                    End If

                    ' Removes the stray comma left when ListDelType was empty. Example: with only
                    ' TimeCreated set, "UPDATE listdeleted Set ,TimeCreated=:TimeCreated" becomes
                    ' "UPDATE listdeleted Set TimeCreated=:TimeCreated".
                    sqlInsert = sqlInsert.Replace("UPDATE listdeleted Set ,", "UPDATE listdeleted Set ")
                    ' The WHERE clause and its parameter are added only when ListID is non-empty.
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", _ListDeletedRet.ListID))
                        sqlInsert += " WHERE ListID=:ListID"
                    End If

                    ' The connection, type and text are set only after all fields have been
                    ' examined, because the statement text is not complete until then.
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sqlInsert
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Else
                ' Column and value lists are built in step: each included field appends its name
                ' to one list and its placeholder to the other, in the same order as its parameter
                ' is added.
                _columnNames = ""
                _columnValues = ""
                'Record does not exist Insert the record
                sqlInsert = "INSERT INTO listdeleted ( "
                commandOracle = New OracleCommand()
                With commandOracle
                    .Parameters.Clear()
                    ' As in the update, the parameter order here matches the order of the column
                    ' list, because Oracle binds by position by default.
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.Add(New OracleParameter("ListDelType", _ListDeletedRet.ListDelType))
                        _columnNames += "ListDelType"
                        _columnValues += ":ListDelType"
                    End If
                    ' ListID is included only when it is non-empty. From here on, every entry is
                    ' prefixed with a comma, and a single TrimStart later removes any leading
                    ' commas.
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", _ListDeletedRet.ListID))
                        _columnNames += ",ListID"
                        _columnValues += ",:ListID"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated)))
                        _columnNames += ",TimeCreated"
                        _columnValues += ",:TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.Add(New OracleParameter("TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted)))
                        _columnNames += ",TimeDeleted"
                        _columnValues += ",:TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.Add(New OracleParameter("FullName", _ListDeletedRet.FullName))
                        _columnNames += ",FullName"
                        _columnValues += ",:FullName"
                    End If
                    ' TrimStart drops the leading comma left when earlier fields were skipped.
                    ' Example: with only ListID and FullName set, the names ",ListID,FullName"
                    ' become "ListID,FullName" and the values become ":ListID,:FullName", giving
                    ' "INSERT INTO listdeleted ( ListID,FullName ) VALUES ( :ListID,:FullName )".
                    sqlInsert += _columnNames.TrimStart(","c) & " ) VALUES ( " & _columnValues.TrimStart(","c) & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sqlInsert
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            End If

        Catch ex As Exception
            ' Any failure, whether in the count, a date parse or the write, ends here, so the
            ' caller gets no exception and no sign that the row was not stored.
            glog.LogEntry(gError, ex.Message + ". Method: SendListDeletedRecordsToDatabaseOracle", gMyName, False)
            NewError("ModuleDLL", "SendListDeletedRecordsToDatabaseOracle", ex.Message, "")
            ' The shared gConnectionOpen flag is cleared whenever the error text contains
            ' "Connection", so other code reading that flag sees the connection as closed.
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes all child rows of one parent. Azure and SQLServer both go through SqlClient. A DbType not
    ''' listed does nothing.
    ''' </summary>
    Public Sub DeleteChildRecordFromDB(_tableNameDB As String, _PARENT_IDKEY As String)
        ' This Try only sees errors raised by the Select itself, such as gDatabaseSchema being
        ' Nothing, because each provider routine catches its own errors.
        Try
            'determine database delete record
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteChildRecordFromDBAccess(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    DeleteChildRecordFromDBSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteChildRecordFromDBSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    DeleteChildRecordFromDBMySql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    DeleteChildRecordFromDBOracle(_tableNameDB, _PARENT_IDKEY)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDB", ex.Message, "")
        End Try
    End Sub
    Private Sub DeleteChildRecordFromDBAccess(_tableNameDB As String, _PARENT_IDKEY As String)
        Try
            ' The table name is joined into the SQL text and cannot be a parameter, so it must be
            ' a valid identifier for the target database; only the key value is parameterised.
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                ' AddWithValue infers the parameter type from the .NET String, so the key is sent
                ' as text.
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            ' Only this routine disposes the shared command on failure; the other routines leave
            ' the command undisposed when ExecuteNonQuery throws.
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBAccess", gMyName, False)
            ' Unlike the dispatcher, the worker passes the key as the last NewError argument, so
            ' logged errors show which parent failed.
            NewError("ModuleDLL", "DeleteChildRecordFromDBAccess", ex.Message, _PARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This is the MySQL form of the PARENT_IDKEY delete, using the module-level MySQL connection
    ''' and command with the same "@"-prefixed parameter style.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBMySql(_tableNameDB As String, _PARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBMySql", ex.Message, _PARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This is the Oracle form of the PARENT_IDKEY delete. Oracle placeholders use ":" in the SQL
    ''' text, while the OracleParameter name is given without the colon.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBOracle(_tableNameDB As String, _PARENT_IDKEY As String)
        Try
            ' The ":PARENT_IDKEY" placeholder pairs with the parameter named "PARENT_IDKEY" added
            ' below.
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"
            commandOracle = New OracleCommand(sqlQuery, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBOracle", ex.Message, _PARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This SqlClient form serves both the Azure and SQL Server database types. It deletes every
    ''' row in the table that matches the parent key.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBSql(_tableNameDB As String, _PARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandSQL = New SqlCommand(sqlQuery, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBSql", ex.Message, _PARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a delete of all rows keyed by TxnLineID to the routine for the configured engine,
    ''' following the same pattern as DeleteChildRecordFromDB. An unlisted database type does
    ''' nothing.
    ''' </summary>
    Public Sub DeleteChildRecordFromDBByTxnLineID(_tableNameDB As String, _TxnLineID As String)
        Try
            'determine database delete record
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteChildRecordFromDBByTxnLineIDAccess(_tableNameDB, _TxnLineID)
                Case Enumerations.DatabaseType.Azure
                    DeleteChildRecordFromDBByTxnLineIDSql(_tableNameDB, _TxnLineID)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteChildRecordFromDBByTxnLineIDSql(_tableNameDB, _TxnLineID)
                Case Enumerations.DatabaseType.MySQL
                    DeleteChildRecordFromDBByTxnLineIDMySql(_tableNameDB, _TxnLineID)
                Case Enumerations.DatabaseType.Oracle
                    DeleteChildRecordFromDBByTxnLineIDOracle(_tableNameDB, _TxnLineID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBByTxnLineID", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBByTxnLineID", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' The Access form deletes every row whose TxnLineID equals the value, using the single
    ''' positional OleDb parameter.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBByTxnLineIDAccess(_tableNameDB As String, _TxnLineID As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE TxnLineID=@TxnLineID"
            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnLineID", _TxnLineID)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBByTxnLineIDAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBByTxnLineIDAccess", ex.Message, _TxnLineID)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The MySQL form of the TxnLineID delete. Matching no rows completes without error.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBByTxnLineIDMySql(_tableNameDB As String, _TxnLineID As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE TxnLineID=@TxnLineID"
            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnLineID", _TxnLineID)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBByTxnLineIDMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBByTxnLineIDMySql", ex.Message, _TxnLineID)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The Oracle form of the TxnLineID delete; the ":TxnLineID" placeholder pairs with the
    ''' parameter named "TxnLineID".
    ''' </summary>
    Private Sub DeleteChildRecordFromDBByTxnLineIDOracle(_tableNameDB As String, _TxnLineID As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE TxnLineID=:TxnLineID"
            commandOracle = New OracleCommand(sqlQuery, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("TxnLineID", _TxnLineID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBByTxnLineIDOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBByTxnLineIDOracle", ex.Message, _TxnLineID)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The SqlClient form of the TxnLineID delete, shared by the Azure and SQL Server database
    ''' types.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBByTxnLineIDSql(_tableNameDB As String, _TxnLineID As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE TxnLineID=@TxnLineID"
            commandSQL = New SqlCommand(sqlQuery, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnLineID", _TxnLineID)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildRecordFromDBByTxnLineIDSql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBByTxnLineIDSql", ex.Message, _TxnLineID)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a delete of all rows whose GroupPARENT_IDKEY matches the key, keyed by the group
    ''' column rather than PARENT_IDKEY. An unlisted database type does nothing.
    ''' </summary>
    Public Sub DeleteChildGroupRecordFromDB(_tableNameDB As String, _GroupPARENT_IDKEY As String)
        Try
            'determine database delete record
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteChildGroupRecordFromDBAccess(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    DeleteChildGroupRecordFromDBSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteChildGroupRecordFromDBSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.MySQL
                    DeleteChildGroupRecordFromDBMySql(_tableNameDB, _GroupPARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    DeleteChildGroupRecordFromDBOracle(_tableNameDB, _GroupPARENT_IDKEY)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildGroupRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteChildGroupRecordFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' The Access form of the group delete. Unlike DeleteChildRecordFromDBAccess, it does not
    ''' dispose the shared command when execution throws.
    ''' </summary>
    Private Sub DeleteChildGroupRecordFromDBAccess(_tableNameDB As String, _GroupPARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildGroupRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteChildGroupRecordFromDBAccess", ex.Message, _GroupPARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The MySQL form of the group delete, keyed by GroupPARENT_IDKEY.
    ''' </summary>
    Private Sub DeleteChildGroupRecordFromDBMySql(_tableNameDB As String, _GroupPARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildGroupRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildGroupRecordFromDBMySql", ex.Message, _GroupPARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The Oracle form of the group delete. The colon-prefixed placeholder pairs with the parameter
    ''' named without the colon.
    ''' </summary>
    Private Sub DeleteChildGroupRecordFromDBOracle(_tableNameDB As String, _GroupPARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"
            commandOracle = New OracleCommand(sqlQuery, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", _GroupPARENT_IDKEY))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildGroupRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteChildGroupRecordFromDBOracle", ex.Message, _GroupPARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The SqlClient form of the group delete, shared by the Azure and SQL Server database types.
    ''' </summary>
    Private Sub DeleteChildGroupRecordFromDBSql(_tableNameDB As String, _GroupPARENT_IDKEY As String)
        Try
            Dim sqlQuery As String = "DELETE FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandSQL = New SqlCommand(sqlQuery, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteChildGroupRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildGroupRecordFromDBSql", ex.Message, _GroupPARENT_IDKEY)
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Empties the whole table, since no WHERE clause is built. When _LogError is False, the
    ''' provider routines drop failures silently, so callers can clear tables that may not exist
    ''' without logging noise.
    ''' </summary>
    Public Sub DeleteRecordFromDB(_tableNameDB As String, Optional ByVal _LogError As Boolean = True)
        Try
            'determine database delete record
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteRecordFromDBAccess(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.Azure
                    DeleteRecordFromDBSql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteRecordFromDBSql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.MySQL
                    DeleteRecordFromDBMySql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.Oracle
                    DeleteRecordFromDBOracle(_tableNameDB, _LogError)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Before building the DELETE, the Access form wraps the names "check", "transaction" and
    ''' "currency" in square brackets, because these are reserved words in Access SQL and would
    ''' break the statement if left bare.
    ''' </summary>
    Private Sub DeleteRecordFromDBAccess(_tableNameDB As String, Optional ByVal _LogError As Boolean = True)
        Try
            Dim SqlTablename As String = ""

            ' Only these three exact names are quoted; any other name is used as given, so a
            ' caller passing another reserved word must quote it first.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                SqlTablename = "[" + _tableNameDB + "]"
            Else
                SqlTablename = _tableNameDB
            End If

            Dim sqlQuery As String = "DELETE FROM " & SqlTablename
            commandAccess = New OleDbCommand(sqlQuery, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                ' No parameters are needed because the statement has no WHERE clause; clearing the
                ' list has no effect on a new command.
                .Parameters.Clear()
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            ' With logging turned off, the routine returns at once, so neither glog, NewError nor
            ' the gConnectionOpen flag is touched, even for a connection failure.
            If (_LogError = False) Then
                Exit Sub
            End If
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBAccess", ex.Message, "")
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The MySQL form of the whole-table delete. It quotes the same three reserved names with
    ''' backticks, which is MySQL's identifier quote.
    ''' </summary>
    Private Sub DeleteRecordFromDBMySql(_tableNameDB As String, Optional ByVal _LogError As Boolean = True)
        Try
            Dim SqlTablename As String = ""

            ' Example: "transaction" becomes "`transaction`", giving "DELETE FROM `transaction`";
            ' a name such as "customer" is used as-is.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                SqlTablename = "`" + _tableNameDB + "`"
            Else
                SqlTablename = _tableNameDB
            End If


            Dim sqlQuery As String = "DELETE FROM " & SqlTablename
            commandMySQL = New MySqlCommand(sqlQuery, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlQuery
                .Parameters.Clear()
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            ' With _LogError False, the failure is swallowed here before any logging or flag
            ' change, as in the Access form.
            If (_LogError = False) Then
                Exit Sub
            End If
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBMySql", ex.Message, "")
            If (ex.Message.Contains("Connection")) Then
                gConnectionOpen = False
            End If
        End Try
    End Sub


End Module
