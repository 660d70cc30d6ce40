' Partial QBInterface members that open and close the configured database for the database
' explorer, count each table's pending add, update, delete and refresh rows, record a task's run
' status, and turn a clock string into hour and minutes. The open method looks the named database
' up in a freshly loaded configuration and stores it in gDatabaseSchema. The close method reads
' that same global to pick which of the four shared connection objects to close, so it only closes
' the right one after an open for the same database. The record-count entry point sets
' gDatabaseSchema from its argument, opens, runs the helper for the database's dialect and closes
' again, and each helper writes its counts straight onto the QBTable items of the list it is
' given. Errors are logged through glog and not raised to the caller.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports SDKDB10
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports LSEmailNotification
Imports IxlaTra
Imports LSSchedulerServerController
Imports Enumerations

Partial Public Class QBInterface

  ''' <summary>
  ''' Opens the shared connection object that matches the database's type and sets gConnectionString
  ''' to the stored connection string; SQLServer and Azure both use oConnSQL.
  ''' </summary>
  Public Sub OpenDatabaseConnectionForDatabaseExplorer(_databaseName As String)
    Try
      ' A new IxlaTraConfig is built and loaded on every call, so the lookup below always sees the
      ' configuration as it is now on disk, not a cached copy.
      gLSConfig = New IxlaTraConfig
      gLSConfig.Load()
      gDatabaseSchema = gLSConfig.databases.ItemExists(_databaseName)
      Select Case gDatabaseSchema.DbType
        Case DatabaseType.Access 'Access
          ' Only a closed connection is replaced and opened. An already open connection of this
          ' type is kept as it is, and gConnectionString is left unchanged.
          If oConnAccess.State = ConnectionState.Closed Then
            oConnAccess = New OleDbConnection( _
              gDatabaseSchema.ConnectionString())
            oConnAccess.Open()
            gConnectionString = gDatabaseSchema.ConnectionString()
          End If

        Case DatabaseType.SQLServer 'Sql Server
          If oConnSQL.State = ConnectionState.Closed Then
            ' SQLServer gets the database name appended to the connection string, while
            ' Azure below uses the stored string as is; gConnectionString keeps the string
            ' without the appended name in both cases.
            oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString() + ";database=" + gDatabaseSchema.DbName)
            oConnSQL.Open()
            gConnectionString = gDatabaseSchema.ConnectionString()
          End If

        ' Azure shares oConnSQL with SQLServer, so opening one while the other is open reuses
        ' whatever connection is already there.
        Case DatabaseType.Azure 'Sql Server
          If oConnSQL.State = ConnectionState.Closed Then
            oConnSQL = New SqlConnection(gDatabaseSchema.ConnectionString())
            oConnSQL.Open()
            gConnectionString = gDatabaseSchema.ConnectionString()
          End If

        Case DatabaseType.MySQL 'MySql
          If oConnMySQL.State = ConnectionState.Closed Then
            ' As with SQLServer, the database name is appended only to the string passed to the
            ' connection, not to gConnectionString.
            oConnMySQL = New MySqlConnection(gDatabaseSchema.ConnectionString() + ";database=" + gDatabaseSchema.DbName)
            oConnMySQL.Open()
            gConnectionString = gDatabaseSchema.ConnectionString()
          End If

        Case DatabaseType.Oracle 'Oracle
          If oConnOracle.State = ConnectionState.Closed Then
            oConnOracle = New OracleConnection( _
              gDatabaseSchema.ConnectionString())
            oConnOracle.Open()
            gConnectionString = gDatabaseSchema.ConnectionString()
          End If
      End Select

    Catch ex As Exception
      ' Failures such as a connection that will not open are only logged; the caller gets no
      ' exception and can tell only from the connection's State.
      glog.LogEntry(gError, ex.Message & ". Method: OpenDatabaseConnectionForDatabaseExplorer", gMyName, False)
    End Try
  End Sub
  ''' <summary>
  ''' Picks the connection to close from gDatabaseSchema, so it must run after the open or count
  ''' call that set that global for the same database.
  ''' </summary>
  Public Sub CloseDatabaseConnectionForDatabaseExplorer()

    Try
      Select Case gDatabaseSchema.DbType
        Case DatabaseType.Access 'Access
          oConnAccess.Close()

        Case DatabaseType.SQLServer 'SqlServer
          oConnSQL.Close()

        Case DatabaseType.Azure 'SqlServer
          oConnSQL.Close()

        Case DatabaseType.MySQL 'MySql
          oConnMySQL.Close()

        Case DatabaseType.Oracle 'Oracle
          oConnOracle.Close()
      End Select

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: CloseDatabaseConnectionForDatabaseExplorer", gMyName, False)
    End Try

  End Sub
  ''' <summary>
  ''' Wrapper kept public so callers outside this class can reach CloseDatabaseConnectionModule.
  ''' </summary>
  Public Sub CloseDatabaseConnection()
    CloseDatabaseConnectionModule()
  End Sub


#Region "Add Count"

  ''' <summary>
  ''' Fills in InsertCount, UpdateCount, DeleteCount and RefreshCount on the tables in _Tables for
  ''' the database _db; SQLServer and Azure share the Sql helper.
  ''' </summary>
  Public Sub GetAddUpdateDeleteRecordCount(ByRef _Tables As QBTables, _db As IxlaTra.Database)

    Try
      ' The global is set before OpenDatabaseConnection so that both the open and the dialect
      ' helpers below work against _db.
      gDatabaseSchema = _db
      OpenDatabaseConnection()

      Select Case gDatabaseSchema.DbType
        Case DatabaseType.Access 'Access
          GetAddUpdateDeleteRecordCountAccess(_Tables)

        Case DatabaseType.SQLServer 'Sql Server
          GetAddUpdateDeleteRecordCountSql(_Tables)

        Case DatabaseType.Azure 'Sql Server
          GetAddUpdateDeleteRecordCountSql(_Tables)

        Case DatabaseType.MySQL 'MySql
          GetAddUpdateDeleteRecordCountMySql(_Tables)

        Case DatabaseType.Oracle 'Oracle
          GetAddUpdateDeleteRecordCountOracle(_Tables)
      End Select

      ' The close also runs in the Catch below, so the connection is released whether or not the
      ' counting throws.
      CloseDatabaseConnection()

    Catch ex As Exception
      CloseDatabaseConnection()
      glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCount", gMyName, False)
    End Try
  End Sub

  ''' <summary>
  ''' Counts rows per Operation value in each table's staging table on oConnSQL. Any exception ends
  ''' the whole loop, so tables after the failing one keep the counts they had before the call.
  ''' </summary>
  Private Sub GetAddUpdateDeleteRecordCountSql(ByRef _Tables As QBTables)

    Dim errorTable As String = ""

    Try
      Dim sql As String = ""
      Dim add As String = "add"
      Dim update As String = "update"
      Dim delete As String = "delete"
      ' j follows the position of dr in GetTableList; every skip path adds one before Continue For
      ' so that GetTableList(j) in the Else branches addresses the same position as dr.
      Dim j As Integer

      j = 0

      For Each dr As QBTable In _Tables.GetTableList

        ' Tables are skipped here, and also for workerscompcode when gSDKDBVer is below 6, or when
        ' the task names tables and this one is not among them. Skipped tables keep their previous
        ' counts.
        If dr.SelectableVersion <= 0 Then 'If Entity is not applicable for this QBversion then continue
          j += 1
          Continue For
        End If

        If dr.TableNameDB = "workerscompcode" Then
          If gSDKDBVer < 6 Then
            j += 1
            Continue For
          End If
        End If

        'For Backup, restore
        If gTask.Tables.Count > 0 Then
          ' An empty gTask.Tables means every table is counted; a non-empty list restricts
          ' counting to the names it holds.
          If Not gTask.Tables.Contains(dr.Name) Then
            j += 1
            Continue For
          End If
        End If

        ' check, transaction and currency are quoted in brackets, so "check" becomes "[check]" in
        ' the query; errorTable is declared outside the Try so the Catch can name the table that
        ' failed.
        If dr.TableNameDB = "check" Or dr.TableNameDB = "transaction" Or dr.TableNameDB = "currency" Then
          errorTable = "[" & dr.TableNameDB & "]"
        Else
          errorTable = dr.TableNameDB
        End If

        If dr.InsertAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = 'add'"
          commandSQL = New SqlCommand(sql, oConnSQL)
          ' ExecuteScalar returns the single COUNT(*) value, for example 3 when three rows have
          ' Operation 'add'; it passes through the global gRecordAddCount before landing on the
          ' table.
          gRecordAddCount = commandSQL.ExecuteScalar()
          dr.InsertCount = gRecordAddCount
          commandSQL.Dispose()
        Else
          ' An operation the table does not allow gets a count of zero rather than being queried.
          _Tables.GetTableList(j).InsertCount = 0
        End If

        If dr.UpdateAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = 'update'"
          commandSQL = New SqlCommand(sql, oConnSQL)
          gRecordUpdateCount = commandSQL.ExecuteScalar()
          dr.UpdateCount = gRecordUpdateCount
          commandSQL.Dispose()
        Else
          _Tables.GetTableList(j).UpdateCount = 0
        End If

        If dr.DeleteAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = 'delete'"
          commandSQL = New SqlCommand(sql, oConnSQL)
          gRecordDeleteCount = commandSQL.ExecuteScalar()
          dr.DeleteCount = gRecordDeleteCount
          commandSQL.Dispose()
        Else
          _Tables.GetTableList(j).DeleteCount = 0
        End If

        If dr.RefreshAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = 'refresh'"
          commandSQL = New SqlCommand(sql, oConnSQL)
          gRecordRefreshCount = commandSQL.ExecuteScalar()
          dr.RefreshCount = gRecordRefreshCount
          commandSQL.Dispose()
        Else
          _Tables.GetTableList(j).RefreshCount = 0
        End If

        j += 1
      Next

    Catch ex As Exception
      ' The failing table's quoted name is both logged and passed to NewError.
      glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountSql: " & errorTable, gMyName, False)
      NewError(errorTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "")
    End Try
  End Sub

  ''' <summary>
  ''' Same walk and skip rules as the Sql helper, against oConnMySQL.
  ''' </summary>
  Private Sub GetAddUpdateDeleteRecordCountMySql(ByRef _Tables As QBTables)

    Dim errorTable As String = ""

    Try
      Dim sql As String = ""
      Dim add As String = "add"
      Dim update As String = "update"
      Dim delete As String = "delete"
      Dim refresh As String = "refresh"
      Dim j As Integer

      j = 0

      For Each dr As QBTable In _Tables.GetTableList

        If dr.SelectableVersion <= 0 Then 'If Entity is not applicable for this QBversion then continue
          j += 1
          Continue For
        End If

        If dr.TableNameDB = "workerscompcode" Then
          If gSDKDBVer < 6 Then
            j += 1
            Continue For
          End If
        End If

        'For Backup, restore
        If gTask.Tables.Count > 0 Then
          If Not gTask.Tables.Contains(dr.Name) Then
            j += 1
            Continue For
          End If
        End If

        ' MySQL quotes with backticks, and only check and transaction are quoted; currency is used
        ' bare here.
        If dr.TableNameDB = "check" Or dr.TableNameDB = "transaction" Then
          errorTable = "`" & dr.TableNameDB & "`"
        Else
          errorTable = dr.TableNameDB
        End If

        If dr.InsertAllows Then
          ' The Operation value is concatenated from the locals above, giving the same 'add',
          ' 'update', 'delete' and 'refresh' filters as the other dialects.
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & add & "'"
          commandMySQL = New MySqlCommand(sql, oConnMySQL)
          gRecordAddCount = commandMySQL.ExecuteScalar()
          dr.InsertCount = gRecordAddCount
          commandMySQL.Dispose()
        Else
          _Tables.GetTableList(j).InsertCount = 0
        End If

        If dr.UpdateAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & update & "'"
          commandMySQL = New MySqlCommand(sql, oConnMySQL)
          gRecordUpdateCount = commandMySQL.ExecuteScalar()
          dr.UpdateCount = gRecordUpdateCount
          commandMySQL.Dispose()
        Else
          _Tables.GetTableList(j).UpdateCount = 0
        End If

        If dr.DeleteAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & delete & "'"
          commandMySQL = New MySqlCommand(sql, oConnMySQL)
          gRecordDeleteCount = commandMySQL.ExecuteScalar()
          dr.DeleteCount = gRecordDeleteCount
          commandMySQL.Dispose()
        Else
          _Tables.GetTableList(j).DeleteCount = 0
        End If

        If dr.RefreshAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & refresh & "'"
          commandMySQL = New MySqlCommand(sql, oConnMySQL)
          gRecordRefreshCount = commandMySQL.ExecuteScalar()
          dr.RefreshCount = gRecordRefreshCount
          commandMySQL.Dispose()
        Else
          _Tables.GetTableList(j).RefreshAllows = False
        End If

        j += 1
      Next

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountMySql " & errorTable, gMyName, False)
      NewError(errorTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "")
    End Try
  End Sub

  ''' <summary>
  ''' Same walk and skip rules as the Sql helper, against oConnOracle.
  ''' </summary>
  Private Sub GetAddUpdateDeleteRecordCountOracle(ByRef _Tables As QBTables)

    Dim errorTable As String = ""

    Try
      Dim sql As String = ""
      Dim add As String = "add"
      Dim update As String = "update"
      Dim delete As String = "delete"
      Dim refresh As String = "refresh"
      Dim j As Integer

      j = 0

      For Each dr As QBTable In _Tables.GetTableList

        If dr.SelectableVersion <= 0 Then 'If Entity is not applicable for this QBversion then continue
          j += 1
          Continue For
        End If

        If dr.TableNameDB = "workerscompcode" Then
          If gSDKDBVer < 6 Then
            j += 1
            Continue For
          End If
        End If

        'For Backup, restore
        If gTask.Tables.Count > 0 Then
          If Not gTask.Tables.Contains(dr.Name) Then
            j += 1
            Continue For
          End If
        End If

        ' Oracle quotes nothing; the check entity is read from a table named checks, while every
        ' other table name is used as stored.
        If dr.TableNameDB = "check" Then
          errorTable = "checks"
        Else
          errorTable = dr.TableNameDB
        End If

        If dr.InsertAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & add & "'"
          commandOracle = New OracleCommand(sql, oConnOracle)
          gRecordAddCount = commandOracle.ExecuteScalar()
          dr.InsertCount = gRecordAddCount
          commandOracle.Dispose()
        Else
          _Tables.GetTableList(j).InsertCount = 0
        End If

        If dr.UpdateAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & update & "'"
          commandOracle = New OracleCommand(sql, oConnOracle)
          gRecordUpdateCount = commandOracle.ExecuteScalar()
          dr.UpdateCount = gRecordUpdateCount
          commandOracle.Dispose()
        Else
          _Tables.GetTableList(j).UpdateCount = 0
        End If

        If dr.DeleteAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & delete & "'"
          commandOracle = New OracleCommand(sql, oConnOracle)
          gRecordDeleteCount = commandOracle.ExecuteScalar()
          dr.DeleteCount = gRecordDeleteCount
          commandOracle.Dispose()
        Else
          _Tables.GetTableList(j).DeleteCount = 0
        End If

        If dr.RefreshAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & refresh & "'"
          commandOracle = New OracleCommand(sql, oConnOracle)
          gRecordRefreshCount = commandOracle.ExecuteScalar()
          dr.RefreshCount = gRecordRefreshCount
          commandOracle.Dispose()
        Else
          _Tables.GetTableList(j).RefreshCount = 0
        End If

        j += 1
      Next

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountOracle: " & errorTable, gMyName, False)
      NewError(errorTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "")
    End Try
  End Sub

  ''' <summary>
  ''' Same walk and skip rules as the Sql helper, against oConnAccess, with the same bracket
  ''' quoting.
  ''' </summary>
  Private Sub GetAddUpdateDeleteRecordCountAccess(ByRef _Tables As QBTables)

    Dim errorTable As String = ""

    Try
      Dim sql As String = ""
      Dim add As String = "add"
      Dim update As String = "update"
      Dim delete As String = "delete"
      Dim refresh As String = "refresh"
      Dim j As Integer

      j = 0

      For Each dr As QBTable In _Tables.GetTableList

        If dr.SelectableVersion <= 0 Then 'If Entity is not applicable for this QBversion then continue
          j += 1
          Continue For
        End If

        If dr.TableNameDB = "workerscompcode" Then
          If gSDKDBVer < 6 Then
            j += 1
            Continue For
          End If
        End If

        'For Backup, restore
        If gTask.Tables.Count > 0 Then
          If Not gTask.Tables.Contains(dr.Name) Then
            j += 1
            Continue For
          End If
        End If

        ' Access quotes check, transaction and currency in brackets, the same as SQL Server.
        If dr.TableNameDB = "check" Or dr.TableNameDB = "transaction" Or dr.TableNameDB = "currency" Then
          errorTable = "[" & dr.TableNameDB & "]"
        Else
          errorTable = dr.TableNameDB
        End If

        If dr.InsertAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & add & "'"
          commandAccess = New OleDbCommand(sql, oConnAccess)
          gRecordAddCount = commandAccess.ExecuteScalar()
          dr.InsertCount = gRecordAddCount
          commandAccess.Dispose()
        Else
          _Tables.GetTableList(j).InsertCount = 0
        End If

        If dr.UpdateAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & update & "'"
          commandAccess = New OleDbCommand(sql, oConnAccess)
          gRecordUpdateCount = commandAccess.ExecuteScalar()
          dr.UpdateCount = gRecordUpdateCount
          commandAccess.Dispose()
        Else
          _Tables.GetTableList(j).UpdateCount = 0
        End If

        If dr.DeleteAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & delete & "'"
          commandAccess = New OleDbCommand(sql, oConnAccess)
          gRecordDeleteCount = commandAccess.ExecuteScalar()
          dr.DeleteCount = gRecordDeleteCount
          commandAccess.Dispose()
        Else
          _Tables.GetTableList(j).DeleteCount = 0
        End If

        If dr.RefreshAllows Then
          sql = "SELECT COUNT(*) FROM " & errorTable & " WHERE Operation = '" & refresh & "'"
          commandAccess = New OleDbCommand(sql, oConnAccess)
          gRecordRefreshCount = commandAccess.ExecuteScalar()
          dr.RefreshCount = gRecordRefreshCount
          commandAccess.Dispose()
        Else
          _Tables.GetTableList(j).RefreshCount = 0
        End If

        j += 1
      Next

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: GetAddUpdateDeleteRecordCountAccess: " & errorTable, gMyName, False)
      NewError(errorTable, "GetAddUpdateDeleteRecordCountSql", ex.Message, "")
    End Try
  End Sub

#End Region

#Region "StatusUpdate"

  ''' <summary>
  ''' Records the outcome of a task run on both gTask and gTaskStatus, persists the status and
  ''' raises LoadConfigFile.
  ''' </summary>
  Public Sub StatusUpdate(_RunStatus As String)

    Try
      gTask.LastRunStatus = _RunStatus
      ' Only the exact string "Completed" marks the run as completed; any other status, including
      ' one reporting partial success, sets RunCompleted to False on both objects.
      If _RunStatus = "Completed" Then
        gTask.RunCompleted = True
        gTaskStatus.RunCompleted = True
      Else
        gTask.RunCompleted = False
        gTaskStatus.RunCompleted = False
      End If

      ' Date.Now().ToString writes the time in the current culture's format, so the stored text
      ' depends on the machine's regional settings.
      gTaskStatus.LastRun = Date.Now().ToString
      gTaskStatus.LastRunStatus = _RunStatus
      gTaskStatus.SetTablesNotRun(gTask.TablesNotRun)
      gTask.LastRunDateTime = Date.Now().ToString
      ' A task with RunTaskEvery of zero gets no next run calculated, and gTaskStatus.NextRun
      ' keeps whatever value it already had.
      If gTask.RunTaskEvery <> 0 Then
        gTask.CalculateNextTimeRun()
        gTaskStatus.NextRun = gTask.NextRunDateTime
      End If

      ' The stored statuses are reloaded before this one is merged in and saved, so the save
      ' writes the file's current entries plus this task's status rather than an older copy held
      ' in memory.
      gTaskStatuses.Load()
      gTaskStatuses.UpdateTaskStatuses(gTaskStatus)
      gTaskStatuses.Save()
      ' Raised only after the save, so handlers that reload the configuration see the new status.
      RaiseEvent LoadConfigFile()

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: StatusUpdate", gMyName, False)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Parses a 12-hour clock string of the form "h:mm AM" or "h:mm PM" into a 24-hour hour and
  ''' minutes, returned through the ByRef arguments.
  ''' </summary>
  Public Sub TimeSplitter(_time As String, ByRef _hour As Int32, ByRef _minutes As Int32)
    Try
      Dim _timeParts() As String, _minuteParts() As String
      _timeParts = Split(_time, ":")
      ' The hour and minute strings are converted to Int32 on assignment, so non-numeric text
      ' throws here and ends in the Catch.
      _hour = _timeParts(0)
      _minuteParts = Split(_timeParts(1), " ")
      _minutes = _minuteParts(0)
      ' "3:15 PM" gives hour 15 and minutes 15; "12:40 PM" stays 12 because of the < 12 test,
      ' "12:40 AM" gives 0, and other AM hours pass through unchanged.
      If _minuteParts(1) = "PM" And _hour < 12 Then _hour += 12
      If _minuteParts(1) = "AM" And _hour = 12 Then _hour = 0
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: TimeSplitter", gMyName, False)
      ' Any parse failure falls back to the current time. A 24-hour string such as "14:30" has no
      ' AM/PM part, so _minuteParts(1) throws and the result is the current hour and minute, not
      ' 14 and 30.
      _hour = Date.Now.Hour
      _minutes = Date.Now.Minute
    End Try

  End Sub

End Class
