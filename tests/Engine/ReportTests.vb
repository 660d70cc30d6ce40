Imports Xunit
Imports Enumerations
Imports SDKCore10

' PopulateReport: the report of ConfigReport.xml whose display name is the task name is asked of the
' QuickBooks stand-in and written into its own table. Databases start with t_e2e_misc_.
<Collection("AppDataFiles")>
Public Class EngineReportTests

    ''' <summary>
    ''' Saves ConfigReport.xml through Reports.Save with one report of the catalogue under the task's
    ''' name, as the desktop's report editor does; the caller may change its filters first.
    ''' </summary>
    Private Shared Sub SaveReport(run As EngineRun, tableName As String, Optional name As qbReportName = qbReportName.ProfitAndLossStandard,
                                  Optional edit As Action(Of ReportFilter) = Nothing)
        Dim reports As New Reports
        Dim report As New Report With {.ReportDisplayName = run.Task.Name, .DatabaseTableName = tableName}
        reports.GetReportList()
        reports.Clone(report, reports.GetFixedReportByReportName(name))
        report.ReportFilters.ReportDateMacro = qbReportDateMacro.All
        report.ReportFilters.UseStandardizeColumns = False
        If edit IsNot Nothing Then edit(report.ReportFilters)
        reports.reportListToRun.Add(report)
        reports.Save()
    End Sub

    Private Shared Function Columns(db As String, table As String) As List(Of String)
        Return EngineSetup.Rows(db, "SELECT column_name FROM information_schema.columns WHERE table_schema=@p0 AND table_name=@p1 ORDER BY ordinal_position",
                                db, table).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToList()
    End Function

    Private Shared Function Cells(db As String, sql As String) As List(Of String)
        Return EngineSetup.Rows(db, sql).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "", CStr(v))))).ToList()
    End Function

    <Fact>
    Public Sub PopulateReportWritesTheReportIntoItsTableWithNamedOrStandardizedColumns()
        Dim db = "t_e2e_misc_report"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.PopulateReport, 100)
        SaveReport(run, "pl_report")

        run.Run()

        Assert.Equal({"TaskStart:" & run.Task.Name, "Table:pl_report", "Record:1|3", "Record:2|3", "Record:3|3"},
                     run.Events.Where(Function(e) Not e.StartsWith("Status:") AndAlso Not e.StartsWith("TaskCompleted:")))
        Assert.StartsWith("Completed at: ", Assert.Single(run.Raised("TaskCompleted")))
        Assert.Equal({"Label", "TOTAL", "RowCategory", "RowDataType", "RowDataValue"}, Columns(db, "pl_report"))
        Assert.Equal({"Sales|775.00|Data Row|account|Sales", "Total Income|775.00|Total Row|None|", "Net Income|775.00|Total Row|None|"},
                     Cells(db, "SELECT * FROM pl_report"))
        Assert.Equal({"QuickBooks Report|3|Completed"}, Cells(db, "SELECT LSOperation, RowsAdded, RunningResult FROM history"))

        ' Standardized: the same table is made again with the columns col1 to col5.
        SaveReport(run, "pl_report", edit:=Sub(f) f.UseStandardizeColumns = True)
        run.Run()

        Assert.Single(run.Raised("TaskCompleted"))
        Assert.Equal({"col1", "col2", "col3", "col4", "col5"}, Columns(db, "pl_report"))
        Assert.Equal({"Sales|775.00|Data Row|account|Sales", "Total Income|775.00|Total Row|None|", "Net Income|775.00|Total Row|None|"},
                     Cells(db, "SELECT * FROM pl_report"))

        ' Standardized in date chunks, with a third report column: the row columns take col4 to col6.
        EditCompany(run.CompanyPath, Sub(doc) doc.Descendants("ColDesc").Last().AddAfterSelf(
            New XElement("ColDesc", New XAttribute("colID", "3"), New XElement("ColTitle", New XAttribute("value", "PY")), New XElement("ColType", "Total"))))
        SaveReport(run, "pl_report", edit:=Sub(f)
                                               f.UseStandardizeColumns = True
                                               f.ReportDateMacro = qbReportDateMacro.Custom
                                               f.FromReportDate = "2026-01-01"
                                               f.ToReportDate = "2026-01-10"
                                               f.NumberOfDayInChunk = 30
                                           End Sub)
        run.Run()
        Assert.Equal({"col1", "col2", "col3", "col4", "col5", "col6"}, Columns(db, "pl_report"))
        Assert.Equal("Sales|775.00||Data Row|account|Sales", Cells(db, "SELECT * FROM pl_report").First())
    End Sub

    ' A report table is made again on every run unless AppendReportToExistingTables keeps it; then only
    ' DeleteExistingDataFirst empties it before the new rows.
    <Fact>
    Public Sub AppendKeepsTheEarlierRowsUnlessDeleteExistingDataFirst()
        Dim db = "t_e2e_misc_report_append"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.PopulateReport, 100)
        SaveReport(run, "pl_append")
        run.Run()
        Exec(db, "INSERT INTO pl_append (Label) VALUES ('kept')")

        SaveReport(run, "pl_append", edit:=Sub(f) f.AppendReportToExistingTables = True)
        run.Run()
        Assert.Equal(7, CInt(Scalar(db, "SELECT COUNT(*) FROM pl_append")))

        SaveReport(run, "pl_append", edit:=Sub(f)
                                              f.AppendReportToExistingTables = True
                                              f.DeleteExistingDataFirst = True
                                          End Sub)
        run.Run()
        Assert.Equal(3, CInt(Scalar(db, "SELECT COUNT(*) FROM pl_append")))
        Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM pl_append WHERE Label='kept'")))
    End Sub

    <Fact>
    Public Sub ARunWithoutItsReportOrWithoutReportDataEndsInTaskError()
        Dim db = "t_e2e_misc_report_fail"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.PopulateReport, 100)
        Call New Reports().Save()

        run.Run()
        Assert.Equal("Error running task: " & run.Task.Name & "There is not Report to run", Assert.Single(run.Raised("TaskError")))
        Assert.Empty(run.Raised("TaskCompleted"))

        ' The company file holds no data of this report: QuickBooks answers "no match" and no table is made.
        SaveReport(run, "ytd_report", qbReportName.ProfitAndLossByClass)
        run.Run()
        Assert.Single(run.Raised("TaskError"))
        Assert.Empty(Columns(db, "ytd_report"))

        ' Once QuickBooks holds it up to today, a passed-days run asks for the period ending today and gets it.
        EditCompany(run.CompanyPath, Sub(doc)
                                         Dim copy As New XElement(doc.Descendants("ReportRet").First())
                                         copy.SetAttributeValue("reportType", "ProfitAndLossByClass")
                                         copy.SetAttributeValue("toReportDate", Date.Now.ToString("yyyy-MM-dd"))
                                         doc.Descendants("ReportRet").First().AddAfterSelf(copy)
                                     End Sub)
        SaveReport(run, "ytd_report", qbReportName.ProfitAndLossByClass, Sub(f) f.RunPassedDays = 7)
        run.Run()
        Assert.Empty(run.Raised("TaskError"))
        Assert.Equal(3, CInt(Scalar(db, "SELECT COUNT(*) FROM ytd_report")))
    End Sub

    ' A cancel before the request or while the rows are sent ends the run as cancelled, not as failed.
    <Fact>
    Public Sub CancellingStopsTheReportBeforeTheRequestOrBetweenRows()
        Dim db = "t_e2e_misc_report_cancel"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.PopulateReport, 100)
        SaveReport(run, "pl_cancel")
        Dim cancel As QBInterface.TableEventEventHandler = Sub(name) run.Engine.SetCancelVariable(True)
        AddHandler run.Engine.TableEvent, cancel

        run.Run()
        Assert.Single(run.Raised("TaskCancelled"))
        Assert.Empty(run.Raised("TaskError"))
        Assert.Empty(Columns(db, "pl_cancel"))
        Dim statuses As New IxlaTra.TaskStatuses
        statuses.Load()
        Assert.Equal("Cancelled", statuses.ItemExists(run.Task.Name).LastRunStatus)

        RemoveHandler run.Engine.TableEvent, cancel
        AddHandler run.Engine.RecordEvent_RecordEvent, Sub(sent, total) run.Engine.SetCancelVariable(True)
        run.Run()
        Assert.Single(run.Raised("TaskCancelled"))
        Assert.Empty(run.Raised("TaskCompleted"))
        Assert.Equal(1, CInt(Scalar(db, "SELECT COUNT(*) FROM pl_cancel")))
    End Sub

End Class
