Imports MySql.Data.MySqlClient
Imports Enumerations
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Table creation for QcDatabase. Each CreateTablesForX works in one of two ways. With
''' openConnection False (CreateDatabase, AddTablesToDatabase) it opens the database this object was
''' given: mConnectionString plus ";database=" and mDatabaseName for SQL Server and MySQL, whose
''' strings name only the server, and mConnectionString as it is for Azure, Oracle and Access. With
''' openConnection True (SDKCore10's CreateTable calls) it opens connectionString, which already
''' names the database. An empty tableNameDBToCreate creates every table of CreateTableStatements,
''' a name only that table. overwriteTable drops a table before it is created; without it a table
''' that exists is left as it is. Tables without fields are skipped: Preferences and Host, and
''' entity and employeepayrollinforet, whose columns SDKCore10 never names. A table that fails is
''' logged and the next one is tried, so nothing is thrown to the caller.
''' </summary>
Partial Public Class QcDatabase

    ' The tables hold Unicode text whatever the server's default; with utf8mb4 the longer text
    ' columns may also be kept off the row, so the widest tables fit InnoDB's row size.
    Private Sub CreateTablesForMySQL(ByVal overwriteTable As Boolean, ByVal openConnection As Boolean, ByVal tableNameDBToCreate As String, ByVal connectionString As String)
        Dim conn As MySqlConnection = Nothing
        Try
            conn = New MySqlConnection(If(openConnection, connectionString, mConnectionString & ";database=" & mDatabaseName))
            conn.Open()
            For Each table As QBTable In TablesToCreate(tableNameDBToCreate)
                Try
                    Dim tableName As String = QuoteMySQLName(table.TableNameDB)
                    If overwriteTable Then
                        Call New MySqlCommand("DROP TABLE IF EXISTS " & tableName, conn).ExecuteNonQuery()
                    End If
                    Call New MySqlCommand("CREATE TABLE IF NOT EXISTS " & tableName & " (" & ColumnList(table, DatabaseType.MySQL) & ") DEFAULT CHARSET=utf8mb4", conn).ExecuteNonQuery()
                Catch ex As Exception
                    gLog.LogEntry(gError, "Error description: CreateTablesForMySQL. " & table.TableNameDB & ". " & ex.Message, "SDKDB", False)
                End Try
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: CreateTablesForMySQL. " & ex.Message, "SDKDB", False)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    Private Sub CreateTablesForSQL(ByVal overwriteTable As Boolean, ByVal openConnection As Boolean, ByVal tableNameDBToCreate As String, ByVal connectionString As String)
        CreateTablesForSQLServer(overwriteTable, If(openConnection, connectionString, mConnectionString & ";database=" & mDatabaseName), tableNameDBToCreate, "CreateTablesForSQL")
    End Sub

    ' Azure SQL cannot switch database, so its connection string already names it.
    Private Sub CreateTablesForAzure(ByVal overwriteTable As Boolean, ByVal openConnection As Boolean, ByVal tableNameDBToCreate As String, ByVal connectionString As String)
        CreateTablesForSQLServer(overwriteTable, If(openConnection, connectionString, mConnectionString), tableNameDBToCreate, "CreateTablesForAzure")
    End Sub

    Private Sub CreateTablesForSQLServer(ByVal overwriteTable As Boolean, ByVal connectionString As String, ByVal tableNameDBToCreate As String, ByVal methodName As String)
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(connectionString)
            conn.Open()
            For Each table As QBTable In TablesToCreate(tableNameDBToCreate)
                Try
                    Dim tableName As String = QuoteSQLName(table.TableNameDB)
                    Dim objectName As String = "N'" & Replace("[dbo]." & tableName, "'", "''") & "'"
                    If overwriteTable Then
                        Call New SqlCommand("IF OBJECT_ID(" & objectName & ", N'U') IS NOT NULL DROP TABLE " & tableName, conn).ExecuteNonQuery()
                    End If
                    Call New SqlCommand("IF OBJECT_ID(" & objectName & ", N'U') IS NULL CREATE TABLE " & tableName & " (" & ColumnList(table, DatabaseType.SQLServer) & ")", conn).ExecuteNonQuery()
                Catch ex As Exception
                    gLog.LogEntry(gError, "Error description: " & methodName & ". " & table.TableNameDB & ". " & ex.Message, "SDKDB", False)
                End Try
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: " & methodName & ". " & ex.Message, "SDKDB", False)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    ' Oracle names are unquoted, as in SDKCore10's Oracle SQL; the drop ignores ORA-00942 (no such
    ' table) and the create ORA-00955 (name already used).
    Private Sub CreateTablesForOracle(ByVal overwriteTable As Boolean, ByVal openConnection As Boolean, ByVal tableNameDBToCreate As String, ByVal connectionString As String)
        Dim conn As OracleConnection = Nothing
        Try
            conn = New OracleConnection(If(openConnection, connectionString, mConnectionString))
            conn.Open()
            For Each table As QBTable In TablesToCreate(tableNameDBToCreate)
                Try
                    Dim tableName As String = OracleName(table.TableNameDB)
                    If overwriteTable Then
                        Call New OracleCommand("BEGIN EXECUTE IMMEDIATE 'DROP TABLE " & tableName & "'; EXCEPTION WHEN OTHERS THEN IF SQLCODE != -942 THEN RAISE; END IF; END;", conn).ExecuteNonQuery()
                    End If
                    Call New OracleCommand("BEGIN EXECUTE IMMEDIATE 'CREATE TABLE " & tableName & " (" & ColumnList(table, DatabaseType.Oracle) & ")'; EXCEPTION WHEN OTHERS THEN IF SQLCODE != -955 THEN RAISE; END IF; END;", conn).ExecuteNonQuery()
                Catch ex As Exception
                    gLog.LogEntry(gError, "Error description: CreateTablesForOracle. " & table.TableNameDB & ". " & ex.Message, "SDKDB", False)
                End Try
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: CreateTablesForOracle. " & ex.Message, "SDKDB", False)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    Private Sub CreateTablesForAccess(ByVal overwriteTable As Boolean, ByVal openConnection As Boolean, ByVal tableNameDBToCreate As String, ByVal connectionString As String)
        Dim conn As OleDb.OleDbConnection = Nothing
        Try
            conn = New OleDb.OleDbConnection(If(openConnection, connectionString, mConnectionString))
            conn.Open()
            For Each table As QBTable In TablesToCreate(tableNameDBToCreate)
                Try
                    Dim tableName As String = QuoteSQLName(table.TableNameDB)
                    Dim exists As Boolean = conn.GetSchema("Tables", New String() {Nothing, Nothing, table.TableNameDB, "TABLE"}).Rows.Count > 0
                    If exists And overwriteTable Then
                        Call New OleDb.OleDbCommand("DROP TABLE " & tableName, conn).ExecuteNonQuery()
                        exists = False
                    End If
                    If Not exists Then
                        Call New OleDb.OleDbCommand("CREATE TABLE " & tableName & " (" & ColumnList(table, DatabaseType.Access) & ")", conn).ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    gLog.LogEntry(gError, "Error description: CreateTablesForAccess. " & table.TableNameDB & ". " & ex.Message, "SDKDB", False)
                End Try
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: CreateTablesForAccess. " & ex.Message, "SDKDB", False)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Every table of the catalogue that has fields, or the one named; an unknown name is logged
    ''' and gives no table.
    ''' </summary>
    Private Function TablesToCreate(ByVal tableNameDBToCreate As String) As List(Of QBTable)
        Dim tables As New List(Of QBTable)
        If tableNameDBToCreate = "" Then
            tables.AddRange(QBTableList.GetTableList())
        Else
            Dim table As QBTable = QBTableList.GetTableByTableNameDB(tableNameDBToCreate)
            If table Is Nothing Then
                gLog.LogEntry(gError, MSG_INVALID_TABLE & " " & tableNameDBToCreate & ". CreateTable", "SDKDB", False)
            Else
                tables.Add(table)
            End If
        End If
        tables.RemoveAll(Function(t) t.GetFieldList.Count = 0)
        Return tables
    End Function

    ''' <summary>
    ''' The column definitions of a table for one kind of database. The resource's types
    ''' (varchar, text, decimal, datetime, bit, int) become that database's types, and the names
    ''' are spelled as SDKCore10's SQL for that database spells them: Desc is Description for MySQL
    ''' and Oracle, Initial is Initials for Oracle.
    ''' </summary>
    Private Function ColumnList(ByVal table As QBTable, ByVal dbType As DatabaseType) As String
        Dim columns As New List(Of String)
        For Each field As QBField In table.GetFieldList
            Dim name As String = field.FieldName
            Dim length As String = Trim(field.DataTypeLenght)
            Dim sqlType As String = ""
            Select Case dbType
                Case DatabaseType.MySQL
                    If name = "Desc" Then name = "Description"
                    Select Case LCase(field.DataType)
                        Case "varchar" : sqlType = "varchar(" & length & ")"
                        Case "text" : sqlType = "text"
                        Case "decimal" : sqlType = "decimal(" & length & ")"
                        Case "datetime" : sqlType = "datetime"
                        Case "bit" : sqlType = "tinyint(1)"
                        Case "int" : sqlType = "int"
                    End Select
                    columns.Add(QuoteMySQLName(name) & " " & sqlType & " NULL")
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Select Case LCase(field.DataType)
                        Case "varchar" : sqlType = "varchar(" & length & ")"
                        Case "text" : sqlType = "varchar(max)"
                        Case "decimal" : sqlType = "decimal(" & length & ")"
                        Case "datetime" : sqlType = "datetime"
                        Case "bit" : sqlType = "bit"
                        Case "int" : sqlType = "int"
                    End Select
                    columns.Add(QuoteSQLName(name) & " " & sqlType & " NULL")
                Case DatabaseType.Oracle
                    ' SDKCore10's Oracle writers pass most Boolean fields as the text "true" or
                    ' "false", so bit is a character column here.
                    Select Case LCase(field.DataType)
                        Case "varchar" : sqlType = "VARCHAR2(" & length & " CHAR)"
                        Case "text" : sqlType = "CLOB"
                        Case "decimal" : sqlType = "NUMBER(" & length & ")"
                        Case "datetime" : sqlType = "DATE"
                        Case "bit" : sqlType = "VARCHAR2(5)"
                        Case "int" : sqlType = "NUMBER(10)"
                    End Select
                    columns.Add(OracleName(name) & " " & sqlType)
                Case DatabaseType.Access
                    Select Case LCase(field.DataType)
                        Case "varchar" : sqlType = "TEXT(" & length & ")"
                        Case "text" : sqlType = "MEMO"
                        Case "decimal" : sqlType = "DECIMAL(" & length & ")"
                        Case "datetime" : sqlType = "DATETIME"
                        Case "bit" : sqlType = "BIT"
                        Case "int" : sqlType = "INTEGER"
                    End Select
                    columns.Add(QuoteSQLName(name) & " " & sqlType)
            End Select
        Next
        Return Join(columns.ToArray, ", ")
    End Function

    ' The Oracle spellings of the names that are reserved words there.
    Private Function OracleName(ByVal _name As String) As String
        Select Case _name
            Case "check" : Return "checks"
            Case "Desc" : Return "Description"
            Case "Initial" : Return "Initials"
        End Select
        Return _name
    End Function

End Class
