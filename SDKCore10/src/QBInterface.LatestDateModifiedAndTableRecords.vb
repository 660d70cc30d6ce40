' Reads and writes the bookkeeping around a table sync, with one variant per database provider.
' GetLatestDateModified* scan the history table for the row of a given table and return its
' ModifiedDateTime, also storing it in gLatestDatetime. CheckIfTableHasRecords picks a provider
' variant that probes gCurrentTableNameDB for at least one row, sets gTableHasRecords and creates
' the table through gDatabaseDLL when the provider reports it missing.
' UpdateHistoryTable_ByTaskName picks a writer that replaces a table's history row with the
' outcome of a run. Every variant uses the shared provider connection and command fields, so the
' matching connection must already be open and gCurrentTableNameDB set before the record check
' runs.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

Partial Public Class QBInterface

#Region "Methods: AddUpdateToDatabaseBySQL"
    ''' <summary>
    ''' Returns the ModifiedDateTime of the first history row whose TableName equals either the name
    ''' passed in or its singular form, and copies the result into gLatestDatetime. No matching row,
    ''' a NULL date or a failed query all give DateTime.MinValue. For example, "checks" matches a
    ''' row named "checks" or "check", while "customers" is only compared with itself.
    ''' </summary>
    Private Function GetLatestDateModifiedTableMySQL(ByVal _tableName As String) As DateTime
        Dim reader As MySqlDataReader = Nothing

        Try
            Dim latestDateTime As DateTime
            Dim sQuery As String
            Dim tableNameDB As String
            Dim tableNameQB As String
            Dim foundTable As Boolean

            latestDateTime = DateTime.MinValue
            foundTable = False
            sQuery = ""
            tableNameDB = ""
            tableNameQB = ""
            tableNameDB = _tableName
            ' Only these three plural names have a singular alias. Any other name is left as
            ' given, so both comparisons below then test the same value.
            If _tableName = "checks" Then
                tableNameDB = "check"
            ElseIf _tableName = "transactions" Then
                tableNameDB = "transaction"
            ElseIf _tableName = "currencies" Then
                tableNameDB = "currency"
            End If

            ' The whole history table is read with no WHERE clause. Matching is done row by row in
            ' the loop, so the work grows with the number of history rows.
            sQuery = "SELECT * FROM history"
            commandMySQL = New MySqlCommand(sQuery, oConnMySQL)
            reader = commandMySQL.ExecuteReader()

            While reader.Read
                ' A failure on one row, such as a ModifiedDateTime that DateTime.Parse rejects, is
                ' logged and the scan moves on to the next row. latestDateTime keeps its
                ' earlier value.
                Try
                    If Not IsDBNull(reader("TableName")) Then
                        ' VB's Or evaluates both comparisons. A row matches if its TableName
                        ' equals either spelling.
                        If reader("TableName") = _tableName Or reader("TableName") = tableNameDB Then
                            If Not IsDBNull(reader("ModifiedDateTime")) Then
                                ' The column value is turned into a string and parsed with the
                                ' current culture. A value that does not parse throws into the
                                ' inner Catch.
                                latestDateTime = DateTime.Parse(reader("ModifiedDateTime"))
                            Else
                                latestDateTime = DateTime.MinValue
                            End If
                            ' The scan stops at the first matching row in the order the reader
                            ' returns rows. Dates are not compared across rows. A matching row
                            ' with a NULL date also ends the scan, and MinValue is returned.
                            Exit While
                        End If
                    End If

                Catch ex As Exception
                    glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableMySQL", gMyName, False)
                End Try
            End While

            ' gLatestDatetime is a side effect that callers can read later. It holds MinValue when
            ' no row matched.
            gLatestDatetime = latestDateTime
            reader.Close()
            Return latestDateTime

        Catch ex As Exception
            ' Reached when building the command, opening the reader or closing it fails. The
            ' global and the return value both fall back to MinValue, and the reader is closed
            ' only if it was created.
            gLatestDatetime = DateTime.MinValue
            glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableMySQL", gMyName, False)
            If reader IsNot Nothing Then reader.Close()
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Oracle counterpart of the MySQL lookup, using commandOracle over oConnOracle. It has the
    ''' same alias mapping, first-match rule, per-row error logging and MinValue fallbacks.
    ''' </summary>
    Private Function GetLatestDateModifiedTableOracle(ByVal _tableName As String) As DateTime
        Dim reader As OracleDataReader = Nothing

        Try
            Dim latestDateTime As DateTime
            Dim sQuery As String
            Dim tableNameDB As String
            Dim tableNameQB As String
            Dim foundTable As Boolean

            latestDateTime = DateTime.MinValue
            foundTable = False
            sQuery = ""
            tableNameDB = ""
            tableNameQB = ""
            tableNameDB = _tableName
            If _tableName = "checks" Then
                tableNameDB = "check"
            ElseIf _tableName = "transactions" Then
                tableNameDB = "transaction"
            ElseIf _tableName = "currencies" Then
                tableNameDB = "currency"
            End If

            sQuery = "SELECT * FROM history"
            commandOracle = New OracleCommand(sQuery, oConnOracle)
            reader = commandOracle.ExecuteReader()

            ' As in the MySQL variant, a bad row is logged and skipped, and the first matching row
            ' ends the loop.
            While reader.Read
                Try
                    If Not IsDBNull(reader("TableName")) Then
                        If reader("TableName") = _tableName Or reader("TableName") = tableNameDB Then
                            If Not IsDBNull(reader("ModifiedDateTime")) Then
                                latestDateTime = DateTime.Parse(reader("ModifiedDateTime"))
                            Else
                                latestDateTime = DateTime.MinValue
                            End If
                            Exit While
                        End If
                    End If

                Catch ex As Exception
                    glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableOracle", gMyName, False)
                End Try
            End While

            gLatestDatetime = latestDateTime
            reader.Close()
            Return latestDateTime

        Catch ex As Exception
            gLatestDatetime = DateTime.MinValue
            glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableOracle", gMyName, False)
            If reader IsNot Nothing Then reader.Close()
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Access counterpart using commandAccess over oConnAccess through OleDb. Matching, parsing and
    ''' fallback behaviour are the same as in the other two lookups.
    ''' </summary>
    Private Function GetLatestDateModifiedTableAccess(ByVal _tableName As String) As DateTime
        Dim reader As OleDbDataReader = Nothing

        Try
            Dim latestDateTime As DateTime
            Dim sQuery As String
            Dim tableNameDB As String
            Dim tableNameQB As String
            Dim foundTable As Boolean

            latestDateTime = DateTime.MinValue
            foundTable = False
            sQuery = ""
            tableNameDB = ""
            tableNameQB = ""
            tableNameDB = _tableName
            If _tableName = "checks" Then
                tableNameDB = "check"
            ElseIf _tableName = "transactions" Then
                tableNameDB = "transaction"
            ElseIf _tableName = "currencies" Then
                tableNameDB = "currency"
            End If

            sQuery = "SELECT * FROM history"
            commandAccess = New OleDbCommand(sQuery, oConnAccess)
            reader = commandAccess.ExecuteReader()

            While reader.Read
                Try
                    If Not IsDBNull(reader("TableName")) Then
                        If reader("TableName") = _tableName Or reader("TableName") = tableNameDB Then
                            If Not IsDBNull(reader("ModifiedDateTime")) Then
                                latestDateTime = DateTime.Parse(reader("ModifiedDateTime"))
                            Else
                                latestDateTime = DateTime.MinValue
                            End If
                            Exit While
                        End If
                    End If

                Catch ex As Exception
                    glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableAccess", gMyName, False)
                End Try
            End While

            gLatestDatetime = latestDateTime
            reader.Close()
            Return latestDateTime

        Catch ex As Exception
            gLatestDatetime = DateTime.MinValue
            glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableAccess", gMyName, False)
            If reader IsNot Nothing Then reader.Close()
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Sets gTableHasRecords for the table named in gCurrentTableNameDB. Provider variants may
    ''' create that table when it does not exist. Errors thrown inside a variant are handled there,
    ''' so this Catch only sees failures of the dispatch itself.
    ''' </summary>
    Private Sub CheckIfTableHasRecords()
        Try
            ' Access is handled by the OleDb (_Access) variant over oConnAccess. SQL Server and
            ' Azure share the SqlClient variant. For any other type nothing runs and
            ' gTableHasRecords keeps its previous value.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    CheckIfTableHasRecords_Access()
                Case DatabaseType.SQLServer
                    CheckIfTableHasRecords_SQLServer_Azure()
                Case DatabaseType.Azure
                    CheckIfTableHasRecords_SQLServer_Azure()
                Case DatabaseType.MySQL
                    CheckIfTableHasRecords_MySQL()
                Case DatabaseType.Oracle
                    CheckIfTableHasRecords_Oracle()
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckIfTableHasRecords", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs SELECT 1 against the current table through OleDb. It treats a returned value greater
    ''' than zero as "has records".
    ''' </summary>
    Private Sub CheckIfTableHasRecords_Access()
        Try
            Dim sQuery As String
            Dim tableNameDB As String
            Dim count As Object

            sQuery = ""
            tableNameDB = ""
            count = 0
            ' These three names are wrapped in brackets so that Access reads them as identifiers
            ' and not as SQL keywords. For example, "check" becomes "[check]". Other names are
            ' used unquoted.
            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Or gCurrentTableNameDB = "currency" Then
                tableNameDB = "[" + gCurrentTableNameDB + "]"
            Else
                tableNameDB = gCurrentTableNameDB
            End If

            sQuery = "SELECT 1 FROM " + tableNameDB
            commandAccess = New OleDbCommand(sQuery, oConnAccess)

            ' ExecuteScalar returns the first column of the first row, which is 1 when any row
            ' exists, or Nothing when the table is empty.
            count = commandAccess.ExecuteScalar()
            ' With late binding, Nothing compares as 0. A table with five rows gives 1 > 0, which
            ' is True. An empty table gives Nothing > 0, which is False.
            If count > 0 Then
                gTableHasRecords = True
            Else
                gTableHasRecords = False
            End If

        Catch ex As Exception
            ' A "cannot find the input table" error (3078) naming the table is taken to mean the
            ' table is missing. The table is then created, no error is logged and the table
            ' counts as empty. Every other error is logged and also leaves gTableHasRecords False.
            If TypeOf ex Is OleDbException AndAlso DirectCast(ex, OleDbException).Errors.Count > 0 AndAlso DirectCast(ex, OleDbException).Errors(0).SQLState = "3078" AndAlso ex.Message.Contains(gCurrentTableNameDB) Then
                ' The table is created under the current DbType and gConnectionString. It is not
                ' probed again, since a newly created table is taken to have no rows.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, gCurrentTableNameDB, gConnectionString)
                gTableHasRecords = False
                Return
            End If
            gTableHasRecords = False
            glog.LogEntry(gError, ex.Message + ". Method: CheckIfTableHasRecords_Access", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' SqlClient probe shared by SQL Server and Azure over oConnSQL. The bracket quoting and the
    ''' ExecuteScalar test work as in the Access variant.
    ''' </summary>
    Private Sub CheckIfTableHasRecords_SQLServer_Azure()
        Try
            Dim sQuery As String
            Dim tableNameDB As String
            Dim count As Object

            sQuery = ""
            tableNameDB = ""
            count = 0
            ' T-SQL accepts the same bracket quoting, so the reserved singular names are wrapped
            ' the same way as for Access.
            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Or gCurrentTableNameDB = "currency" Then
                tableNameDB = "[" + gCurrentTableNameDB + "]"
            Else
                tableNameDB = gCurrentTableNameDB
            End If

            sQuery = "SELECT 1 FROM " + tableNameDB
            commandSQL = New SqlCommand(sQuery, oConnSQL)

            count = commandSQL.ExecuteScalar()
            If count > 0 Then
                gTableHasRecords = True
            Else
                gTableHasRecords = False
            End If

        Catch ex As Exception
            ' SQL Server error 208 is "Invalid object name". It is treated as a missing table only
            ' when the message also names gCurrentTableNameDB. The table is then created, no error
            ' is logged and the table counts as empty.
            If TypeOf ex Is SqlException AndAlso DirectCast(ex, SqlException).Number = 208 AndAlso ex.Message.Contains(gCurrentTableNameDB) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, gCurrentTableNameDB, gConnectionString)
                gTableHasRecords = False
                Return
            End If
            gTableHasRecords = False
            glog.LogEntry(gError, ex.Message + ". Method: CheckIfTableHasRecords_SQLServer_Azure", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Oracle probe over oConnOracle. Unlike the other providers, it renames rather than quotes.
    ''' </summary>
    Private Sub CheckIfTableHasRecords_Oracle()
        Try
            Dim sQuery As String
            Dim tableNameDB As String
            Dim count As Object

            sQuery = ""
            tableNameDB = ""
            count = 0
            ' Only "check" is changed, to "checks". "transaction" and "currency" go into the query
            ' unquoted.
            If gCurrentTableNameDB = "check" Then
                tableNameDB = "checks"
            Else
                tableNameDB = gCurrentTableNameDB
            End If

            sQuery = "SELECT 1 FROM " + tableNameDB
            commandOracle = New OracleCommand(sQuery, oConnOracle)

            count = commandOracle.ExecuteScalar()
            If count > 0 Then
                gTableHasRecords = True
            Else
                gTableHasRecords = False
            End If

        Catch ex As Exception
            ' ORA-00942 is Oracle's "table or view does not exist". It is detected by message text
            ' alone, without checking that the message names this table. CreateTable receives
            ' gCurrentTableNameDB unchanged, not the renamed query name.
            If ex.Message.Contains("ORA-00942") Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, gCurrentTableNameDB, gConnectionString)
                gTableHasRecords = False
                Return
            End If
            gTableHasRecords = False
            glog.LogEntry(gError, ex.Message + ". Method: CheckIfTableHasRecords_Oracle", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' MySQL probe over oConnMySQL, using the same SELECT 1 and ExecuteScalar test.
    ''' </summary>
    Private Sub CheckIfTableHasRecords_MySQL()
        Try
            Dim sQuery As String
            Dim tableNameDB As String
            Dim count As Object

            sQuery = ""
            tableNameDB = ""
            count = 0
            ' MySQL quotes identifiers with backticks, so "check" becomes `check`.
            If gCurrentTableNameDB = "check" Or gCurrentTableNameDB = "transaction" Or gCurrentTableNameDB = "currency" Then
                tableNameDB = "`" + gCurrentTableNameDB + "`"
            Else
                tableNameDB = gCurrentTableNameDB
            End If

            sQuery = "SELECT 1 FROM " + tableNameDB
            commandMySQL = New MySqlCommand(sQuery, oConnMySQL)

            count = commandMySQL.ExecuteScalar()
            If count > 0 Then
                gTableHasRecords = True
            Else
                gTableHasRecords = False
            End If

        Catch ex As Exception
            ' MySQL error 1146 means the table doesn't exist. As with SQL Server, it triggers
            ' creation only when the message contains the table name.
            If TypeOf ex Is MySqlException AndAlso DirectCast(ex, MySqlException).Number = 1146 AndAlso ex.Message.Contains(gCurrentTableNameDB) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, gCurrentTableNameDB, gConnectionString)
                gTableHasRecords = False
                Return
            End If
            gTableHasRecords = False
            glog.LogEntry(gError, ex.Message + ". Method: CheckIfTableHasRecords_MySQL", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Routes a history write to the provider writer chosen by gDatabaseSchema.DbType. _taskName is
    ''' stored as the history row's TableName. The three time arguments are strings that the writers
    ''' convert. For a DbType not listed here, nothing is written.
    ''' </summary>
    Private Sub UpdateHistoryTable_ByTaskName(ByVal _taskName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer, ByVal _tableResult As String,
                                              ByVal _tableStartTime As String, ByVal _tableEndTime As String, ByVal _tableModifiedDateTime As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    UpdateHistoryTableAccess_ByTaskName(_taskName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, _tableModifiedDateTime)
                Case DatabaseType.SQLServer
                    UpdateHistoryTableSql_Azure_ByTaskName(_taskName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, _tableModifiedDateTime)
                Case DatabaseType.Azure
                    UpdateHistoryTableSql_Azure_ByTaskName(_taskName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, _tableModifiedDateTime)
                Case DatabaseType.MySQL
                    UpdateHistoryTableMySQL_ByTaskName(_taskName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, _tableModifiedDateTime)
                Case DatabaseType.Oracle
                    UpdateHistoryTableOracle_ByTaskName(_taskName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, _tableModifiedDateTime)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: UpdateHistoryTable_ByTaskName", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' SqlClient version used for SQL Server and Azure. It deletes then inserts, and the two
    ''' commands are separate, with no transaction around them.
    ''' </summary>
    Private Sub UpdateHistoryTableSql_Azure_ByTaskName(ByVal _taskName As String, ByVal _operation As String, ByVal _Added As Integer, ByVal _Updated As Integer, ByVal _Deleted As Integer, ByVal _tableResult As String,
                                                    ByVal _tableStartTime As String, ByVal _tableEndTime As String, ByVal _tableModifiedDateTime As String)
        Try
            'Update History Table - Table Name
            Dim recordsDeleted As Integer
            recordsDeleted = 0

            ' Clears every earlier history row with this TableName. Together with the insert
            ' below, this method leaves a single row per name, and that row is the one the
            ' GetLatestDateModified lookups find first.
            Dim sqlUpdate As String = "DELETE FROM history WHERE TableName=@TableName"
            commandSQL = New SqlCommand(sqlUpdate, oConnSQL)

            ' The With block sets Connection and CommandText again, to the same values the
            ' constructor already received, and replaces any parameters.
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlUpdate
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _taskName)
            End With

            recordsDeleted = commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

            Dim sQuery As String
            Dim sColumn As String
            Dim sColumnParameter As String
            Dim compConnectionFilePath As String
            Dim windowsUser As String

            sQuery = ""
            sColumn = ""
            sColumnParameter = ""
            ' The company file path comes from the current task, and the user is the Windows
            ' account running the process. Either one is written only when it is not empty.
            compConnectionFilePath = gTask.CompanyFilePath
            windowsUser = Environment.UserName

            ' The column list and the matching parameter list are built side by side. Each column
            ' after TableName is appended with a leading comma, so both lists stay in the same
            ' order.
            sQuery = "INSERT INTO history ( "

            commandSQL = New SqlCommand
            With commandSQL
                .Parameters.Clear()

                If _taskName <> "" Then
                    .Parameters.AddWithValue("@TableName", _taskName)
                    sColumn = sColumn + "TableName"
                    sColumnParameter = sColumnParameter + "@TableName"
                End If

                ' ModifiedDateTime is always written. The string is first reformatted by
                ' gXmlBuilder.QBFormatDateTime and then converted. A value that cannot be
                ' converted throws to the Catch before the insert runs, while the delete above has
                ' already run.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableModifiedDateTime)))
                sColumn = sColumn + ",ModifiedDateTime"
                sColumnParameter = sColumnParameter + ",@ModifiedDateTime"

                ' When the path is empty, the column is left out of the INSERT rather than written
                ' as NULL. WindowsUser below follows the same rule.
                If compConnectionFilePath <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", compConnectionFilePath)
                    sColumn = sColumn + ",CompanyFilePath"
                    sColumnParameter = sColumnParameter + ",@CompanyFilePath"
                End If
                If windowsUser <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", windowsUser)
                    sColumn = sColumn + ",WindowsUser"
                    sColumnParameter = sColumnParameter + ",@WindowsUser"
                End If
                ' LSOperation is always in the column list. An empty operation string is stored as
                ' NULL.
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", DBNull.Value)
                End If
                sColumn = sColumn + ",LSOperation"
                sColumnParameter = sColumnParameter + ",@LSOperation"

                ' A count of zero is stored as NULL, not 0. For example, _Added = 3 writes 3 and
                ' _Added = 0 writes NULL. RowsUpdated and RowsDeleted follow the same rule.
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", DBNull.Value)
                End If
                sColumn = sColumn + ",RowsAdded"
                sColumnParameter = sColumnParameter + ",@RowsAdded"

                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", DBNull.Value)
                End If
                sColumn = sColumn + ",RowsUpdated"
                sColumnParameter = sColumnParameter + ",@RowsUpdated"

                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", DBNull.Value)
                End If
                sColumn = sColumn + ",RowsDeleted"
                sColumnParameter = sColumnParameter + ",@RowsDeleted"

                ' Empty start and end times become NULL. Other values go through the same
                ' QBFormatDateTime-then-Convert.ToDateTime path as ModifiedDateTime.
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", DBNull.Value)
                End If
                sColumn = sColumn + ",StartRunningDateTime"
                sColumnParameter = sColumnParameter + ",@StartRunningDateTime"

                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", DBNull.Value)
                End If
                sColumn = sColumn + ",EndRunningDateTime"
                sColumnParameter = sColumnParameter + ",@EndRunningDateTime"

                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", DBNull.Value)
                End If
                sColumn = sColumn + ",RunningResult"
                sColumnParameter = sColumnParameter + ",@RunningResult"

                ' When every optional value is present, the result is "INSERT INTO history (
                ' TableName,ModifiedDateTime,CompanyFilePath,WindowsUser,LSOperation,RowsAdded,RowsUpdated,RowsDeleted,StartRunningDateTime,EndRunningDateTime,RunningResult
                ' ) VALUES ( @TableName,@ModifiedDateTime,... )".
                sQuery = sQuery + sColumn + " ) VALUES ( " + sColumnParameter + " )"

                ' The connection and text are set after the parameter loop, because the final SQL
                ' is only known once every optional column has been decided.
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sQuery
            End With

            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
            ' The logged counts come from the globals gRowsAdded, gRowsUpdated and gRowsDeleted,
            ' not from the _Added, _Updated and _Deleted values just written.
            glog.LogEntry(gInfo, "Table name: " + _taskName + ". History table was updated. RowsAdded:" + gRowsAdded.ToString + ". RowsUpdated:" + gRowsUpdated.ToString + ". RowsDeleted:" + gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            ' Any failure in the delete, the conversions or the insert ends here. Only the log
            ' entry is written, and the caller is not told.
            glog.LogEntry(gError, ex.Message + ". Method: UpdateHistoryTableSql_Azure", gMyName, False)
        End Try
    End Sub
#End Region


End Class
