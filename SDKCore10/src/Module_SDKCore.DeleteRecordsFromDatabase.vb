' Deletes rows by TxnID, ListID or DataExtID from whichever backend gDatabaseSchema.DbType names,
' and writes deleted-transaction entries to the txndeleted table by updating an existing row or
' inserting a new one. Public dispatchers pick a private routine per backend. Each routine joins
' the table name into the SQL text, binds the key as a parameter, and runs the statement through a
' module-level command field on the matching module-level connection. None of them opens a
' connection, so that connection must already be open. Each private routine catches its own
' exceptions, logs them through glog and NewError, and clears gConnectionOpen when the message
' mentions "Connection", so callers never receive an exception.
Imports MySql.Data

Partial Module Module_SDKCore

    ''' <summary>
    ''' Deletes every row of the given table whose TxnID matches, on the Oracle connection, and
    ''' reports through _RecordDeleted whether any row went. The name "check" maps to the table
    ''' checks, and every other name passes through unchanged. On failure _RecordDeleted keeps the
    ''' value the caller passed in, because it is only assigned after the command has run.
    ''' </summary>
    Private Sub DeleteTxnRecordFromDBOracle(_tableNameDB As String, _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String
            Dim _tableName As String = ""

            If _tableNameDB = "check" Then
                _tableName = "checks"
            Else
                _tableName = _tableNameDB
            End If
            ' Only the key is bound as a parameter; the table name is joined into the text because
            ' identifiers cannot be bound. Oracle placeholders take a colon prefix, while the
            ' parameter object is named without it.
            _sql = "DELETE FROM " + _tableName + " WHERE TxnID=:TxnID"
            ' The command is stored in the module-level field commandOracle, which the other
            ' Oracle routines here also use, so each call replaces whatever command that field
            ' held.
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sql, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _TxnID))
            End With
            ' ExecuteNonQuery returns the affected-row count, and CBool turns any nonzero count
            ' into True: three rows deleted gives True, and no matching TxnID gives 0 and
            ' therefore False.
            _RecordDeleted = CBool(commandOracle.ExecuteNonQuery)
            commandOracle.Dispose()

        Catch ex As Exception
            ' The exception is swallowed after logging, so the caller gets no error; only
            ' _RecordDeleted, gConnectionOpen and the log show that the delete failed.
            glog.LogEntry(gError, ex.Message + ". Method: DeleteTxnRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBOracle", ex.Message, "")
            ' The test is a case-sensitive substring match on the message text, so only messages
            ' containing "Connection" with that capitalisation clear the module-wide
            ' gConnectionOpen flag.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    Private Sub DeleteTxnRecordFromDBSql(_tableNameDB As String, _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String
            Dim _tableName As String = ""

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "[" + _tableNameDB + "]"
            Else
                _tableName = _tableNameDB
            End If
            _sql = "DELETE FROM " + _tableName + " WHERE TxnID=@TxnID"
            commandSQL = New SqlClient.SqlCommand(_sql, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                ' AddWithValue infers the parameter type from the String argument, so the key is
                ' sent as Unicode text.
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With
            ' The same count-to-Boolean rule as the Oracle path applies: any nonzero affected-row
            ' count gives True.
            _RecordDeleted = CBool(commandSQL.ExecuteNonQuery)
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteTxnRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches on the configured database type. Azure and SQLServer share the same routine.
    ''' Any other DbType value falls through and deletes nothing, without an error.
    ''' </summary>
    Public Sub DeleteDataExtDefRecordFromDB(_tableNameDB As String, _DataExtID As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteDataExtDefRecordFromDBAccess(_tableNameDB, _DataExtID)
                Case Enumerations.DatabaseType.Azure
                    DeleteDataExtDefRecordFromDBSql(_tableNameDB, _DataExtID)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteDataExtDefRecordFromDBSql(_tableNameDB, _DataExtID)
                Case Enumerations.DatabaseType.MySQL
                    DeleteDataExtDefRecordFromDBMySql(_tableNameDB, _DataExtID)
                Case Enumerations.DatabaseType.Oracle
                    DeleteDataExtDefRecordFromDBOracle(_tableNameDB, _DataExtID)
            End Select
        Catch ex As Exception
            ' The backend routines catch their own exceptions, so this handler only sees failures
            ' in the dispatch itself, such as reading gDatabaseSchema.
            glog.LogEntry(gError, ex.Message + ". Method: DeleteDataExtDefRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' The Access path goes through OleDb and does not report whether a row was removed, because
    ''' the count returned by ExecuteNonQuery is discarded. OleDb binds parameters by position, so
    ''' the placeholder name only has to line up with the single parameter added.
    ''' </summary>
    Private Sub DeleteDataExtDefRecordFromDBAccess(_tableNameDB As String, _DataExtID As String)
        Try
            Dim _sql As String
            _sql = "DELETE FROM " + _tableNameDB + " WHERE DataExtID=@DataExtID"
            commandAccess = New OleDb.OleDbCommand(_sql, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteDataExtDefRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The MySQL path builds the same statement shape as the SQL Server one, with an @ placeholder,
    ''' and runs it through the shared commandMySQL field over oConnMySQL.
    ''' </summary>
    Private Sub DeleteDataExtDefRecordFromDBMySql(_tableNameDB As String, _DataExtID As String)
        Try
            Dim _sql As String
            _sql = "DELETE FROM " + _tableNameDB + " WHERE DataExtID=@DataExtID"
            commandMySQL = New MySqlClient.MySqlCommand(_sql, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteDataExtDefRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The Oracle path uses the placeholder :DataExtID with a parameter named DataExtID. With only
    ''' one placeholder, binding by name and binding by position agree.
    ''' </summary>
    Private Sub DeleteDataExtDefRecordFromDBOracle(_tableNameDB As String, _DataExtID As String)
        Try
            Dim _sql As String
            _sql = "DELETE FROM " + _tableNameDB + " WHERE DataExtID=:DataExtID"
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sql, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DataExtID", _DataExtID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteDataExtDefRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Both Azure and SQL Server reach this routine through the dispatcher. The table name is used
    ''' as given, without the bracket quoting that the TxnID delete applies.
    ''' </summary>
    Private Sub DeleteDataExtDefRecordFromDBSql(_tableNameDB As String, _DataExtID As String)
        Try
            Dim _sql As String
            _sql = "DELETE FROM " + _tableNameDB + " WHERE DataExtID=@DataExtID"
            commandSQL = New SqlClient.SqlCommand(_sql, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteDataExtDefRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Routes a ListID delete to the backend routine chosen by gDatabaseSchema.DbType and passes
    ''' _RecordDeleted by reference down to it, so the backend's result reaches the caller. Azure
    ''' and SQLServer share the SQL Server routine. Any other DbType runs nothing and leaves
    ''' _RecordDeleted as the caller passed it.
    ''' </summary>
    Public Sub DeleteListRecordFromDB(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteListRecordFromDBAccess(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.Azure
                    DeleteListRecordFromDBSql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteListRecordFromDBSql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.MySQL
                    DeleteListRecordFromDBMySql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.Oracle
                    DeleteListRecordFromDBOracle(_tableNameDB, _ListID, _RecordDeleted)
            End Select
        Catch ex As Exception
            ' As with the other dispatchers, only errors raised outside the backend routine land
            ' here, and this handler does not touch gConnectionOpen.
            glog.LogEntry(gError, ex.Message + ". Method: DeleteListRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every row with the matching ListID from Access. Unlike the DataExtID Access path, it
    ''' reports the outcome, setting True for any nonzero affected-row count.
    ''' </summary>
    Private Sub DeleteListRecordFromDBAccess(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String
            _sql = "DELETE FROM " + _tableNameDB + " WHERE ListID=@ListID"
            commandAccess = New OleDb.OleDbCommand(_sql, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            _RecordDeleted = CBool(commandAccess.ExecuteNonQuery)
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteListRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    Private Sub DeleteListRecordFromDBMySql(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String

            _sql = "DELETE FROM " + _tableNameDB + " WHERE ListID=@ListID"
            commandMySQL = New MySqlClient.MySqlCommand(_sql, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            ' Deleting one existing list row returns a count of 1 and sets _RecordDeleted to True;
            ' a ListID with no row returns 0 and sets False.
            _RecordDeleted = CBool(commandMySQL.ExecuteNonQuery)
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteListRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The Oracle ListID delete applies no table renaming, unlike the Oracle TxnID delete, which
    ''' turns "check" into "checks".
    ''' </summary>
    Private Sub DeleteListRecordFromDBOracle(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String

            _sql = "DELETE FROM " + _tableNameDB + " WHERE ListID=:ListID"
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sql, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _ListID))
            End With
            _RecordDeleted = CBool(commandOracle.ExecuteNonQuery)
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteListRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The SQL Server and Azure ListID delete passes the table name through without bracket
    ''' quoting, unlike the TxnID delete.
    ''' </summary>
    Private Sub DeleteListRecordFromDBSql(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim _sql As String

            _sql = "DELETE FROM " + _tableNameDB + " WHERE ListID=@ListID"
            commandSQL = New SqlClient.SqlCommand(_sql, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = _sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            _RecordDeleted = CBool(commandSQL.ExecuteNonQuery)
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteListRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes one deleted-transaction entry to txndeleted through the backend chosen by DbType.
    ''' Azure and SQLServer share one routine, and any other type runs nothing and raises no error.
    ''' </summary>
    Public Sub SendTxnDeletedRecordsToDatabase(_TxnDeletedRet As TxnDeletedRet)
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    SendTxnDeletedRecordsToDatabaseAccess(_TxnDeletedRet)
                Case Enumerations.DatabaseType.Azure
                    SendTxnDeletedRecordsToDatabaseSql(_TxnDeletedRet)
                Case Enumerations.DatabaseType.SQLServer
                    SendTxnDeletedRecordsToDatabaseSql(_TxnDeletedRet)
                Case Enumerations.DatabaseType.MySQL
                    SendTxnDeletedRecordsToDatabaseMySQL(_TxnDeletedRet)
                Case Enumerations.DatabaseType.Oracle
                    SendTxnDeletedRecordsToDatabaseOracle(_TxnDeletedRet)
            End Select
        Catch ex As Exception
            ' Errors thrown inside the backend routines are caught there, so this handler only
            ' reports problems in the dispatch step.
            glog.LogEntry(gError, ex.Message + ". Method: SendTxnDeletedRecordsToDatabase", gMyName, False)
            NewError("ModuleDLL", "SendTxnDeletedRecordsToDatabase", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Updates or inserts one TxnDeletedRet in txndeleted, using a COUNT(*) on TxnID to choose
    ''' between UPDATE and INSERT. Only properties that are not empty join the statement, and
    ''' because a Nothing string equals "" in VB, unset properties are skipped as well. Every parse
    ''' or build step comes before the write runs, so an exception there means nothing is written
    ''' and the error is only logged.
    ''' </summary>
    Private Sub SendTxnDeletedRecordsToDatabaseSql(_TxnDeletedRet As TxnDeletedRet)
        Try
            Dim _count As Object = 0
            Dim _sql As String = ""
            Dim _sSql As String = ""
            Dim cFields As String = ""
            Dim cValues As String = ""

            'see if record already exists
            _sSql = "SELECT COUNT(*) FROM txndeleted WHERE TxnID = @TxnID"
            commandSQL = New SqlClient.SqlCommand(_sSql, oConnSQL)
            ' If(..., "") turns a Nothing TxnID into an empty string, so the count query always
            ' has a value to bind.
            commandSQL.Parameters.AddWithValue("@TxnID", If(_TxnDeletedRet.TxnID, ""))
            ' ExecuteScalar returns the count boxed in an Object, and the comparison with 0 below
            ' relies on late binding to compare it as a number.
            _count = commandSQL.ExecuteScalar
            commandSQL.Dispose()
            ' A count of 1 or more means a row for this TxnID already exists and is updated in
            ' place; a count of 0 leads to an insert.
            If _count > 0 Then
                ' SET clauses are appended in a fixed order, the first with no comma and each
                ' later one with a leading comma. For example, TxnDelType and TimeDeleted set,
                ' with TxnID "T1", gives "UPDATE txndeleted Set
                ' TxnDelType=@TxnDelType,TimeDeleted=@TimeDeleted WHERE TxnID=@TxnID".
                _sql = "UPDATE txndeleted Set "
                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    If Not _TxnDeletedRet.TxnDelType = "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        _sql = _sql + "TxnDelType=@TxnDelType"
                    End If

                    If Not _TxnDeletedRet.TimeCreated = "" Then
                        ' Convert.ToDateTime parses the string using the current culture and
                        ' throws FormatException on text it cannot read; that exception ends in
                        ' the Catch below before any write.
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        _sql = _sql + ",TimeCreated=@TimeCreated"
                    End If


                    If Not _TxnDeletedRet.TimeDeleted = "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        _sql = _sql + ",TimeDeleted=@TimeDeleted"
                    End If

                    If Not _TxnDeletedRet.RefNumber = "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        _sql = _sql + ",RefNumber=@RefNumber"
                    End If

                    ' The WHERE clause has to follow every SET clause, so the key test comes last
                    ' even though TxnID is the key.
                    If Not _TxnDeletedRet.TxnID = "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        _sql = _sql + " WHERE TxnID=@TxnID"
                    End If

                    .Connection = oConnSQL
                    .CommandType = System.Data.CommandType.Text
                    .CommandText = _sql
                End With
                ' The count command was disposed before this new command was created, and both are
                ' held in the same commandSQL field.
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Else
                ' Each If adds a column name and its placeholder together, so the Nth column
                ' always lines up with the Nth value.
                cFields = ""
                cValues = ""
                _sql = "INSERT INTO txndeleted ( "
                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    If Not _TxnDeletedRet.TxnDelType = "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        cFields = cFields + "TxnDelType"
                        cValues = cValues + "@TxnDelType"
                    End If

                    If Not _TxnDeletedRet.TxnID = "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        cFields = cFields + ",TxnID"
                        cValues = cValues + ",@TxnID"
                    End If

                    If Not _TxnDeletedRet.TimeCreated = "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        cFields = cFields + ",TimeCreated"
                        cValues = cValues + ",@TimeCreated"
                    End If


                    If Not _TxnDeletedRet.TimeDeleted = "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        cFields = cFields + ",TimeDeleted"
                        cValues = cValues + ",@TimeDeleted"
                    End If

                    If Not _TxnDeletedRet.RefNumber = "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        cFields = cFields + ",RefNumber"
                        cValues = cValues + ",@RefNumber"
                    End If

                    ' With only TxnDelType and TxnID set, the statement becomes "INSERT INTO
                    ' txndeleted ( TxnDelType,TxnID ) VALUES ( @TxnDelType,@TxnID )".
                    _sql = _sql + cFields + " ) VALUES ( " + cValues + " )"
                    .Connection = oConnSQL
                    .CommandType = System.Data.CommandType.Text
                    .CommandText = _sql
                End With
                ' SqlClient matches parameters by name, so the order in which they were added does
                ' not matter here.
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendTxnDeletedRecordsToDatabaseSql", gMyName, False)
            NewError("ModuleDLL", "SendTxnDeletedRecordsToDatabaseSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' MySQL copy of the SQL Server update-or-insert. It keeps the same column order, skips empty
    ''' strings the same way, and runs the same COUNT(*) check on TxnID through commandMySQL over
    ''' oConnMySQL.
    ''' </summary>
    Private Sub SendTxnDeletedRecordsToDatabaseMySQL(_TxnDeletedRet As TxnDeletedRet)
        Try
            Dim _count As Object = 0
            Dim _sql As String = ""
            Dim _sSql As String = ""
            Dim cFields As String = ""
            Dim cValues As String = ""

            'see if record already exists
            _sSql = "SELECT COUNT(*) FROM txndeleted WHERE TxnID = @TxnID"
            commandMySQL = New MySqlClient.MySqlCommand(_sSql, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@TxnID", If(_TxnDeletedRet.TxnID, ""))
            ' MySQL returns COUNT(*) as a 64-bit integer inside the Object, and late binding still
            ' compares it with 0 as a number.
            _count = commandMySQL.ExecuteScalar
            commandMySQL.Dispose()
            If _count > 0 Then
                _sql = "UPDATE txndeleted Set "
                commandMySQL = New MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()

                    If Not _TxnDeletedRet.TxnDelType = "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        _sql = _sql + "TxnDelType=@TxnDelType"
                    End If

                    If Not _TxnDeletedRet.TimeCreated = "" Then
                        ' An unparsable TimeCreated string throws here, so the update never runs
                        ' and only the log records the failure.
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        _sql = _sql + ",TimeCreated=@TimeCreated"
                    End If


                    If Not _TxnDeletedRet.TimeDeleted = "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        _sql = _sql + ",TimeDeleted=@TimeDeleted"
                    End If

                    If Not _TxnDeletedRet.RefNumber = "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        _sql = _sql + ",RefNumber=@RefNumber"
                    End If

                    If Not _TxnDeletedRet.TxnID = "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        ' This WHERE clause is appended after every SET clause; the Sql version
                        ' builds its UPDATE in the same order.
                        _sql = _sql + " WHERE TxnID=@TxnID"
                    End If

                    .Connection = oConnMySQL
                    .CommandType = System.Data.CommandType.Text
                    .CommandText = _sql
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Else
                cFields = ""
                cValues = ""
                _sql = "INSERT INTO txndeleted ( "
                commandMySQL = New MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()

                    If Not _TxnDeletedRet.TxnDelType = "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        cFields = cFields + "TxnDelType"
                        cValues = cValues + "@TxnDelType"
                    End If

                    If Not _TxnDeletedRet.TxnID = "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        cFields = cFields + ",TxnID"
                        cValues = cValues + ",@TxnID"
                    End If

                    If Not _TxnDeletedRet.TimeCreated = "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        cFields = cFields + ",TimeCreated"
                        cValues = cValues + ",@TimeCreated"
                    End If


                    If Not _TxnDeletedRet.TimeDeleted = "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        cFields = cFields + ",TimeDeleted"
                        cValues = cValues + ",@TimeDeleted"
                    End If

                    If Not _TxnDeletedRet.RefNumber = "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        cFields = cFields + ",RefNumber"
                        cValues = cValues + ",@RefNumber"
                    End If

                    ' Column and value lists are joined in the same order they were built, which
                    ' keeps each placeholder under its column.
                    _sql = _sql + cFields + " ) VALUES ( " + cValues + " )"
                    .Connection = oConnMySQL
                    .CommandType = System.Data.CommandType.Text
                    .CommandText = _sql
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendTxnDeletedRecordsToDatabaseMySQL", gMyName, False)
            NewError("ModuleDLL", "SendTxnDeletedRecordsToDatabaseMySQL", ex.Message, "")
            ' This flag and the log are the only failure signals the caller has, since the routine
            ' returns normally after an exception.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
End Module
