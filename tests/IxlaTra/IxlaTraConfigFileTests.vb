Imports System.IO
Imports Xunit
Imports IxlaTra
Imports Enumerations

' The config, mappings, filters and task statuses live in fixed files under LocalApplicationData,
' which task runs read and write too, so tests that write them run alone.
<CollectionDefinition("AppDataFiles", DisableParallelization:=True)>
Public Class AppDataFilesCollection
End Class

''' <summary>
''' Save and Load here use the real ConfigFile.xml and the Mappings folder, so this class must not
''' overlap other tests that write there.
''' </summary>
<Collection("AppDataFiles")>
Public Class IxlaTraConfigFileTests

    ''' <summary>
    ''' The folder where Save writes ConfigFile.xml and ConfigFile_BackUp.xml. The test reads both
    ''' back as raw text.
    ''' </summary>
    Private Shared ReadOnly DesktopFolder As String =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IxlaTra", "IxlaTraDesktop")

    ''' <summary>
    ''' Builds a MySQL database entry with every connection field filled. After a save and load the
    ''' test can then check which values came back.
    ''' </summary>
    Private Shared Function NewDatabase(name As String, password As String) As Database
        Dim db As New Database
        db.Name = name : db.DbName = name & "_db" : db.DbServer = "127.0.0.1" : db.DbPort = "3306"
        db.DbUser = "root" : db.DbPassword = password : db.DbType = DatabaseType.MySQL
        db.SDKDBVer = 8 : db.UseSSL = True
        Return db
    End Function

    <Fact>
    Public Sub SaveThenLoadGivesBackTheWholeConfig()
        Dim config As New IxlaTraConfig
        config.LSConsoleTimeout = 90
        config.ForceUpdateToQuickBooks = True
        config.QuantityOfRecordsToRqPerQuery = 250
        ' ShortCutSplitter reads the text "Name:Color:Action:Target". Eight buttons are built, and
        ' the Target of ShortCut 7 is later expected back as Task7.
        For i As Integer = 1 To 8
            Dim sc As New ShortCut
            sc.ShortCutSplitter("ShortCut " & i & ":Black:Run Task:Task" & i)
            config.ShortCutList.Add(sc)
        Next
        ' Company files are added with b before a. After loading they must keep insertion order
        ' rather than be sorted.
        config.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyPath = "C:\QB\b.qbw", .MappedLocation = True})
        config.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyPath = "C:\QB\a.qbw"})
        ' Databases are likewise added out of name order, Second before First. Second's password
        ' must come back unchanged.
        config.databases.databases.Add(NewDatabase("Second", "root"))
        Dim first = NewDatabase("First", "Pw1")
        ' With Overwrite set, ConnectionString returns OverwriteConnectionString as given. The
        ' loaded value must equal it, yet the saved XML must not contain the literal Pwd=root.
        first.Overwrite = True
        first.OverwriteConnectionString = "Server=127.0.0.1;Uid=root;Pwd=root"
        config.databases.databases.Add(first)
        ' One task has schedule, range and run-state fields filled, and a second has almost none.
        ' One round trip checks both saved values and defaults.
        Dim scheduled As New Task With {.Name = "Nightly", .CompanyFilePath = "C:\QB\a.qbw", .DatabaseName = "First",
            .Operation = TaskOperation.Refresh, .DateMacro = qbDateMacro.Custom, .FromDate = "2024-01-01", .ToDate = "2024-02-01",
            .NumberOfDayInChunk = 7, .RunTaskEvery = 3, .RepeatRecur = 2, .StartDate = "2024-01-01", .StartTime = "3:45 PM",
            .WeeklyRun = True, .RunCompleted = True, .LastRunStatus = "Completed", .LastRunDateTime = "x"}
        scheduled.Tables.AddRange({"Customer", "Item Inventory"})
        scheduled.TablesNotRun.Add("Invoice")
        ' DaysOfTheWeek holds enum members. After loading they are compared by their Integer
        ' values.
        scheduled.DaysOfTheWeek.AddRange({DaysOfTheWeek.Monday, DaysOfTheWeek.Friday})
        config.tasks.tasks.Add(scheduled)
        config.tasks.tasks.Add(New Task With {.Name = "Once", .Operation = TaskOperation.Populate})

        ' Save writes ConfigFile.xml and, as asserted further down, leaves ConfigFile_BackUp.xml
        ' beside it.
        config.Save()
        Dim loaded As New IxlaTraConfig
        ' The message is preset to "unset", so the later check for an empty string proves that
        ' Load wrote to the variable it was given.
        Dim errorMessage As String = "unset"
        ' No path is passed, so Load reads the ConfigFile.xml that Save has just written in the
        ' desktop folder.
        loaded.Load(False, errorMessage)

        Assert.Equal("", errorMessage)
        Assert.Equal(90, loaded.LSConsoleTimeout)
        Assert.True(loaded.ForceUpdateToQuickBooks)
        Assert.Equal(250, loaded.QuantityOfRecordsToRqPerQuery)
        ' SetOperationFieldToNULL was never set. True here is its default value surviving the
        ' round trip.
        Assert.True(loaded.SetOperationFieldToNULL)
        Assert.Equal(8, loaded.ShortCutList.Count)
        Assert.Equal("Task7", loaded.GetShortCutButtonByName("ShortCut 7").Target)
        Assert.Equal({"C:\QB\b.qbw", "C:\QB\a.qbw"}, loaded.companyFiles.companyFiles.Select(Function(c) c.CompanyPath))
        ' ItemExistsByCompanyPath finds an entry by its exact path. MappedLocation is True for b
        ' as saved, and False for a, which never set it.
        Assert.True(loaded.companyFiles.ItemExistsByCompanyPath("C:\QB\b.qbw").MappedLocation)
        Assert.False(loaded.companyFiles.ItemExistsByCompanyPath("C:\QB\a.qbw").MappedLocation)

        Assert.Equal({"Second", "First"}, loaded.databases.databases.Select(Function(d) d.Name))
        Dim db = loaded.databases.ItemExists("Second")
        Assert.Equal("root", db.DbPassword)
        Assert.Equal(DatabaseType.MySQL, db.DbType)
        Assert.Equal(8, db.SDKDBVer)
        Assert.True(db.UseSSL)
        ' First still has Overwrite on after loading, so ConnectionString yields the stored
        ' override text.
        Assert.Equal("Server=127.0.0.1;Uid=root;Pwd=root", loaded.databases.ItemExists("First").ConnectionString())
        Dim saved As String = File.ReadAllText(Path.Combine(DesktopFolder, "ConfigFile.xml"))
        Assert.DoesNotContain("Pwd=root", saved)
        Assert.True(File.Exists(Path.Combine(DesktopFolder, "ConfigFile_BackUp.xml")))

        Assert.Equal({"Nightly", "Once"}, loaded.tasks.tasks.Select(Function(t) t.Name))
        Dim t1 = loaded.tasks.ItemExists("Nightly")
        Assert.Equal(TaskOperation.Refresh, t1.Operation)
        Assert.Equal(qbDateMacro.Custom, t1.DateMacro)
        Assert.Equal("2024-02-01", t1.ToDate)
        Assert.Equal(7, t1.NumberOfDayInChunk)
        Assert.Equal({"Customer", "Item Inventory"}, t1.Tables)
        Assert.Equal({"Invoice"}, t1.TablesNotRun)
        Assert.Equal(3, t1.RunTaskEvery)
        Assert.Equal(2, t1.RepeatRecur)
        Assert.Equal("3:45 PM", t1.StartTime)
        ' Both sides are cast to Integer, so the comparison is on numbers whatever element type
        ' DaysOfTheWeek uses.
        Assert.Equal({CInt(DaysOfTheWeek.Monday), CInt(DaysOfTheWeek.Friday)}, t1.DaysOfTheWeek.Select(Function(d) CInt(d)))
        Assert.True(t1.RunCompleted)
        Assert.Equal("Completed", t1.LastRunStatus)
        Dim t2 = loaded.tasks.ItemExists("Once")
        ' A task saved with only a name and an operation loads with RunTaskEvery 0 and DateMacro
        ' All.
        Assert.Equal(0, t2.RunTaskEvery)
        Assert.Equal(qbDateMacro.All, t2.DateMacro)
    End Sub

    <Fact>
    Public Sub LoadFromConsolePathReadsThatFileAndKeepsDefaultsForMissingElements()
        ' GetTempFileName creates an empty file, which is then filled with hand-written XML
        ' holding only a few elements. Every setting not in the file must fall back to its
        ' default.
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file,
            "<ConfigFile><Settings><LSConsoleNumberoftry>4</LSConsoleNumberoftry>" &
            "<ShortCuts>ShortCut 1:Black:Settings:None-bad entry-ShortCut 3:Green:Add Task:None-</ShortCuts></Settings>" &
            "<CompanyFiles><CompanyFile><CompanyPath>C:\c.qbw</CompanyPath></CompanyFile></CompanyFiles>" &
            "<Databases><Database><Name>D</Name></Database></Databases>" &
            "<Tasks><Task><Name>T</Name></Task></Tasks></ConfigFile>")
        Dim config As New IxlaTraConfig
        ' The third argument makes Load read this file instead of the desktop ConfigFile.xml. The
        ' message is passed as a literal, so nothing is read back from it.
        config.Load(False, "", file)
        IO.File.Delete(file)

        ' Only LSConsoleNumberoftry is in the file. The timeout of 60 and the other values checked
        ' below are defaults.
        Assert.Equal(4, config.LSConsoleNumberoftry)
        Assert.Equal(60, config.LSConsoleTimeout)
        Assert.True(config.SetOperationFieldToNULL)
        ' The bad entry is dropped, so the second button is the one saved as ShortCut 3.
        Assert.Equal(2, config.ShortCutList.Count)
        Assert.Equal("Add Task", config.GetShortCutButtonByName("ShortCut 2").Action)
        Assert.Null(config.GetShortCutButtonByName("ShortCut 3"))
        Assert.False(config.companyFiles.ItemExistsByCompanyPath("C:\c.qbw").MappedLocation)
        Assert.Null(config.companyFiles.ItemExistsByCompanyPath("C:\other.qbw"))
        Dim db = config.databases.ItemExists("D")
        ' Database child elements missing from the XML load as empty strings, and DBTimeout loads
        ' as 30.
        Assert.Equal("", db.DbPassword)
        Assert.Equal("", db.OverwriteConnectionString)
        Assert.Equal(30, db.DBTimeout)
        Dim t = config.tasks.ItemExists("T")
        Assert.Equal(qbDateMacro.All, t.DateMacro)
        ' This is the status text a task has before its first run, as it stands in the code.
        Assert.Equal("it has't run yet", t.LastRunStatus)
        ' Missing list elements give empty lists, not Nothing, so callers can enumerate them
        ' directly.
        Assert.Empty(t.TablesNotRun)
        Assert.Empty(t.Tables)
    End Sub

    <Fact>
    Public Sub EmptyShortCutsGiveTheDefaultEightButtons()
        Dim file As String = Path.GetTempFileName()
        ' An empty ShortCuts element makes Load fill in eight default buttons.
        IO.File.WriteAllText(file, "<ConfigFile><Settings><ShortCuts/></Settings></ConfigFile>")
        Dim config As New IxlaTraConfig
        config.Load(False, "", file)
        IO.File.Delete(file)

        Assert.Equal(8, config.ShortCutList.Count)
        Dim sc = config.GetShortCutButtonByName("ShortCut 1")
        Assert.Equal({"ShortCut 1", "Light Blue", "Open Help File", "None"}, {sc.Name, sc.Color, sc.Action, sc.Target})
        ' SetShortCutBound joins Name, Color, Action and Target with colons. This is the same
        ' format ShortCutSplitter reads, so a button can be written and parsed back.
        sc.SetShortCutBound()
        Assert.Equal("ShortCut 1:Light Blue:Open Help File:None", sc.ShortCutBound)
    End Sub

    <Fact>
    Public Sub MappingsTaskStatusesAndFiltersSaveThenLoad()
        Dim mappings As New Mappings
        ' The mapping type is cast from the number 3, so the test needs no named member. The same
        ' value must come back after loading.
        Dim map As New Mapping With {.MappingName = "M1", .QuickBooksReferenceTable = qbTableName.Customer, .mMappingType = CType(3, MappingType)}
        map.ImportMappingFieldList.AddRange({"Name", "Phone"})
        map.ImportSetFilterCLientList.Add("F1")
        ' A fixed value or filter value that holds a period comes back as one item.
        map.ImportMappedFieldFixedValueByClientList.AddRange({"10.50", "Acme"})
        mappings.mMappings.Add(map)
        ' Mappings.Save writes ImportMappings.xml in the Mappings folder and a backup copy beside
        ' it.
        mappings.Save()
        Dim loadedMappings As New Mappings
        loadedMappings.Load()
        ' ItemExits finds the loaded mapping by its name.
        Dim m = loadedMappings.ItemExits("M1")
        Assert.Equal(qbTableName.Customer, m.QuickBooksReferenceTable)
        Assert.Equal(CType(3, MappingType), m.mMappingType)
        Assert.Equal({"Name", "Phone"}, m.ImportMappingFieldList)
        Assert.Equal({"F1"}, m.ImportSetFilterCLientList)
        Assert.Equal({"10.50", "Acme"}, m.ImportMappedFieldFixedValueByClientList)
        Dim mappingFolder = Path.Combine(DesktopFolder, "Mappings")
        ' After a save, the backup holds exactly the same text as the main file.
        Assert.Equal(File.ReadAllText(Path.Combine(mappingFolder, "ImportMappings.xml")),
                     File.ReadAllText(Path.Combine(mappingFolder, "ImportMappings_BackUp.xml")))

        Dim statuses As New TaskStatuses
        Dim status As New TaskStatus With {.TaskName = "T1", .LastRun = "now", .LastRunStatus = "Completed", .NextRun = "later", .RunCompleted = True}
        ' The tables not run must come back in the order they were given.
        status.SetTablesNotRun(New List(Of String) From {"Customer", "Invoice"})
        ' No status named T1 exists yet, so UpdateTaskStatuses must add it, as the lookup after
        ' loading shows.
        statuses.UpdateTaskStatuses(status)
        statuses.Save()
        Dim loadedStatuses As New TaskStatuses
        loadedStatuses.Load()
        Dim s = loadedStatuses.ItemExists("T1")
        Assert.Equal({"now", "Completed", "later"}, {s.LastRun, s.LastRunStatus, s.NextRun})
        Assert.True(s.RunCompleted)
        Assert.Equal({"Customer", "Invoice"}, s.TablesNotRun)

        Dim filters As New Filters
        ' MatchWholeWordOnly is set False explicitly so the load has to restore a non-default
        ' value. Column2 is left unfilled.
        Dim f As New Filter With {.FilterName = "F1", .FilterFunction = "Contains", .MatchWholeWordOnly = False, .Column1Header = "A"}
        ' "Inc." ends with a period, which must stay inside the one item after loading.
        f.Column1.AddRange({"x", "Inc."})
        filters.mFilterList.Add(f)
        filters.Save()
        Dim loadedFilters As New Filters
        loadedFilters.Load()
        Dim lf = loadedFilters.ItemExits("F1")
        Assert.Equal("Contains", lf.FilterFunction)
        Assert.False(lf.MatchWholeWordOnly)
        Assert.Equal({"x", "Inc."}, lf.Column1)
        ' An unfilled Column2 loads as an empty list.
        Assert.Empty(lf.Column2)
        Assert.Equal(File.ReadAllText(Path.Combine(mappingFolder, "MappingFilters.xml")),
                     File.ReadAllText(Path.Combine(mappingFolder, "MappingFilters_BackUp.xml")))
    End Sub
End Class
