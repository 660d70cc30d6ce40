Imports System.IO
Imports Xunit
Imports Enumerations
Imports SDKDB10
Imports SDKCore10
Imports Tests.SuiteClasses

' QBInterface's public calls besides RunTask, and QBConnection, as the desktop and the scheduler call
' them. Databases start with t_e2e_misc_.
<Collection("AppDataFiles")>
Public Class EnginePublicCallTests

    <Fact>
    Public Sub TheDatabaseExplorerReadsATableOfTheNamedDatabase()
        Dim db = "t_e2e_misc_explorer"
        FreshDatabase(db)
        Exec(db, "INSERT INTO account (ListID, Name) VALUES ('1-1', 'Bank'), ('1-2', 'Sales')")
        ' check is a reserved word in MariaDB, so this statement quotes it with backticks.
        Exec(db, "INSERT INTO `check` (TxnID) VALUES ('2-1')")
        ' Saving the config lets a new QBInterface find the database by its name.
        NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100).Config.Save()
        Dim engine As New QBInterface

        engine.OpenDatabaseConnectionForDatabaseExplorer(db)
        Dim table As DataTable = engine.GetTableDataRecordFromDatabaseByTableName("account")
        ' A reserved name is quoted the way the database kind quotes it.
        Dim checks As DataTable = engine.GetTableDataRecordFromDatabaseByTableName("check")
        ' A name carrying extra SQL returns Nothing instead of running anything.
        Assert.Null(engine.GetTableDataRecordFromDatabaseByTableName("account; DROP TABLE account"))
        engine.CloseDatabaseConnectionForDatabaseExplorer()

        Assert.Equal({"Bank", "Sales"}, table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))))
        Assert.Equal("2-1", CStr(Assert.Single(checks.Rows.Cast(Of DataRow)())("TxnID")))
        ' After the explorer connection is closed, reads return Nothing.
        Assert.Null(engine.GetTableDataRecordFromDatabaseByTableName("account"))
    End Sub

    ' Rows of the last task's tables marked add/update/delete/refresh are counted; other tables are not.
    <Fact>
    Public Sub GetAddUpdateDeleteRecordCountCountsTheMarkedRowsOfTheTaskTables()
        Dim db = "t_e2e_misc_count"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account").Run()
        Assert.Single(run.Raised("TaskCompleted"))
        ' Account now has 2 update, 1 add, 1 delete and 1 refresh rows, which the test expects as
        ' counts 1, 2, 1, 1 in the order insert, update, delete, refresh.
        Exec(db, "UPDATE account SET Operation='update' WHERE Name IN ('Checking', 'Sales')")
        Exec(db, "INSERT INTO account (Name, Operation) VALUES ('New', 'add'), ('Old', 'delete'), ('Again', 'refresh')")
        ' Vendor was not in the last task's tables, so its added row is not counted.
        Exec(db, "INSERT INTO vendor (Name, Operation) VALUES ('New vendor', 'add')")
        Dim tables As New QBTables

        run.Engine.GetAddUpdateDeleteRecordCount(tables, run.Config.databases.ItemExists(db))

        Dim account = tables.GetTableByName("Account")
        Assert.Equal({1, 2, 1, 1}, {account.InsertCount, account.UpdateCount, account.DeleteCount, account.RefreshCount})
        Assert.Equal(0, tables.GetTableByName("Vendor").InsertCount)
    End Sub

    <Fact>
    Public Sub OpenDatabaseConnectionByDBNameThenGetLatestDateModifiedTable()
        Dim db = "t_e2e_misc_latest"
        FreshDatabase(db)
        Exec(db, "INSERT INTO history (TableName, ModifiedDateTime) VALUES ('check', '2024-05-06 07:08:09'), ('account', '2024-01-02 03:04:05')")
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Refresh, 100)
        EngineRunErrorTests.AddDatabase(run, "unreachable", 0)
        run.Config.Save()
        Dim engine As New QBInterface

        Dim message As String = ""
        ' A failed connection returns False and passes back the MySQL client's own message through
        ' the ByRef argument.
        Assert.False(engine.OpenDatabaseConnectionByDBName("unreachable", message))
        Assert.Equal("Unable to connect to any of the specified MySQL hosts", message)

        Assert.True(engine.OpenDatabaseConnectionByDBName(db))
        ' A plural name finds the row of its singular table.
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), engine.GetLatestDateModifiedTable("checks"))
        Assert.Equal(New Date(2024, 1, 2, 3, 4, 5), engine.GetLatestDateModifiedTable("account"))
        Assert.Equal(Date.MinValue, engine.GetLatestDateModifiedTable("vendor"))
        engine.CloseDatabaseConnection()
    End Sub

    ' What the scheduler's watchdog does when it stops a task: the status and the notice of the last task.
    <Fact>
    Public Sub StatusUpdateAndSendEmailNotificationActOnTheLastTask()
        Dim db = "t_e2e_misc_notice"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Account").Run()
        Dim smtp As New LSEmailTests.SmtpListener
        smtp.Start()
        Try
            ' Points the mail settings at the local listener. The Finally block deletes the
            ' settings file so later tests send no mail.
            LSEmailTests.WriteSettings(smtp.Port)
            run.Engine.StatusUpdate("Cancelled by IxlaTra")
            ' The second argument marks the notice as a failure, which shows in the subject
            ' checked below.
            run.Engine.SendEmailNotification(False, True, "Cancelled by IxlaTra", New List(Of String) From {"Table name: Account. RowsAdded: 5"})
        Finally
            File.Delete(LSEmailTests.SettingsFile())
            smtp.Stop()
        End Try

        Dim statuses As New IxlaTra.TaskStatuses
        statuses.Load()
        Dim status = statuses.ItemExists(run.Task.Name)
        Assert.Equal("Cancelled by IxlaTra", status.LastRunStatus)
        ' The status update also marks the last run as not completed.
        Assert.False(status.RunCompleted)
        Dim mail As String = Assert.Single(smtp.Messages)
        Assert.Contains("Subject: IxlaTra task " & run.Task.Name & " failed", mail)
        Assert.Contains("Cancelled by IxlaTra", mail)
        Assert.Contains("Table name: Account. RowsAdded: 5", mail)
    End Sub

    <Fact>
    Public Sub GetQuickBooksFieldsByTableGivesTheCustomerFieldsOnly()
        Dim engine As New QBInterface
        Assert.Contains("BillAddress_City", engine.GetQuickBooksFieldsByTable(qbTableName.Customer))
        ' Only Customer has fields here; any other table gives Nothing.
        Assert.Null(engine.GetQuickBooksFieldsByTable(qbTableName.Vendor))
    End Sub

    <Fact>
    Public Sub QBConnectionConnectsReadsTheCompanyAndCloses()
        Dim company As String = CompanyCopy("t_e2e_misc_qbconnection")
        Dim missing As String = Path.Combine(Path.GetTempPath(), "ixl-e2e", "no-such-company.xml")
        Dim qb As New QBConnection

        ' A wrong access code is refused even for a company file that exists.
        Assert.False(qb.Connect("IxlaTraDesktop", "ACCESS_CODE", company))
        Assert.False(qb.Connect("IxlaTraDesktop", EngineAccessCode, missing))
        ' The error message names the missing file's full path.
        Assert.Equal("Could not find the QuickBooks company data file " & missing & ".", qb.Get_ConnectionErrorMessage())

        Assert.True(qb.Connect("IxlaTraDesktop", EngineAccessCode, company))
        Assert.Equal(company, qb.GetCompanyPath())
        Assert.Equal("Harbor Street Supply", qb.GetCompanyName())
        Assert.True(qb.CloseConnection())
        ' A second close returns False because no connection is left open.
        Assert.False(qb.CloseConnection())
    End Sub
End Class
