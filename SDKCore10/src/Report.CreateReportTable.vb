Imports Enumerations
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient

Partial Public Class Report

#Region "CreateReportTable"

    ''' <summary>
    ''' The names the report table holds, in order: one per entry of columnDescList (named by
    ''' CreateColDBName), whose last three entries, added by WalkReportRet, are RowCategory,
    ''' RowDataType and RowDataValue. gColDBNameList is left holding these names; the standardized
    ''' inserts put the three row columns in the last three positions of that count. With
    ''' _standardized the table columns are col1 to colN instead.
    ''' </summary>
    Private Function ReportTableColumns(_standardized As Boolean) As List(Of String)
        ' A new list is assigned before CreateColDBName runs, so each call starts from an empty
        ' name list and the count below holds only this report's names.
        gColDBNameList = New List(Of String)
        CreateColDBName()
        Dim columns As New List(Of String)
        ' The loop counts from 1 so standardized names start at col1, while the other branch reads
        ' index i - 1; with three names this gives col1, col2, col3 or the three names themselves.
        ' With no names the returned list is empty.
        For i As Integer = 1 To gColDBNameList.Count
            If _standardized Then
                columns.Add("col" & i)
            Else
                columns.Add(gColDBNameList(i - 1))
            End If
        Next
        Return columns
    End Function

    ''' <summary>
    ''' Each wrapper pair differs only in the flag passed to ReportTableColumns, giving every
    ''' database type a plain entry point and a standardized one that share the same create method.
    ''' </summary>
    Private Sub CreateReportTableMySQLServer()
        CreateReportTableOnMySQLServer(ReportTableColumns(False))
    End Sub
    Private Sub CreateReportTableStandardizeColumnsMySQLServer()
        CreateReportTableOnMySQLServer(ReportTableColumns(True))
    End Sub
    Private Sub CreateReportTableSqlServer()
        CreateReportTableOnSqlServer(ReportTableColumns(False))
    End Sub
    Private Sub CreateReportTableStandardizeColumnsSqlServer()
        CreateReportTableOnSqlServer(ReportTableColumns(True))
    End Sub
    Private Sub CreateReportTableAccess()
        CreateReportTableOnAccess(ReportTableColumns(False))
    End Sub
    Private Sub CreateReportTableStandardizeColumnsAccess()
        CreateReportTableOnAccess(ReportTableColumns(True))
    End Sub
    Private Sub CreateReportTableOracle()
        CreateReportTableOnOracle(ReportTableColumns(False))
    End Sub
    ''' <summary>
    ''' SendReportDataToDatabaseOracle writes the report's own column names in either mode, so the
    ''' Oracle table takes them too.
    ''' </summary>
    Private Sub CreateReportTableStandardizeColumnsOracle()
        CreateReportTableOnOracle(ReportTableColumns(False))
    End Sub

    ''' <summary>
    ''' Every column holds text and allows NULL. An existing table is dropped and created again,
    ''' unless AppendReportToExistingTables is set: then it is kept as it is and the rows are added
    ''' to it. Table and column names can't be parameters; they come from CorrectFieldName.
    ''' </summary>
    Private Sub CreateReportTableOnMySQLServer(_columns As List(Of String))
        ' sqlStmt is declared outside the Try so the Catch can log the statement that was running
        ' when the exception was thrown.
        Dim sqlStmt As String = ""
        Try
            ' DATABASE() limits the check to the connection's current schema, so a table with the
            ' same name in another schema does not count as existing.
            sqlStmt = "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = @TableName"
            commandMySQL = New MySqlCommand(sqlStmt, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@TableName", DatabaseTableName)
            ' ExecuteScalar returns the COUNT(*) result as an Object, and Convert.ToInt32 turns it
            ' into an Integer; any value above 0 means the table exists.
            Dim exists As Boolean = Convert.ToInt32(commandMySQL.ExecuteScalar()) > 0
            commandMySQL.Dispose()
            ' When the table exists and appending is on, the method returns before the drop and
            ' create, so rows go into the existing table's columns, whatever they are.
            If exists And ReportFilters.AppendReportToExistingTables Then Exit Sub
            If exists Then
                sqlStmt = "DROP TABLE " & DatabaseTableName
                commandMySQL = New MySqlCommand(sqlStmt, oConnMySQL)
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            End If
            ' Each name becomes one column definition joined by commas; for example, col1 and col2
            ' give "CREATE TABLE name ( col1 TEXT NULL, col2 TEXT NULL )".
            sqlStmt = "CREATE TABLE " & DatabaseTableName & " ( " & String.Join(", ", _columns.Select(Function(c) c & " TEXT NULL")) & " )"
            commandMySQL = New MySqlCommand(sqlStmt, oConnMySQL)
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As System.Exception
            ' The exception is logged and recorded with NewError but not rethrown, so the caller
            ' carries on. The method name in the message is the plain wrapper's name, even when
            ' the standardized wrapper made the call.
            glog.LogEntry(gError, ex.Message & ". Method: CreateReportTableMySQLServer. Query: " & sqlStmt, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTableMySQLServer", ex.Message, "")
        End Try
    End Sub

    Private Sub CreateReportTableOnSqlServer(_columns As List(Of String))
        Dim sqlStmt As String = ""
        Try
            ' The only filter is TABLE_NAME, so a table with this name in any schema of the
            ' current database counts as existing.
            sqlStmt = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @TableName"
            commandSQL = New SqlCommand(sqlStmt, oConnSQL)
            commandSQL.Parameters.AddWithValue("@TableName", DatabaseTableName)
            Dim exists As Boolean = Convert.ToInt32(commandSQL.ExecuteScalar()) > 0
            commandSQL.Dispose()
            If exists And ReportFilters.AppendReportToExistingTables Then Exit Sub
            If exists Then
                sqlStmt = "DROP TABLE " & DatabaseTableName
                commandSQL = New SqlCommand(sqlStmt, oConnSQL)
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            End If
            ' Every column is NVARCHAR(MAX), so each value is stored as Unicode text of any
            ' length.
            sqlStmt = "CREATE TABLE " & DatabaseTableName & " ( " & String.Join(", ", _columns.Select(Function(c) c & " NVARCHAR(MAX) NULL")) & " )"
            commandSQL = New SqlCommand(sqlStmt, oConnSQL)
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: CreateReportTableSqlServer. Query: " & sqlStmt, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTableSqlServer", ex.Message, "")
        End Try
    End Sub

    Private Sub CreateReportTableOnAccess(_columns As List(Of String))
        Dim sqlStmt As String = ""
        Try
            ' The restriction array holds catalog, schema, table name and table type in that
            ' order. Nothing leaves a slot unrestricted, and "TABLE" keeps views and system tables
            ' out of the match.
            Dim schema As DataTable = oConnAccess.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, DatabaseTableName, "TABLE"})
            ' No command is created for the existence check, because the schema query runs
            ' directly on the connection.
            Dim exists As Boolean = schema IsNot Nothing AndAlso schema.Rows.Count > 0
            If exists And ReportFilters.AppendReportToExistingTables Then Exit Sub
            If exists Then
                sqlStmt = "DROP TABLE " & DatabaseTableName
                commandAccess = New OleDbCommand(sqlStmt, oConnAccess)
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            End If
            ' MEMO is used instead of Access TEXT, which is limited to 255 characters.
            sqlStmt = "CREATE TABLE " & DatabaseTableName & " ( " & String.Join(", ", _columns.Select(Function(c) c & " MEMO")) & " )"
            commandAccess = New OleDbCommand(sqlStmt, oConnAccess)
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: CreateReportTableAccess. Query: " & sqlStmt, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTableAccess", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Oracle keeps unquoted names in upper case, so the look-up compares the upper-case name.
    ''' </summary>
    Private Sub CreateReportTableOnOracle(_columns As List(Of String))
        Dim sqlStmt As String = ""
        Try
            ' user_tables lists only tables owned by the connected user, so a table with this name
            ' in another schema is not found and is not dropped.
            sqlStmt = "SELECT COUNT(*) FROM user_tables WHERE table_name = :TableName"
            commandOracle = New OracleCommand(sqlStmt, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter("TableName", UCase(DatabaseTableName)))
            Dim exists As Boolean = Convert.ToInt32(commandOracle.ExecuteScalar()) > 0
            commandOracle.Dispose()
            If exists And ReportFilters.AppendReportToExistingTables Then Exit Sub
            If exists Then
                sqlStmt = "DROP TABLE " & DatabaseTableName
                commandOracle = New OracleCommand(sqlStmt, oConnOracle)
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            End If
            ' Each VARCHAR2(4000) column holds at most 4000 units of text, so a longer report
            ' value will not fit.
            sqlStmt = "CREATE TABLE " & DatabaseTableName & " ( " & String.Join(", ", _columns.Select(Function(c) c & " VARCHAR2(4000) NULL")) & " )"
            commandOracle = New OracleCommand(sqlStmt, oConnOracle)
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As System.Exception
            ' As in the other create methods, the error is logged and recorded but not rethrown.
            glog.LogEntry(gError, ex.Message & ". Method: CreateReportTableOracle. Query: " & sqlStmt, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTableOracle", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
