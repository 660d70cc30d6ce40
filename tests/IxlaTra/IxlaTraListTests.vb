Imports System.IO
Imports Xunit
Imports IxlaTra
Imports Enumerations

Public Class IxlaTraListTests

    ''' <summary>
    ''' Builds a Tasks list in the given order. Each task's company path comes from its name, so A
    ''' gets C:\A.qbw.
    ''' </summary>
    Private Shared Function NewTasks(ParamArray names() As String) As Tasks
        Dim list As New Tasks
        For Each n In names
            list.tasks.Add(New Task With {.Name = n, .CompanyFilePath = "C:\" & n & ".qbw"})
        Next
        Return list
    End Function

    ''' <summary>
    ''' Writes the XML to a temp file, runs the given Load call on it, then deletes the file. The
    ''' load is a delegate so each list type and overload can be tested through one helper.
    ''' </summary>
    Private Shared Sub LoadFrom(xml As String, load As Action(Of String))
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, xml)
        load(file)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub TasksItemExistsAndMoveTaskPosition()
        Dim list = NewTasks("A", "B", "C")
        ' ItemExists returns the stored instance itself, and Nothing for a name not in the list.
        Assert.Same(list.tasks(1), list.ItemExists("B"))
        Assert.Null(list.ItemExists("Z"))
        ' The task is taken out and put back at the given index. A moved to 2 in A, B, C leaves B,
        ' C, then inserts A at the end.
        list.MoveTaskPosition("A", 2)
        ' A name not in the list leaves the list as it is.
        list.MoveTaskPosition("Z", 0)
        Assert.Equal({"B", "C", "A"}, list.tasks.Select(Function(t) t.Name))
    End Sub

    <Fact>
    Public Sub UpdateTaskReplacesInPlace()
        Dim list = NewTasks("A", "B", "C")
        Dim changed As New Task With {.Name = "B", .DatabaseName = "New"}
        ' UpdateTask puts the given object at the index of the task with the same name. A name not
        ' in the list adds nothing, so the count stays 3.
        list.UpdateTask(changed)
        list.UpdateTask(New Task With {.Name = "Z"})
        Assert.Equal(3, list.tasks.Count)
        Assert.Same(changed, list.tasks(1))
    End Sub

    <Fact>
    Public Sub UpdateCompanyPathRepointsOnlyMatchingTasks()
        Dim list = NewTasks("A", "B")
        list.tasks(0).CompanyFilePath = "C:\B.qbw"
        ' Every task whose path equals the old path is repointed. A (set to C:\B.qbw just above)
        ' and B both match.
        list.UpdateCompanyPath("C:\B.qbw", "D:\moved.qbw")
        Assert.Equal("D:\moved.qbw", list.tasks(0).CompanyFilePath)
        Assert.Equal("D:\moved.qbw", list.tasks(1).CompanyFilePath)
        ' A path that no task uses changes nothing.
        list.UpdateCompanyPath("C:\none.qbw", "E:\x.qbw")
        Assert.DoesNotContain(list.tasks, Function(t) t.CompanyFilePath = "E:\x.qbw")
    End Sub

    <Fact>
    Public Sub CloneCopiesTheJobAndStartsTheRunStateFresh()
        Dim old As New Task With {.Name = "A", .DatabaseName = "D", .Operation = TaskOperation.Refresh, .RunTaskEvery = 1,
            .RepeatRecur = 15, .StartTime = "8:00 AM", .RunCompleted = True, .LastRunStatus = "Completed", .LastRunDateTime = "yesterday"}
        old.Tables.Add("Customer")
        old.TablesNotRun.Add("Customer")
        Dim copy As New Task
        ' Clone(target, source) fills copy from old. Job fields and Tables carry over,
        ' TablesNotRun is emptied, and LastRunStatus and LastRunDateTime take their fresh values,
        ' while RunCompleted keeps the old True.
        Call New Tasks().Clone(copy, old)
        Assert.Equal({"A", "D", "8:00 AM"}, {copy.Name, copy.DatabaseName, copy.StartTime})
        Assert.Equal(TaskOperation.Refresh, copy.Operation)
        Assert.Equal(15, copy.RepeatRecur)
        Assert.Equal({"Customer"}, copy.Tables)
        Assert.Empty(copy.TablesNotRun)
        Assert.True(copy.RunCompleted)
        Assert.Equal("it has't run yet", copy.LastRunStatus)
        Assert.Equal("", copy.LastRunDateTime)
    End Sub

    <Fact>
    Public Sub TasksLoadDropsDuplicatesForcesAllDatesAndDedupsTables()
        ' The list starts with a task named Stale. Load replaces the contents, so Stale is absent
        ' from the result.
        Dim list = NewTasks("Stale")
        Dim duplicates As Boolean = False
        Dim errorMessage As String = "unset"
        ' The XML has two tasks named E, an unnamed task, and a Populate task. The first E is an
        ' Edit task with DateMacro 0, a date range, FilterSet and repeated tables.
        LoadFrom("<ConfigFile><Tasks>" &
            "<Task><Name>E</Name><Operation>" & CInt(TaskOperation.Edit) & "</Operation><DateMacro>0</DateMacro>" &
            "<FromDate>2024-01-01</FromDate><ToDate>2024-02-01</ToDate><FilterSet>True</FilterSet>" &
            "<Tables>Customer.Invoice.Customer.</Tables></Task>" &
            "<Task><Name>E</Name><DatabaseName>second</DatabaseName></Task>" &
            "<Task><Name></Name></Task>" &
            "<Task><Name>P</Name><Operation>" & CInt(TaskOperation.Populate) & "</Operation><DateMacro>0</DateMacro>" &
            "<FromDate>2024-01-01</FromDate></Task>" &
            "</Tasks></ConfigFile>", Sub(f) list.Load(f, duplicates, errorMessage))

        ' The duplicates flag is set because E appears twice. The first E is kept, so its
        ' DatabaseName stays empty rather than "second", and the unnamed task is dropped.
        Assert.True(duplicates)
        Assert.Equal("", errorMessage)
        Assert.Equal({"E", "P"}, list.tasks.Select(Function(t) t.Name))
        Dim e = list.ItemExists("E")
        Assert.Equal("", e.DatabaseName)
        ' For the Edit task, Load forces DateMacro to All, clears the from and to dates, and turns
        ' FilterSet off, whatever the XML held.
        Assert.Equal(qbDateMacro.All, e.DateMacro)
        Assert.Equal({"", ""}, {e.FromDate, e.ToDate})
        Assert.False(e.FilterSet)
        ' Tables text is split on periods and repeats are dropped, keeping first order.
        ' Customer.Invoice.Customer. gives Customer, Invoice, and the trailing period adds no
        ' empty item.
        Assert.Equal({"Customer", "Invoice"}, e.Tables)
        Dim p = list.ItemExists("P")
        ' Populate is left alone. The same DateMacro 0 that was forced to All for E comes back as
        ' Custom here, with its FromDate kept.
        Assert.Equal(qbDateMacro.Custom, p.DateMacro)
        Assert.Equal("2024-01-01", p.FromDate)

        ' Delete and Void are forced the same way.
        For Each op In {TaskOperation.Delete, TaskOperation.Void}
            LoadFrom("<ConfigFile><Tasks><Task><Name>X</Name><Operation>" & CInt(op) &
                "</Operation><DateMacro>0</DateMacro></Task></Tasks></ConfigFile>", Sub(f) list.Load(f))
            Assert.Equal(qbDateMacro.All, list.ItemExists("X").DateMacro)
        Next
    End Sub

    <Fact>
    Public Sub DatabasesItemExistsMoveAndUpdate()
        Dim list As New Databases
        ' Add takes a name and appends a new Database with that name.
        list.Add("A") : list.Add("B") : list.Add("C")
        Assert.Equal("B", list.ItemExists("B").Name)
        Assert.Null(list.ItemExists("Z"))
        ' Moving C to index 0 gives C, A, B. A name not in the list is ignored.
        list.MoveDatabasePosition("C", 0)
        list.MoveDatabasePosition("Z", 0)
        Assert.Equal({"C", "A", "B"}, list.databases.Select(Function(d) d.Name))
        Dim changed As New Database With {.Name = "A", .DbName = "new"}
        ' UpdateDatabase swaps in the new object at A's index without changing the order.
        list.UpdateDatabase(changed)
        Assert.Equal({"C", "A", "B"}, list.databases.Select(Function(d) d.Name))
        Assert.Same(changed, list.ItemExists("A"))
    End Sub

    <Fact>
    Public Sub DatabasesLoadKeepsTheFirstOfDuplicateNames()
        Dim list As New Databases
        Dim duplicates As Boolean = False
        LoadFrom("<ConfigFile><Databases>" &
            "<Database><Name>A</Name><DbName>first</DbName></Database>" &
            "<Database><Name>A</Name><DbName>second</DbName></Database>" &
            "<Database><Name></Name></Database>" &
            "<Database><Name>B</Name></Database>" &
            "</Databases></ConfigFile>", Sub(f) list.Load(f, duplicates))
        ' As with tasks, the first A is kept with DbName "first". The second A only sets the
        ' duplicates flag, and the unnamed entry is dropped.
        Assert.True(duplicates)
        Assert.Equal({"A", "B"}, list.databases.Select(Function(d) d.Name))
        Assert.Equal("first", list.ItemExists("A").DbName)
    End Sub
End Class
