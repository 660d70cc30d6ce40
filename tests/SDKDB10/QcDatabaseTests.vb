Imports System.IO
Imports Xunit
Imports MySql.Data.MySqlClient
Imports Enumerations
Imports SDKDB10

' Databases and tables on the test MariaDB; every database these tests make starts with t_sdkdb10_.
' The catalogue is written to the shared CreateTableStatements.txt under LocalApplicationData, so
' these tests run in the collection of the other tests that write there.
<Collection("AppDataFiles")>
Public Class SDKDB10QcDatabaseTests

    ''' <summary>
    ''' Connection text for the test server with no database selected. Each part can be overridden
    ''' by a TEST_MYSQL_* environment variable.
    ''' </summary>
    Private Shared ReadOnly Server As String =
        "Server=" & Env("TEST_MYSQL_HOST", "127.0.0.1") & ";Port=" & Env("TEST_MYSQL_PORT", "3306") &
        ";Uid=" & Env("TEST_MYSQL_USER", "root") & ";Pwd=" & Env("TEST_MYSQL_PASSWORD", "root") & ";SslMode=Disabled"

    ' The code callers pass: each character of SDKDB10's access code moved up by 32.
    Private Shared ReadOnly AccessCode As String = New String("298611327".Select(Function(c) ChrW(AscW(c) + 32)).ToArray())

    ''' <summary>
    ''' An unset or empty variable both fall back to the given default.
    ''' </summary>
    Private Shared Function Env(name As String, fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Private Shared Function Scalar(sql As String) As Object
        Using conn As New MySqlConnection(Server)
            conn.Open()
            Return New MySqlCommand(sql, conn).ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Exec(sql As String)
        Using conn As New MySqlConnection(Server)
            conn.Open()
            Call New MySqlCommand(sql, conn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Drops any database of that name left by an earlier run and returns the name, so each test
    ''' starts with none.
    ''' </summary>
    Private Shared Function Fresh(db As String) As String
        Exec("DROP DATABASE IF EXISTS `" & db & "`")
        Return db
    End Function

    Private Shared Function TableCount(db As String) As Integer
        ' Counts the tables in one schema through information_schema.
        Return CInt(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema='" & db & "'"))
    End Function

    ''' <summary>
    ''' Returns column names in declared order, so comparisons against this list check order as well
    ''' as names.
    ''' </summary>
    Private Shared Function Columns(db As String, table As String) As List(Of String)
        Dim list As New List(Of String)
        Using conn As New MySqlConnection(Server)
            conn.Open()
            Using r = New MySqlCommand("SELECT column_name FROM information_schema.columns WHERE table_schema='" & db &
                                       "' AND table_name='" & table & "' ORDER BY ordinal_position", conn).ExecuteReader()
                While r.Read()
                    list.Add(r.GetString(0))
                End While
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Reads the whole SDKDB log. A missing file gives an empty string, so Contains fails as an
    ''' assertion rather than throwing.
    ''' </summary>
    Private Shared Function SdkdbLog() As String
        Dim file As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                          "IxlaTra", "IxlaTraDesktop", "Log Files", "SDKDB.txt")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    <Fact>
    Public Sub CreateDatabaseMakesEveryTableOfTheCatalogue()
        Dim db = Fresh("t_sdkdb10_create")
        ' Creates the database and one table for each catalogue entry that has fields.
        Call New QcDatabase().CreateDatabase(AccessCode, db, DatabaseType.MySQL, Server)

        ' Tables with an empty field list, such as Preferences, are not created, so only tables
        ' with fields are counted.
        Dim withFields = New QBTables().GetTableList().Where(Function(t) t.GetFieldList.Count > 0).ToList()
        Assert.Equal(withFields.Count, TableCount(db))
        ' Each table has the resource's columns, Desc spelled Description as the MySQL writers spell it.
        For Each table In withFields
            Dim expected = table.GetFieldList.Select(Function(f) If(f.FieldName = "Desc", "Description", f.FieldName)).ToList()
            Assert.Equal(expected, Columns(db, table.TableNameDB))
        Next
        ' The columns take what SDKCore10's MySQL writers bind: dates, amounts, Booleans, long text.
        Exec("INSERT INTO `" & db & "`.`account` (ListID, TimeCreated, Balance, IsActive, Description, Operation) " &
             "VALUES ('80000001-1', '2024-03-01 10:20:30', 1234.56789, TRUE, REPEAT('d', 3000), 'add')")
        ' Balance keeps all five decimals of 1234.56789 exactly.
        Assert.Equal(1234.56789D, CDec(Scalar("SELECT Balance FROM `" & db & "`.`account`")))
        Exec("DROP DATABASE `" & db & "`")
    End Sub

    <Fact>
    Public Sub CreateDatabaseOverAnExistingDatabaseDropsItOnlyWithOverwrite()
        Dim db = Fresh("t_sdkdb10_overwrite")
        Exec("CREATE DATABASE `" & db & "`")
        Exec("CREATE TABLE `" & db & "`.`marker` (id int)")

        ' Without Overwrite an existing database is left alone. The marker table is still the only
        ' table, and the refusal is written to the SDKDB log.
        Call New QcDatabase().CreateDatabase(AccessCode, db, DatabaseType.MySQL, Server)
        Assert.Equal(1, TableCount(db))
        Assert.Contains("Database: " & db & " already exists and OVERWRITE parameter is set to FALSE", SdkdbLog())

        ' Overwrite:=True drops the database and builds it again. The marker is gone and the
        ' catalogue's tables, more than 100 of them, exist.
        Call New QcDatabase().CreateDatabase(AccessCode, db, DatabaseType.MySQL, Server, Overwrite:=True)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema='" & db & "' AND table_name='marker'")))
        Assert.True(TableCount(db) > 100)
        Exec("DROP DATABASE `" & db & "`")
    End Sub

    <Fact>
    Public Sub AddTablesAddsTheMissingTablesAndKeepsTheRest()
        Dim db = Fresh("t_sdkdb10_add")
        Exec("CREATE DATABASE `" & db & "`")
        Exec("CREATE TABLE `" & db & "`.`history` (TableName varchar(255))")
        Exec("INSERT INTO `" & db & "`.`history` VALUES ('kept')")

        ' AddTablesToDatabase creates only the tables that are missing. history already exists, so
        ' its row is kept.
        Call New QcDatabase().AddTablesToDatabase(AccessCode, db, DatabaseType.MySQL, Server)

        Assert.True(TableCount(db) > 100)
        Assert.Equal("kept", Scalar("SELECT TableName FROM `" & db & "`.`history`"))
        Exec("DROP DATABASE `" & db & "`")
    End Sub

    ' SDKCore10 calls CreateTable on its own QcDatabase, which holds no connection, with a string
    ' that names the database.
    <Fact>
    Public Sub CreateTableByNameRecreatesOnlyThatTable()
        Dim db = Fresh("t_sdkdb10_one")
        Exec("CREATE DATABASE `" & db & "`")
        ' The database is named in the connection text, since CreateTable takes no database
        ' argument.
        Dim cs As String = Server & ";database=" & db

        ' With the first flag True an existing table is recreated, and with False it is kept. The
        ' inserted row survives the False call and is gone after the True one.
        Call New QcDatabase().CreateTable(DatabaseType.MySQL, True, True, "ListMerge", cs)
        Assert.Equal(1, TableCount(db))
        Assert.Contains("MergeFrom_ListID", Columns(db, "ListMerge"))

        Exec("INSERT INTO `" & db & "`.`ListMerge` (Operation) VALUES ('merge')")
        Call New QcDatabase().CreateTable(DatabaseType.MySQL, False, True, "ListMerge", cs)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM `" & db & "`.`ListMerge`")))
        Call New QcDatabase().CreateTable(DatabaseType.MySQL, True, True, "ListMerge", cs)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM `" & db & "`.`ListMerge`")))

        ' A name the catalogue does not hold creates nothing and is logged.
        Call New QcDatabase().CreateTable(DatabaseType.MySQL, True, True, "t_sdkdb10_nosuchtable", cs)
        Assert.Equal(1, TableCount(db))
        Assert.Contains("Invalid table specified: t_sdkdb10_nosuchtable", SdkdbLog())
        Exec("DROP DATABASE `" & db & "`")
    End Sub

    <Fact>
    Public Sub TestAndDropConnections()
        Dim db = Fresh("t_sdkdb10_probe")
        Dim qc As New QcDatabase
        Dim message As String = "unset"

        ' TestMySQLConnection returns True with an empty message when it connects and no database
        ' of that name exists. It creates nothing, as the schemata count shows.
        Assert.True(qc.TestMySQLConnection(db, Server, message))
        Assert.Equal("", message)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name='" & db & "'")))

        ' An existing name is a clash, told by the name coming back as the message.
        Exec("CREATE DATABASE `" & db & "`")
        Assert.False(qc.TestMySQLConnection(db, Server, message))
        Assert.Equal(db, message)

        ' The password is swapped for a wrong one to force a login failure. The message then holds
        ' error text, neither empty nor the database name.
        Dim badServer As String = Replace(Server, "Pwd=" & Env("TEST_MYSQL_PASSWORD", "root"), "Pwd=t_sdkdb10_wrong")
        Assert.False(qc.TestMySQLConnection(db & "_x", badServer, message))
        Assert.NotEqual("", message)
        Assert.NotEqual(db & "_x", message)

        ' DropMySQLDatabase returns False when it cannot connect, True after dropping, and False
        ' when the database is already gone.
        Assert.False(qc.DropMySQLDatabase(db, badServer))
        Assert.True(qc.DropMySQLDatabase(db, Server))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name='" & db & "'")))
        Assert.False(qc.DropMySQLDatabase(db, Server))

        ' A failed drop hands its connection back: with a pool of one, the next drop still connects.
        Dim onePool As String = Server & ";Max Pool Size=1;Connection Timeout=3"
        ' This drop fails because db no longer exists. If its connection were not returned, the
        ' pool of one would be exhausted and the next drop would time out after 3 seconds.
        Assert.False(qc.DropMySQLDatabase(db, onePool))
        Exec("CREATE DATABASE `" & db & "`")
        Assert.True(qc.DropMySQLDatabase(db, onePool))
    End Sub

    <Fact>
    Public Sub AWrongAccessCodeChangesNothing()
        Dim db = Fresh("t_sdkdb10_code")
        Dim qc As New QcDatabase
        ' The unshifted digits are not accepted. CreateDatabase creates nothing and logs the
        ' rejection with its method name.
        qc.CreateDatabase("298611327", db, DatabaseType.MySQL, Server)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name='" & db & "'")))
        Assert.Contains("The Access Code supplied is incorrect. Method: CreateDataBase", SdkdbLog())

        Exec("CREATE DATABASE `" & db & "`")
        ' A code with an extra character is rejected too. The existing database is left with no
        ' tables.
        qc.AddTablesToDatabase(AccessCode & "x", db, DatabaseType.MySQL, Server)
        Assert.Equal(0, TableCount(db))
        Assert.Contains("The Access Code supplied is incorrect. Method: AddTablesToDatabase", SdkdbLog())
        Exec("DROP DATABASE `" & db & "`")
    End Sub

End Class
