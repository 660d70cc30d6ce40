Imports System.IO
Imports MySql.Data.MySqlClient
Imports Enumerations
Imports IxlaTra
Imports SDKDB10
Imports SDKCore10

' Shared setup of the engine job tests: a scratch copy of the sample company file for the QuickBooks
' stand-in, a MariaDB database with every table (SDKDB10), the config at its default path with that
' database, the company file and one task, and a run of the task as the console's DoWork starts it.
' Every engine test class runs in <Collection("AppDataFiles")>: the config is one fixed file.
Public Module EngineSetup

    Public ReadOnly Server As String =
        "Server=" & Env("TEST_MYSQL_HOST", "127.0.0.1") & ";Port=" & Env("TEST_MYSQL_PORT", "3306") &
        ";Uid=" & Env("TEST_MYSQL_USER", "root") & ";Pwd=" & Env("TEST_MYSQL_PASSWORD", "root") & ";SslMode=Disabled"

    ' The access code as the console's EncrypterAccessCode gives it, and SDKDB10's as its callers pass it.
    Public ReadOnly EngineAccessCode As String = Shift("ACCESS_CODE")
    Public ReadOnly SdkdbAccessCode As String = Shift("298611327")

    Public Function Env(name As String, fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Private Function Shift(code As String) As String
        Return New String(code.Select(Function(c) ChrW(AscW(c) + 32)).ToArray())
    End Function

    ''' <summary>A fresh copy of tests/Data/company.xml in a scratch folder.</summary>
    Public Function CompanyCopy(name As String) As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(dir.FullName, "Data", "company.xml"))
            dir = dir.Parent
        End While
        Dim target As String = Path.Combine(Path.GetTempPath(), "ixl-e2e", name & ".xml")
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.Copy(Path.Combine(dir.FullName, "Data", "company.xml"), target, True)
        Return target
    End Function

    ''' <summary>Changes the company file (as QuickBooks would between two runs) and saves it.</summary>
    Public Sub EditCompany(companyPath As String, edit As Action(Of XDocument))
        Dim doc As XDocument = XDocument.Load(companyPath)
        edit(doc)
        doc.Save(companyPath)
    End Sub

    ''' <summary>Drops the database if it exists and creates it with every table through SDKDB10.</summary>
    Public Sub FreshDatabase(db As String)
        Exec("", "DROP DATABASE IF EXISTS `" & db & "`")
        Call New QcDatabase().CreateDatabase(SdkdbAccessCode, db, DatabaseType.MySQL, Server)
    End Sub

    Public Sub Exec(db As String, sql As String, ParamArray values() As Object)
        Using conn As New MySqlConnection(Server & If(db = "", "", ";database=" & db))
            conn.Open()
            Call Command(conn, sql, values).ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(db As String, sql As String, ParamArray values() As Object) As Object
        Using conn As New MySqlConnection(Server & ";database=" & db)
            conn.Open()
            Return Command(conn, sql, values).ExecuteScalar()
        End Using
    End Function

    Public Function Rows(db As String, sql As String, ParamArray values() As Object) As DataTable
        Using conn As New MySqlConnection(Server & ";database=" & db)
            conn.Open()
            Dim table As New DataTable
            Call New MySqlDataAdapter(Command(conn, sql, values)).Fill(table)
            Return table
        End Using
    End Function

    ' Values bind to @p0, @p1, ... in the order given.
    Private Function Command(conn As MySqlConnection, sql As String, values() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, conn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' A config holding the database, the company file and one task, not yet saved: change it, then
    ''' call EngineRun.Run.
    ''' </summary>
    Public Function NewRun(db As String, companyPath As String, operation As TaskOperation, amountPerQuery As Integer,
                           ParamArray tables() As String) As EngineRun
        Dim run As New EngineRun With {.DbName = db, .CompanyPath = companyPath, .Config = New IxlaTraConfig}
        run.Config.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyPath = companyPath})
        run.Config.databases.databases.Add(New Database With {.Name = db, .DbName = db,
            .DbServer = Env("TEST_MYSQL_HOST", "127.0.0.1"), .DbPort = Env("TEST_MYSQL_PORT", "3306"),
            .DbUser = Env("TEST_MYSQL_USER", "root"), .DbPassword = Env("TEST_MYSQL_PASSWORD", "root"),
            .DbType = DatabaseType.MySQL, .SDKDBVer = 8})
        run.Task = New Task With {.Name = db & " task", .CompanyFilePath = companyPath, .DatabaseName = db,
            .Operation = operation, .AmountRecordsPerQuery = amountPerQuery, .FromDate = "2000-01-01", .ToDate = "2099-12-31"}
        run.Task.Tables.AddRange(tables)
        run.Config.tasks.tasks.Add(run.Task)
        Return run
    End Function

End Module

''' <summary>One task of the config, run through QBInterface.RunTask with the events it raises kept in order.</summary>
Public Class EngineRun
    Public DbName As String
    Public CompanyPath As String
    Public Config As IxlaTraConfig
    Public Task As Task
    ''' <summary>Events as "Name:args", arguments joined by "|", e.g. "TableCompleted:Account|Refresh|1|2|0".</summary>
    Public ReadOnly Events As New List(Of String)
    Public ReadOnly Engine As New QBInterface

    Public Sub New()
        AddHandler Engine.TaskStartEvent, Sub(n) Events.Add("TaskStart:" & n)
        AddHandler Engine.TableEvent, Sub(n) Events.Add("Table:" & n)
        AddHandler Engine.TableCompleted, Sub(n, op, a, u, d) Events.Add("TableCompleted:" & String.Join("|", n, op, a, u, d))
        AddHandler Engine.RecordEvent_RecordEvent, Sub(s, t) Events.Add("Record:" & s & "|" & t)
        AddHandler Engine.StatusEvent_StatusEvent, Sub(s As String, ByRef c As Boolean) Events.Add("Status:" & s)
        AddHandler Engine.TaskCompletedEvent, Sub(d) Events.Add("TaskCompleted:" & d)
        AddHandler Engine.TaskErrorEvent, Sub(m) Events.Add("TaskError:" & m)
        AddHandler Engine.TaskCancelledEvent, Sub(d) Events.Add("TaskCancelled:" & d)
    End Sub

    ''' <summary>Saves the config to its default path and runs the task as the console's DoWork does.</summary>
    Public Function Run() As EngineRun
        Config.Save()
        Events.Clear()
        Engine.RunTask(Task.Name, EngineAccessCode, True, False, "")
        Return Me
    End Function

    ''' <summary>The events whose name is given, without the name.</summary>
    Public Function Raised(name As String) As List(Of String)
        Return Events.Where(Function(e) e.StartsWith(name & ":")).Select(Function(e) e.Substring(name.Length + 1)).ToList()
    End Function
End Class
