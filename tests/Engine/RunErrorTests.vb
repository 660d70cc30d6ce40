Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit
Imports Enumerations
Imports SDKCore10
Imports Tests.SuiteClasses

' Runs that fail, are refused or are cancelled, with the e-mail notice caught by the small SMTP
' listener of the LSEmail tests. Databases start with t_e2e_misc_.
<Collection("AppDataFiles")>
Public Class EngineRunErrorTests

    ''' <summary>Runs the task with the e-mail settings pointing at a listener on 127.0.0.1; gives the mails sent.</summary>
    Private Shared Function RunWithMail(run As EngineRun) As List(Of String)
        Dim smtp As New LSEmailTests.SmtpListener
        smtp.Start()
        Try
            LSEmailTests.WriteSettings(smtp.Port)
            run.Run()
        Finally
            File.Delete(LSEmailTests.SettingsFile())
            smtp.Stop()
        End Try
        Return smtp.Messages
    End Function

    ''' <summary>Adds a MariaDB database to the run's config; with port 0, on a port nothing listens on.</summary>
    Friend Shared Sub AddDatabase(run As EngineRun, name As String, Optional port As Integer = -1)
        If port = 0 Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        run.Config.databases.databases.Add(New IxlaTra.Database With {.Name = name, .DbName = name,
            .DbServer = Env("TEST_MYSQL_HOST", "127.0.0.1"), .DbPort = If(port < 0, Env("TEST_MYSQL_PORT", "3306"), port.ToString),
            .DbUser = Env("TEST_MYSQL_USER", "root"), .DbPassword = Env("TEST_MYSQL_PASSWORD", "root"), .DbType = DatabaseType.MySQL, .SDKDBVer = 8})
    End Sub

    <Fact>
    Public Sub AMissingCompanyFileFailsTheRunRecordsTheErrorAndMailsIt()
        Dim db = "t_e2e_misc_nofile"
        FreshDatabase(db)
        Dim missing As String = Path.Combine(Path.GetTempPath(), "ixl-e2e", "no-such-company.xml")
        Dim run = NewRun(db, missing, TaskOperation.Populate, 100, "Account")
        Dim other = db & "_other"
        FreshDatabase(other)
        Exec(other, "INSERT INTO error_table (ErrorMessage) VALUES ('kept')")
        AddDatabase(run, other)

        Dim mail As String = Assert.Single(RunWithMail(run))

        Dim message As String = "Could not find the QuickBooks company data file " & missing & "."
        Assert.Equal("Error running task: " & run.Task.Name & ". " & message, Assert.Single(run.Raised("TaskError")))
        Assert.Empty(run.Raised("TaskCompleted"))
        Assert.Contains("Subject: IxlaTra task " & run.Task.Name & " failed", mail)
        Assert.Contains(message, mail)
        Assert.Equal({run.Task.Name & "|Method: Populate|" & message},
                     EngineSetup.Rows(db, "SELECT TableName, FunctionFail, ErrorMessage FROM error_table").Rows.Cast(Of DataRow)().
                         Select(Function(r) String.Join("|", r.ItemArray)))

        ' The error table read back, then emptied by name while another database is open.
        Dim engine As New QBInterface
        Assert.True(engine.OpenDatabaseConnectionByDBName(db))
        Dim record = Assert.Single(engine.GetRecordsFromErrorTable())
        Assert.Equal({run.Task.Name, "Method: Populate", message}, {record.TableName, record.FunctionFail, record.ErrorMessage})
        Assert.True(Date.Now - CDate(record.TimeCreated) < TimeSpan.FromMinutes(5))
        engine.CloseDatabaseConnection()
        Assert.True(engine.OpenDatabaseConnectionByDBName(other))
        Dim errorMessage As String = ""
        Assert.True(engine.ClearRecordsFromErrorTable(db, errorMessage))
        engine.CloseDatabaseConnection()
        Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM error_table")))
        Assert.Equal(1, CInt(Scalar(other, "SELECT COUNT(*) FROM error_table")))
    End Sub

    <Fact>
    Public Sub AnUnreachableDatabaseFailsTheRunAndMailsIt()
        Dim db = "t_e2e_misc_nodb"
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account")
        ' The task's database is on a port nothing listens on.
        run.Config.databases.databases.Clear()
        AddDatabase(run, db, 0)

        Dim mail As String = Assert.Single(RunWithMail(run))

        Assert.Equal("Error running task: " & run.Task.Name & ". Unable to connect to any of the specified MySQL hosts",
                     Assert.Single(run.Raised("TaskError")))
        Assert.Empty(run.Raised("Table"))
        Assert.Contains("Subject: IxlaTra task " & run.Task.Name & " failed", mail)
        Assert.Contains("Method: OpenDatabaseConnection", mail)
    End Sub

    ' A table name the table list does not hold is skipped and recorded as an error under its name;
    ' the task's other tables still run.
    <Fact>
    Public Sub AnUnknownTableIsSkippedAndTheOtherTablesRun()
        Dim db = "t_e2e_misc_unknown"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "No Such Table", "Account")

        run.Run()

        Assert.Equal({"Account"}, run.Raised("Table"))
        Assert.StartsWith("Completed with errors at: ", Assert.Single(run.Raised("TaskCompleted")))
        Assert.True(CInt(Scalar(db, "SELECT COUNT(*) FROM account")) > 0)
        Assert.Equal("No Such Table|Method: Populate", String.Join("|", EngineSetup.Rows(db, "SELECT TableName, FunctionFail FROM error_table").Rows.Cast(Of DataRow)().Single().ItemArray))
    End Sub

    ' The running table stops at its next check of the flag, and the next table does not start.
    <Fact>
    Public Sub CancellingStopsTheRunAfterTheCurrentTable()
        Dim db = "t_e2e_misc_cancel"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account", "Vendor")
        AddHandler run.Engine.TableEvent, Sub(name) run.Engine.SetCancelVariable(True)

        run.Run()

        Assert.Equal({"Account"}, run.Raised("Table"))
        Assert.Single(run.Raised("TaskCancelled"))
        Assert.Empty(run.Raised("TaskCompleted"))
        Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM account")))

        ' The flag is cleared by the cancel, so the next run goes through.
        Dim again = NewRun(db, run.CompanyPath, TaskOperation.Populate, 100, "Vendor").Run()
        Assert.Single(again.Raised("TaskCompleted"))
        Assert.True(CInt(Scalar(db, "SELECT COUNT(*) FROM vendor")) > 0)
    End Sub

    ' A page the fetch thread queued before the cancel is not written by the next run.
    <Fact>
    Public Sub APopulateAfterACancelledOneWritesOnlyItsOwnPages()
        Dim db = "t_e2e_misc_requeue"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 1, "Vendor")
        Dim cancelNow As Boolean = True
        AddHandler run.Engine.RecordEvent_RecordEvent, Sub(s, t)
                                                           If Not cancelNow Then Return
                                                           cancelNow = False
                                                           Threading.Thread.Sleep(500)
                                                           run.Engine.SetCancelVariable(True)
                                                       End Sub
        run.Run()
        Assert.Single(run.Raised("TaskCancelled"))

        run.Run()

        Assert.Single(run.Raised("TaskCompleted"))
        Assert.Equal(2, CInt(Scalar(db, "SELECT COUNT(*) FROM vendor")))
    End Sub

    ' A run given the console's own config file records the schema version there and leaves the desktop's file alone.
    <Fact>
    Public Sub ARunWithTheConsolesConfigFileSavesTheSchemaVersionToThatFile()
        Dim db = "t_e2e_misc_consolecfg"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account")
        run.Config.databases.databases(0).SDKDBVer = 7
        run.Config.Save()
        Dim desktopFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IxlaTra", "IxlaTraDesktop", "ConfigFile.xml")
        Dim consoleFile As String = Path.Combine(Path.GetTempPath(), "ixl-e2e", "console-config.xml")
        File.Copy(desktopFile, consoleFile, True)
        File.Delete(desktopFile)

        run.Engine.RunTask(run.Task.Name, EngineAccessCode, True, False, consoleFile)

        Assert.Single(run.Raised("TaskCompleted"))
        Assert.False(File.Exists(desktopFile))
        Dim saved As New IxlaTra.IxlaTraConfig
        saved.Load(False, "", consoleFile)
        Assert.Equal(8, saved.databases.databases(0).SDKDBVer)
    End Sub

    <Fact>
    Public Sub ATaskNameTheConfigLacksEndsTheRunWithItsOwnMessage()
        Dim db = "t_e2e_misc_notask"
        NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account").Config.Save()
        Dim run As New EngineRun

        run.Engine.RunTask("No such task", EngineAccessCode, True, False, "")

        Assert.Equal({"TaskError:Error running task: No such task. There is no task with that name."}, run.Events)
    End Sub

    <Fact>
    Public Sub AWrongAccessCodeIsRefusedBeforeTheTaskStarts()
        Dim db = "t_e2e_misc_code"
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account")
        run.Config.Save()

        run.Engine.RunTask(run.Task.Name, "ACCESS_CODE", True, False, "")

        Assert.Equal({"TaskError:The Access Code supplied is incorrect. Method: RunTask" & run.Task.Name}, run.Events)
    End Sub
End Class
