' Writes one summary row per synced table into a "history" table, and reads a whole table back
' into a DataTable, across Access, SQL Server, Azure, MySQL and Oracle. UpdateHistoryTable picks a
' per-database writer from gDatabaseSchema.DbType. Each writer first deletes any existing history
' rows for the table name, then builds an INSERT whose column list and placeholder list grow
' together. All of them share class-level command objects and open connections
' (commandMySQL/oConnMySQL and the like), which the calls assume are already open. Errors are
' caught and written to glog, so callers never see an exception from these methods.
Imports SDKCore10.Enumerations
Imports SDKDB10


Partial Public Class QBInterface

#Region "Database operations"
    ''' <summary>
    ''' Replaces the MySQL history row for _taskName. It stamps ModifiedDateTime from
    ''' _tableModifiedDateTime, and CompanyFilePath and WindowsUser from the current task and the
    ''' logged-in Windows user. The count and text columns are always listed, so a zero count or
    ''' empty string is stored as NULL rather than omitted.
    ''' </summary>
    Private Sub UpdateHistoryTableMySQL_ByTaskName(_taskName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String, _tableModifiedDateTime As String)
        Try
            Dim RowsAffected As Integer = 0
            ' Deleting first means a successful call leaves exactly one history row per TableName,
            ' however many times the table has been synced before.
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=@TableName"
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlStmt, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _taskName)
            End With
            ' The delete and the insert run as separate statements with no transaction between
            ' them. If the insert throws, the old row is already gone and only the error is
            ' logged.
            RowsAffected = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            ' Both values are read fresh on every call. A column is added for each only when its
            ' value is non-empty, so those columns can be absent from the INSERT.
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            ' sFieldList and sParameterList are built in step, so the Nth column always lines up
            ' with the Nth placeholder and the Nth parameter added.
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
            With commandMySQL
                .Parameters.Clear()
                ' TableName is the only entry written without a leading comma; every later entry
                ' starts with "," so the lists join as comma-separated text.
                If _taskName <> "" Then
                    .Parameters.AddWithValue("@TableName", _taskName)
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & "@TableName"
                End If
                ' The raw string goes through gXmlBuilder.QBFormatDateTime and then
                ' Convert.ToDateTime. A value that cannot be converted throws FormatException,
                ' which reaches the Catch after the delete has already run.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableModifiedDateTime)))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",@ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", sCompanyPAth)
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",@CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", sLoginName)
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",@WindowsUser"
                End If
                ' Unlike the Oracle writers, the column is always listed here, and an empty
                ' operation binds Convert.DBNull so the column is written as NULL.
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",LSOperation"
                sParameterList = sParameterList & ",@LSOperation"
                ' Zero is treated as "no value". For example, _Added=0 and _Updated=5 give
                ' RowsAdded NULL and RowsUpdated 5, never a stored 0.
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsAdded"
                sParameterList = sParameterList & ",@RowsAdded"
                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsUpdated"
                sParameterList = sParameterList & ",@RowsUpdated"
                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsDeleted"
                sParameterList = sParameterList & ",@RowsDeleted"
                ' An empty start or end time becomes NULL. A non-empty one is converted the same
                ' way as ModifiedDateTime and can throw the same way.
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",StartRunningDateTime"
                sParameterList = sParameterList & ",@StartRunningDateTime"
                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",EndRunningDateTime"
                sParameterList = sParameterList & ",@EndRunningDateTime"
                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RunningResult"
                sParameterList = sParameterList & ",@RunningResult"
                ' With every value present, the text becomes "INSERT INTO history (
                ' TableName,ModifiedDateTime,CompanyFilePath,WindowsUser,LSOperation,RowsAdded,RowsUpdated,RowsDeleted,StartRunningDateTime,EndRunningDateTime,RunningResult
                ' ) VALUES ( @TableName,... )".
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
            ' The message reports the class-level counters gRowsAdded, gRowsUpdated and
            ' gRowsDeleted, not the _Added/_Updated/_Deleted values that were written.
            glog.LogEntry(gInfo, "Table name: " & _taskName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller cannot tell whether the history
            ' row was written.
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableMySQL", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same delete-then-insert sequence as the MySQL writer, run through OleDb on oConnAccess, with
    ''' NULL for zero counts and empty strings.
    ''' </summary>
    Private Sub UpdateHistoryTableAccess_ByTaskName(_taskName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String, _tableModifiedDateTime As String)

        Try
            Dim RowsAffected As Integer = 0
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=@TableName"
            commandAccess = New OleDb.OleDbCommand(sqlStmt, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                ' OleDb binds parameters by position, not by name, so the single value here
                ' matches the single placeholder whatever it is called.
                .Parameters.AddWithValue("@TableName", _taskName)
            End With
            RowsAffected = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandAccess = New OleDb.OleDbCommand
            With commandAccess
                ' Because OleDb binds by position, the order of the AddWithValue calls below must
                ' stay the same as the order of names in sParameterList; reordering one without
                ' the other shifts values into the wrong columns.
                .Parameters.Clear()
                If _taskName <> "" Then
                    .Parameters.AddWithValue("@TableName", _taskName)
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & "@TableName"
                End If
                ' Any change to how ModifiedDateTime is formatted must be made in every writer,
                ' since each builds its own parameter.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableModifiedDateTime)))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",@ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", sCompanyPAth)
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",@CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", sLoginName)
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",@WindowsUser"
                End If
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",LSOperation"
                sParameterList = sParameterList & ",@LSOperation"
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsAdded"
                sParameterList = sParameterList & ",@RowsAdded"
                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsUpdated"
                sParameterList = sParameterList & ",@RowsUpdated"
                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsDeleted"
                sParameterList = sParameterList & ",@RowsDeleted"
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",StartRunningDateTime"
                sParameterList = sParameterList & ",@StartRunningDateTime"
                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",EndRunningDateTime"
                sParameterList = sParameterList & ",@EndRunningDateTime"
                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RunningResult"
                sParameterList = sParameterList & ",@RunningResult"
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            ' The command object is recreated and disposed per statement, so commandAccess holds a
            ' disposed command once this returns.
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
            ' As in the MySQL writer, the log line reads the global counters rather than this
            ' call's arguments.
            glog.LogEntry(gInfo, "Table name: " & _taskName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableAccess", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Oracle version of the per-task writer. Placeholders use a ":" prefix, parameters are named
    ''' without it, and every optional column is left out of the INSERT entirely when its value is
    ''' empty or zero, so the column takes whatever the table supplies for a missing value instead
    ''' of an explicit NULL.
    ''' </summary>
    Private Sub UpdateHistoryTableOracle_ByTaskName(_taskName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String, _tableModifiedDateTime As String)
        Try
            Dim RowsAffected As Integer = 0
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=:TableName"
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlStmt, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                ' ODP.NET binds by position unless BindByName is set, which this code does not do.
                ' The one parameter therefore lines up with :TableName by order.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _taskName))
            End With
            RowsAffected = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
            With commandOracle
                .Parameters.Clear()
                ' In the INSERT the parameters are added in the same order as the placeholders are
                ' appended, which keeps positional binding correct.
                If _taskName <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _taskName))
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & ":TableName"
                End If
                ' ModifiedDateTime is the only column added with no condition; conversion failure
                ' throws into the Catch as in the other writers.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableModifiedDateTime))))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",:ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyFilePath", sCompanyPAth))
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",:CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("WindowsUser", sLoginName))
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",:WindowsUser"
                End If
                ' Here, unlike MySQL and Access, an empty operation drops the LSOperation column
                ' from the statement rather than binding NULL.
                If _operation <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSOperation", _operation))
                    sFieldList = sFieldList & ",LSOperation"
                    sParameterList = sParameterList & ",:LSOperation"
                End If
                ' For example, _Added=3, _Updated=0, _Deleted=0 puts only RowsAdded (value 3) into
                ' the INSERT, and RowsUpdated and RowsDeleted are not mentioned at all.
                If _Added <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsAdded", _Added))
                    sFieldList = sFieldList & ",RowsAdded"
                    sParameterList = sParameterList & ",:RowsAdded"
                End If
                If _Updated <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsUpdated", _Updated))
                    sFieldList = sFieldList & ",RowsUpdated"
                    sParameterList = sParameterList & ",:RowsUpdated"
                End If
                If _Deleted <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsDeleted", _Deleted))
                    sFieldList = sFieldList & ",RowsDeleted"
                    sParameterList = sParameterList & ",:RowsDeleted"
                End If
                If _tableStartTime <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime))))
                    sFieldList = sFieldList & ",StartRunningDateTime"
                    sParameterList = sParameterList & ",:StartRunningDateTime"
                End If
                If _tableEndTime <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime))))
                    sFieldList = sFieldList & ",EndRunningDateTime"
                    sParameterList = sParameterList & ",:EndRunningDateTime"
                End If
                If _tableResult <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RunningResult", _tableResult))
                    sFieldList = sFieldList & ",RunningResult"
                    sParameterList = sParameterList & ",:RunningResult"
                End If
                ' With only the table name, time stamp, company path, user and an added count
                ' present, the text is "INSERT INTO history (
                ' TableName,ModifiedDateTime,CompanyFilePath,WindowsUser,RowsAdded ) VALUES (
                ' :TableName,:ModifiedDateTime,:CompanyFilePath,:WindowsUser,:RowsAdded )".
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
            ' Logged only after both statements succeed; the counts shown come from the global
            ' counters.
            glog.LogEntry(gInfo, "Table name: " & _taskName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableOracle", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Entry point that routes a history update to the writer for the configured database. SQL
    ''' Server and Azure share one writer. A DbType matching none of the cases does nothing and logs
    ''' nothing.
    ''' </summary>
    Private Sub UpdateHistoryTable(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        Try
            ' The writers log their own errors, so this Catch only sees failures that escape them,
            ' such as reading gDatabaseSchema.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    UpdateHistoryTableAccess(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime)
                Case DatabaseType.SQLServer
                    UpdateHistoryTableSql_Azure(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime)
                Case DatabaseType.Azure
                    UpdateHistoryTableSql_Azure(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime)
                Case DatabaseType.MySQL
                    UpdateHistoryTableMySQL(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime)
                Case DatabaseType.Oracle
                    UpdateHistoryTableOracle(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTable", gMyName, False)
        End Try

    End Sub
    ''' <summary>
    ''' Oracle writer used by UpdateHistoryTable. It matches UpdateHistoryTableOracle_ByTaskName
    ''' except that ModifiedDateTime comes from gTaskStartTime instead of a parameter.
    ''' </summary>
    Private Sub UpdateHistoryTableOracle(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        Try
            Dim RowsAffected As Integer = 0
            ' Same delete-then-insert pattern: the table's old history rows are removed even if
            ' the insert below later fails.
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=:TableName"
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlStmt, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _tableName))
            End With
            RowsAffected = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
            With commandOracle
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", _tableName))
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & ":TableName"
                End If
                ' gTaskStartTime is turned into text with CStr before formatting, so every table
                ' written during one task gets the same ModifiedDateTime.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(CStr(gTaskStartTime)))))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",:ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyFilePath", sCompanyPAth))
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",:CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("WindowsUser", sLoginName))
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",:WindowsUser"
                End If
                ' Empty strings and zero counts leave their columns out of the INSERT here, as in
                ' the ByTaskName Oracle writer.
                If _operation <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSOperation", _operation))
                    sFieldList = sFieldList & ",LSOperation"
                    sParameterList = sParameterList & ",:LSOperation"
                End If
                If _Added <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsAdded", _Added))
                    sFieldList = sFieldList & ",RowsAdded"
                    sParameterList = sParameterList & ",:RowsAdded"
                End If
                If _Updated <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsUpdated", _Updated))
                    sFieldList = sFieldList & ",RowsUpdated"
                    sParameterList = sParameterList & ",:RowsUpdated"
                End If
                If _Deleted <> 0 Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RowsDeleted", _Deleted))
                    sFieldList = sFieldList & ",RowsDeleted"
                    sParameterList = sParameterList & ",:RowsDeleted"
                End If
                If _tableStartTime <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime))))
                    sFieldList = sFieldList & ",StartRunningDateTime"
                    sParameterList = sParameterList & ",:StartRunningDateTime"
                End If
                If _tableEndTime <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime))))
                    sFieldList = sFieldList & ",EndRunningDateTime"
                    sParameterList = sParameterList & ",:EndRunningDateTime"
                End If
                If _tableResult <> "" Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RunningResult", _tableResult))
                    sFieldList = sFieldList & ",RunningResult"
                    sParameterList = sParameterList & ",:RunningResult"
                End If
                ' Column list and placeholder list are joined only after every optional entry is
                ' decided, so the statement always has equal counts of columns and placeholders.
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
            ' Reports success with the global row counters; the Catch below logs under this
            ' method's name.
            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableOracle", gMyName, False)
        End Try
    End Sub
    ''' <summary>
    ''' Loads every row of the named table into a new DataTable using the open connection for the
    ''' configured database. It returns the DataTable, or Nothing when the name is rejected or any
    ''' step throws. The return type is undeclared, so callers receive an Object.
    ''' </summary>
    Public Function GetTableDataRecordFromDatabaseByTableName(_tableName As String)
        Try
            ' The name is concatenated straight into the SELECT, so only names of letters, digits
            ' and underscores are accepted. The + also rejects the empty string.
            If _tableName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(_tableName, "^[A-Za-z0-9_]+$") Then
                glog.LogEntry(gError, "Invalid table name. Method: GetTableDataRecordFromDatabaseByTableName", gMyName, False)
                Return Nothing
            End If
            Dim sSqlStmt As String = ""
            Dim sTableName As String = ""
            ' These names are reserved words and need quoting: backticks on MySQL, square brackets
            ' (the Access and SQL Server form) on Access and SQL Server.
            If _tableName = "check" Or _tableName = "transaction" Or _tableName = "currency" Then
                ' For example, "transaction" becomes "`transaction`" on MySQL and "[transaction]"
                ' on Access, SQL Server and Azure. Any other accepted name is used as given.
                sTableName = If(gDatabaseSchema.DbType = DatabaseType.MySQL, "`" & _tableName & "`", "[" & _tableName & "]")
            Else
                sTableName = _tableName
            End If
            ' Oracle takes these names unquoted, and names "check", a reserved word there, "checks".
            If gDatabaseSchema.DbType = DatabaseType.Oracle Then sTableName = If(_tableName = "check", "checks", _tableName)
            ' The Oracle override runs after the quoting step and replaces its result. On Oracle
            ' "check" ends up as "checks" and "transaction" stays bare.
            sSqlStmt = "SELECT * FROM " & sTableName
            Dim sourceTable As New DataTable
            ' Each branch stores its command and reader in class-level fields, so a later call
            ' replaces them. An unmatched DbType skips every branch and returns an empty
            ' DataTable.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    dataReaderAccess = Nothing
                    commandAccess = New OleDb.OleDbCommand(sSqlStmt, oConnAccess)
                    dataReaderAccess = commandAccess.ExecuteReader()
                    ' DataTable.Load pulls every remaining row from the reader, so the whole table
                    ' is held in memory at once.
                    sourceTable.Load(dataReaderAccess)
                Case DatabaseType.SQLServer
                    dataReaderSql = Nothing
                    commandSQL = New System.Data.SqlClient.SqlCommand(sSqlStmt, oConnSQL)
                    dataReaderSql = commandSQL.ExecuteReader()
                    sourceTable.Load(dataReaderSql)
                Case DatabaseType.Azure
                    dataReaderSql = Nothing
                    commandSQL = New System.Data.SqlClient.SqlCommand(sSqlStmt, oConnSQL)
                    dataReaderSql = commandSQL.ExecuteReader()
                    sourceTable.Load(dataReaderSql)
                Case DatabaseType.MySQL
                    dataReaderMySql = Nothing
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSqlStmt, oConnMySQL)
                    dataReaderMySql = commandMySQL.ExecuteReader()
                    sourceTable.Load(dataReaderMySql)
                Case DatabaseType.Oracle
                    dataReaderOracle = Nothing
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sSqlStmt, oConnOracle)
                    dataReaderOracle = commandOracle.ExecuteReader()
                    sourceTable.Load(dataReaderOracle)
            End Select
            ' The columns of the result follow the table's own layout, since the query is SELECT
            ' *.
            Return sourceTable
        Catch ex As Exception
            ' Failures are logged under the label "OpenDatabaseConnection" and turned into
            ' Nothing, so callers must check for Nothing before using the result.
            glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnection", gMyName, False)
            Return Nothing
        End Try

    End Function
#End Region
End Class
