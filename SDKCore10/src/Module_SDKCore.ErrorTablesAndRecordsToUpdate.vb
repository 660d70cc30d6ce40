' Writes the error entries gathered in gErrorList into error_table one row at a time on SQL
' Server, MySQL or Oracle, and returns open data readers over the rows of a named table that are
' flagged for syncing, updating or refreshing. Each public function reads gDatabaseSchema.DbType
' and hands off to a private function for that provider. That function builds a SELECT on the
' module's shared connection, stores the command and reader in shared module fields, and returns
' the reader as Object. On failure, the writers and the fetchers all log through glog, record the
' failure with NewError, and clear gConnectionOpen when the exception message contains
' "Connection". NewErrorList replaces the list that the writers read, and nothing else in this
' file empties it.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Reflection
Imports System.IO
Imports System.Data.Common
Imports System.Security.Cryptography
Imports IxlaTra
Imports LSSchedulerServerController
Imports Oracle.ManagedDataAccess.Client


Partial Module Module_SDKCore


    'General Database Connections and Commands

#Region "Errors Section Database"
    ''' <summary>
    ''' Inserts one error_table row for each entry of gErrorList over oConnSQL, naming only the
    ''' columns whose values are non-empty; columns left out take whatever the table supplies. The
    ''' whole loop sits inside one Try, so the first row that fails stops all later rows, and the
    ''' logged query is the failing row's text.
    ''' </summary>
    Private Sub PopulateErrorTablesSqlServer()
        Dim query As String = ""
        Dim columnsList As String = ""
        Dim parametersList As String = ""

        Try
            For Each err As ErrorClass In gErrorList
                ' Both lists are reset for each entry because each error may have a different set
                ' of non-empty fields.
                columnsList = ""
                parametersList = ""
                query = "INSERT INTO error_table ( "
                ' A new command is created for each row; the shared commandSQL field is
                ' overwritten on each iteration and disposed once its insert has run.
                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    'Create Insert Query.
                    If err.TimeCreated <> "" Then
                        ' Convert.ToDateTime parses the text with the current culture, so a
                        ' timestamp it cannot parse raises a FormatException, which ends the whole
                        ' loop in the outer Catch.
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(err.TimeCreated))
                        columnsList += "TimeCreated"
                        parametersList += "@TimeCreated"
                    End If

                    If err.IDKEY <> "" Then
                        .Parameters.AddWithValue("@IDKEY", err.IDKEY)
                        ' Every column after TimeCreated is added with a leading comma whether or
                        ' not TimeCreated was written; the TrimStart below removes the stray
                        ' comma.
                        columnsList += ",IDKEY"
                        parametersList += ",@IDKEY"
                    End If

                    If err.TableName <> "" Then
                        .Parameters.AddWithValue("@TableName", err.TableName)
                        columnsList += ",TableName"
                        parametersList += ",@TableName"
                    End If

                    If err.FunctionFail <> "" Then
                        .Parameters.AddWithValue("@FunctionFail", err.FunctionFail)
                        columnsList += ",FunctionFail"
                        parametersList += ",@FunctionFail"
                    End If

                    If err.ErrorMessage <> "" Then
                        .Parameters.AddWithValue("@ErrorMessage", err.ErrorMessage)
                        columnsList += ",ErrorMessage"
                        parametersList += ",@ErrorMessage"
                    End If

                    ' Example: with TimeCreated empty, IDKEY "7" and ErrorMessage "x", columnsList
                    ' is ",IDKEY,ErrorMessage" and becomes "IDKEY,ErrorMessage", giving INSERT
                    ' INTO error_table ( IDKEY,ErrorMessage ) VALUES ( @IDKEY,@ErrorMessage ).
                    ' Column and parameter names are appended in the same branches, so their order
                    ' always matches.
                    query += columnsList.TrimStart(","c) + " ) VALUES ( " + parametersList.TrimStart(","c) + " )"

                    ' The insert runs on the shared oConnSQL, which has to be open already; this
                    ' method never opens or closes it, and ExecuteNonQuery throws on a closed
                    ' connection.
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Next

        Catch ex As Exception
            ' query still holds the text of the row being processed, so the log shows which insert
            ' failed; if gErrorList is Nothing, the For Each throws before any text is built and
            ' the logged query is empty.
            glog.LogEntry(gError, ex.Message + ". Method: PopulateErrorTablesSqlServer. Query: " + query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesSqlServer", ex.Message, "")
            ' This substring test is case-sensitive, so only a message containing "Connection"
            ' with that capitalisation marks the shared connection as closed for other code that
            ' reads gConnectionOpen.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same dynamic insert as the SQL Server writer and runs it over oConnMySQL, but
    ''' gives each row its own Try.
    ''' </summary>
    Private Sub PopulateErrorTablesMySQLServer()
        Dim query As String = ""
        Dim columnsList As String = ""
        Dim parametersList As String = ""

        Try
            For Each err As ErrorClass In gErrorList
                ' This per-row Try keeps an exception from building or running one insert inside
                ' its own iteration, so later entries are still attempted.
                Try
                    columnsList = ""
                    parametersList = ""
                    query = "INSERT INTO error_table ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        'Create Insert Query.
                        If err.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(err.TimeCreated))
                            columnsList += "TimeCreated"
                            parametersList += "@TimeCreated"
                        End If

                        If err.IDKEY <> "" Then
                            .Parameters.AddWithValue("@IDKEY", err.IDKEY)
                            columnsList += ",IDKEY"
                            parametersList += ",@IDKEY"
                        End If

                        If err.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", err.TableName)
                            columnsList += ",TableName"
                            parametersList += ",@TableName"
                        End If

                        If err.FunctionFail <> "" Then
                            .Parameters.AddWithValue("@FunctionFail", err.FunctionFail)
                            columnsList += ",FunctionFail"
                            parametersList += ",@FunctionFail"
                        End If

                        If err.ErrorMessage <> "" Then
                            .Parameters.AddWithValue("@ErrorMessage", err.ErrorMessage)
                            columnsList += ",ErrorMessage"
                            parametersList += ",@ErrorMessage"
                        End If

                        query += columnsList.TrimStart(","c) + " ) VALUES ( " + parametersList.TrimStart(","c) + " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                Catch ex As Exception
                    ' A message with this text leads to Continue For; any other message also
                    ' leaves the Catch without logging, so the loop moves on to the next entry
                    ' either way.
                    If ex.Message.Contains("The given key was not present in the dictionary") Then
                        'Its Ok, this happens when the database does not have one of the columns
                        Continue For
                    End If
                End Try
            Next

        Catch ex As Exception
            ' Reached only by failures outside the per-row Try, such as gErrorList being Nothing
            ' when the For Each starts.
            glog.LogEntry(gError, ex.Message + ". Method: PopulateErrorTablesMySQLServer. Query: " + query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesMySQLServer", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Oracle version of the writer over oConnOracle; placeholders use the colon prefix Oracle
    ''' expects, while the parameter objects are named without it.
    ''' </summary>
    Private Sub PopulateErrorTablesOracle()
        Dim query As String = ""
        Dim columnsList As String = ""
        Dim parametersList As String = ""

        Try
            For Each err As ErrorClass In gErrorList
                columnsList = ""
                parametersList = ""
                query = "INSERT INTO error_table ( "
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()

                    'Create Insert Query.
                    If err.TimeCreated <> "" Then
                        ' ODP.NET binds parameters by position unless BindByName is set, and
                        ' nothing here sets it, so each Parameters.Add has to stay in the same
                        ' order as its placeholder in parametersList; adding one out of order
                        ' would put values into the wrong columns.
                        .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(err.TimeCreated)))
                        columnsList += "TimeCreated"
                        parametersList += ":TimeCreated"
                    End If

                    If err.IDKEY <> "" Then
                        .Parameters.Add(New OracleParameter("IDKEY", err.IDKEY))
                        columnsList += ",IDKEY"
                        parametersList += ",:IDKEY"
                    End If

                    If err.TableName <> "" Then
                        .Parameters.Add(New OracleParameter("TableName", err.TableName))
                        columnsList += ",TableName"
                        parametersList += ",:TableName"
                    End If

                    If err.FunctionFail <> "" Then
                        .Parameters.Add(New OracleParameter("FunctionFail", err.FunctionFail))
                        columnsList += ",FunctionFail"
                        parametersList += ",:FunctionFail"
                    End If

                    If err.ErrorMessage <> "" Then
                        .Parameters.Add(New OracleParameter("ErrorMessage", err.ErrorMessage))
                        columnsList += ",ErrorMessage"
                        parametersList += ",:ErrorMessage"
                    End If

                    ' Trimmed the same way as the SQL Server case; for example, if only
                    ' FunctionFail and ErrorMessage are present, the result is (
                    ' FunctionFail,ErrorMessage ) VALUES ( :FunctionFail,:ErrorMessage ).
                    query += columnsList.TrimStart(","c) + " ) VALUES ( " + parametersList.TrimStart(","c) + " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With

                ' As with SQL Server, one failing row exits the loop, and the remaining entries
                ' are not written by this call.
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: PopulateErrorTablesOracle. Query: " + query, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Assigns a new list instead of clearing the old one, so any holder of the old reference keeps
    ''' its entries; the writers read whatever gErrorList points to when they run.
    ''' </summary>
    Public Sub NewErrorList()
        gErrorList = New List(Of ErrorClass)()
    End Sub
#End Region

#Region "Generic Section for Database"
    ''' <summary>
    ''' Returns an open provider-specific reader over rows whose LSData is 'TBR', boxed as Object,
    ''' so the caller must cast it to the reader type that matches gDatabaseSchema.DbType. Azure
    ''' shares the SQL Server path, and an unrecognised type or a failure returns Nothing.
    ''' </summary>
    Public Function GetDataForRecordsNotSyncedByTableName(_tableNameDB As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataForRecordsNotSyncedByTableNameAccess(_tableNameDB)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataForRecordsNotSyncedByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataForRecordsNotSyncedByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataForRecordsNotSyncedByTableNameMySql(_tableNameDB)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataForRecordsNotSyncedByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            ' The provider functions catch their own exceptions, so this Catch sees only failures
            ' in the dispatch itself, such as gDatabaseSchema being Nothing.
            glog.LogEntry(gError, ex.Message + ". Method: GetDataForRecordsNotSyncedByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataForRecordsNotSyncedByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs SELECT * with the 'TBR' filter on oConnSQL and returns the reader still open; the
    ''' caller owns closing it. While it is open, SqlClient refuses other commands on the same
    ''' connection unless multiple active result sets are enabled.
    ''' </summary>
    Private Function GetDataForRecordsNotSyncedByTableNameSql(_tableNameDB As String) As SqlDataReader
        Dim strSQL As String

        Try


            Dim tableNameWithSquareBrackets As String = ""

            ' Cleared first so that, when ExecuteReader fails, the Catch returns Nothing and not a
            ' reader left over from an earlier call.
            dataReaderSql = Nothing
            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            ' The table name is joined directly into the statement, so it has to be a bare table
            ' name; for example, "check" yields SELECT * FROM [check] WHERE LSData = 'TBR'.
            strSQL = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE LSData = 'TBR'"

            commandSQL = New SqlCommand(strSQL, oConnSQL)

            dataReaderSql = commandSQL.ExecuteReader

            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataForRecordsNotSyncedByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataForRecordsNotSyncedByTableNameSql",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' dataReaderSql was reset to Nothing before the query, and ExecuteReader is the last
            ' step that can throw, so this returns Nothing.
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' Access version over OleDb; Access also quotes identifiers with square brackets, so the same
    ''' three names are bracketed.
    ''' </summary>
    Private Function GetDataForRecordsNotSyncedByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Dim query As String = ""

        Try


            Dim tableNameWithSquareBrackets As String = ""

            dataReaderAccess = Nothing

            Dim Operation As String = "TBR"

            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            ' For example, "transaction" gives SELECT * FROM [transaction] WHERE LSData = 'TBR'.
            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE LSData = '" + Operation + "'"

            commandAccess = New OleDbCommand(query, oConnAccess)

            dataReaderAccess = commandAccess.ExecuteReader

            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataForRecordsNotSyncedByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataForRecordsNotSyncedByTableNameAccess",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' Returns Nothing on failure for the same reason as the SQL Server version, since
            ' dataReaderAccess was cleared before the query.
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle version; only "check" is renamed, to the checks table, and no name is quoted, so
    ''' "transaction" and "currency" are used as given.
    ''' </summary>
    Private Function GetDataForRecordsNotSyncedByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderOracle = Nothing

            Dim Operation = "TBR"

            'The table check is stored as checks in Oracle
            If _tableNameDB = "check" Then
                tableNameWithSquareBrackets = "checks"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            ' For example, "check" gives SELECT * FROM checks WHERE LSData = 'TBR'; Oracle folds
            ' an unquoted identifier to upper case, so the name matches tables that were created
            ' unquoted regardless of case.
            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE LSData = '" + Operation + "'"

            commandOracle = New OracleCommand(query, oConnOracle)

            dataReaderOracle = commandOracle.ExecuteReader

            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataForRecordsNotSyncedByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataForRecordsNotSyncedByTableNameOracle",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' MySQL version; the three names are wrapped in backticks, MySQL's identifier quote, for
    ''' example `check`.
    ''' </summary>
    Private Function GetDataForRecordsNotSyncedByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderMySql = Nothing

            Dim Operation As String = "TBR"

            'MySql quotes these table names with ` on each side
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "`" + _tableNameDB + "`"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE LSData = '" + Operation + "'"

            commandMySQL = New MySqlCommand(query, oConnMySQL)

            ' The reader stays open on oConnMySQL, and Connector/NET allows only one open reader
            ' per connection, so the caller has to close it before running the next command there.
            dataReaderMySql = commandMySQL.ExecuteReader

            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataForRecordsNotSyncedByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataForRecordsNotSyncedByTableNameMySql",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Uses the same dispatch as GetDataForRecordsNotSyncedByTableName, but the provider functions
    ''' filter on Operation = 'update' instead of LSData; the same Object return and Nothing on
    ''' failure apply.
    ''' </summary>
    Public Function GetDataRecordsToUpdateByTableName(_tableNameDB As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetDataRecordsToUpdateByTableNameAccess(_tableNameDB)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetDataRecordsToUpdateByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.Azure
                    Return GetDataRecordsToUpdateByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.MySQL
                    Return GetDataRecordsToUpdateByTableNameMySql(_tableNameDB)
                Case Enumerations.DatabaseType.Oracle
                    Return GetDataRecordsToUpdateByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: GetDataRecordsToUpdateByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the SQL Server not-synced query, with the Operation column as the filter.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameSql(_tableNameDB As String) As SqlDataReader
        Dim strSQL As String

        Try


            Dim tableNameWithSquareBrackets As String = ""

            dataReaderSql = Nothing
            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            ' For example, "currency" gives SELECT * FROM [currency] WHERE Operation = 'update';
            ' whether 'Update' would also match depends on the column's collation.
            strSQL = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = 'update'"

            commandSQL = New SqlCommand(strSQL, oConnSQL)

            dataReaderSql = commandSQL.ExecuteReader

            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataRecordsToUpdateByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameSql",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' Access 'update' query; the value is held in Operation and placed inside the quoted literal.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderAccess = Nothing

            Dim Operation As String = "update"

            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = '" + Operation + "'"

            commandAccess = New OleDbCommand(query, oConnAccess)

            dataReaderAccess = commandAccess.ExecuteReader

            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataRecordsToUpdateByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameAccess",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle 'update' query with the check-to-checks rename; Oracle compares string literals
    ''' case-sensitively by default, so only rows holding exactly 'update' match.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderOracle = Nothing

            Dim Operation = "update"
            'The table check is stored as checks in Oracle
            If _tableNameDB = "check" Then
                tableNameWithSquareBrackets = "checks"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = '" + Operation + "'"

            commandOracle = New OracleCommand(query, oConnOracle)

            dataReaderOracle = commandOracle.ExecuteReader

            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataRecordsToUpdateByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameOracle",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' MySQL 'update' query, with backtick quoting for the three names.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderMySql = Nothing

            Dim Operation As String = "update"
            'MySql quotes these table names with ` on each side
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "`" + _tableNameDB + "`"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = '" + Operation + "'"

            commandMySQL = New MySqlCommand(query, oConnMySQL)

            dataReaderMySql = commandMySQL.ExecuteReader

            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetDataRecordsToUpdateByTableNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameMySql",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' Returns Nothing on failure, since dataReaderMySql was cleared before ExecuteReader.
            Return dataReaderMySql
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a query for rows whose Operation is 'refresh', shaped like the other two
    ''' dispatchers: Azure goes down the SQL Server path, and an unrecognised type or a dispatch
    ''' failure returns Nothing.
    ''' </summary>
    Public Function GetRecordToRefreshByTableName(_tableNameDB As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    Return GetRecordToRefreshByTableNameAccess(_tableNameDB)
                Case Enumerations.DatabaseType.SQLServer
                    Return GetRecordToRefreshByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.Azure
                    Return GetRecordToRefreshByTableNameSql(_tableNameDB)
                Case Enumerations.DatabaseType.MySQL
                    Return GetRecordToRefreshByTableNameMySql(_tableNameDB)
                Case Enumerations.DatabaseType.Oracle
                    Return GetRecordToRefreshByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: GetRecordToRefreshByTableName", gMyName, False)
            NewError("ModuleDLL", "GetRecordToRefreshByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' SQL Server 'refresh' query; for example, "check" gives SELECT * FROM [check] WHERE Operation
    ''' = 'refresh', and the reader comes back open for the caller to close.
    ''' </summary>
    Private Function GetRecordToRefreshByTableNameSql(_tableNameDB As String) As SqlDataReader
        Dim strSQL As String

        Try


            Dim tableNameWithSquareBrackets As String = ""

            dataReaderSql = Nothing
            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            strSQL = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = 'refresh'"

            commandSQL = New SqlCommand(strSQL, oConnSQL)

            ' Sets the shared commandSQL and dataReaderSql, so a later call to any SQL Server
            ' fetcher here overwrites these fields; the reference already returned to a caller
            ' still points at this reader.
            dataReaderSql = commandSQL.ExecuteReader

            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetRecordToRefreshByTableNameSql", gMyName, False)
            NewError("ModuleDLL", "GetRecordToRefreshByTableNameSql",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' Access 'refresh' query, quoting the same three names in square brackets.
    ''' </summary>
    Private Function GetRecordToRefreshByTableNameAccess(_tableNameDB As String) As OleDbDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderAccess = Nothing

            Dim Operation As String = "refresh"

            'Validate TableName with and without [ & ] since SQL Server tables all have the [ & ] around them
            'and most file names do not end in [ & ]
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableNameWithSquareBrackets = "[" + _tableNameDB + "]"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = '" + Operation + "'"

            commandAccess = New OleDbCommand(query, oConnAccess)

            dataReaderAccess = commandAccess.ExecuteReader

            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetRecordToRefreshByTableNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetRecordToRefreshByTableNameAccess",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle 'refresh' query; only "check" is renamed, to checks, and nothing is quoted.
    ''' </summary>
    Private Function GetRecordToRefreshByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Dim query As String = ""

        Try
            Dim tableNameWithSquareBrackets As String = ""

            dataReaderOracle = Nothing

            Dim Operation As String = "refresh"

            'The table check is stored as checks in Oracle
            If _tableNameDB = "check" Then
                tableNameWithSquareBrackets = "checks"
            Else
                tableNameWithSquareBrackets = _tableNameDB
            End If

            query = "SELECT * FROM " + tableNameWithSquareBrackets + " WHERE Operation = '" + Operation + "'"

            commandOracle = New OracleCommand(query, oConnOracle)

            dataReaderOracle = commandOracle.ExecuteReader

            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " + _tableNameDB +
                          ". Error: " + ex.Message + ". GetRecordToRefreshByTableNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetRecordToRefreshByTableNameOracle",
                               ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            ' Nothing on failure, since dataReaderOracle was cleared before the query ran.
            Return dataReaderOracle
        End Try
    End Function
#End Region

End Module
