Imports System.IO
Imports System.Threading
Imports Xunit
Imports Enumerations

Public Class QBEnumerationsTests

    ''' <summary>
    ''' xUnit builds a new instance of the test class for each fact, so each test gets its own
    ''' QBEnumerations and no lookup state carries over between tests.
    ''' </summary>
    Private ReadOnly mEnums As New QBEnumerations

    <Fact>
    Public Sub LookUpsReturnTheListedCodesLabelsAndTags()
        ' In the date macro list, code 18 maps to the tag LastMonth and also to the label "Last
        ' Month". Tag and description are two separate columns of the same entry, and each lookup
        ' returns only its own column.
        Dim macros = mEnums.GetQBEnumByEnumType(EnumType.qbDateMacro)
        Assert.Equal(18, macros.GetEnumCodeByXmlTag("LastMonth"))
        Assert.Equal("Last Month", macros.GetEnumDescriptionByCode(18))
        Assert.Equal("LastFiscalQuarter", macros.GetEnumXMLtagByCode(22))
        ' Enum members are passed where an Integer code is expected. This works only because each
        ' member's numeric value is its list code.
        Assert.Equal("Customer", mEnums.GetQBEnumByEnumType(EnumType.qbTableName).GetEnumXMLtagByCode(qbTableName.Customer))
        Assert.Equal("QuickBooks Report", mEnums.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(TaskOperation.PopulateReport))
    End Sub

    ' Config, mapping and report files store the enums' numbers, and the lists turn those numbers into
    ' QuickBooks tags and labels: every member that has a list code must carry that entry's name.
    <Fact>
    Public Sub EveryEnumMemberWithAListCodeNamesThatEntry()
        Dim checkedLists As Integer = 0
        ' Every enum in the assembly that holds QBEnum is scanned, except EnumType itself, which
        ' is the key enum rather than a list.
        For Each t As Type In GetType(QBEnum).Assembly.GetTypes().Where(Function(x) x.IsEnum AndAlso x IsNot GetType(EnumType))
            Dim key As EnumType
            ' An enum whose name is not a member of EnumType has no list to check, so it is
            ' skipped and not counted.
            If Not [Enum].TryParse(t.Name, key) Then Continue For
            Dim list = mEnums.GetQBEnumByEnumType(key)
            checkedLists += 1
            For Each name As String In [Enum].GetNames(t)
                ' The member's numeric value is the code that config, mapping and report files
                ' store. Looking it up must give back the tag of the same name.
                Dim code As Integer = CInt([Enum].Parse(t, name))
                Dim tag As String = list.GetEnumXMLtagByCode(code)
                ' An empty tag is taken to mean the code has no internal name in the list.
                ' Label-only lists, and members with no entry, therefore pass without a
                ' comparison.
                If tag = "" Then Continue For
                ' The comparison ignores case, so a member named Account would match a tag spelled
                ' account.
                Assert.True(String.Equals(tag, name, StringComparison.OrdinalIgnoreCase), t.Name & "." & name & " = " & code & " is '" & tag & "' in the list")
            Next
        Next
        ' Guards against the loop passing while checking nothing. More than 25 enums must have
        ' matched an EnumType key and had their lists visited.
        Assert.True(checkedLists > 25)
    End Sub

    ' The lists without internal names are told apart by label only.
    <Fact>
    Public Sub StoredCodesOfTheLabelOnlyLists()
        Dim db = mEnums.GetQBEnumByEnumType(EnumType.DatabaseType)
        ' Assert.Equal on two sequences compares element by element in order. Each DatabaseType
        ' member is therefore tied to its own label, not just to some label in the set.
        Assert.Equal({"Access", "MySql Server", "Sql Server", "Oracle", "Azure"},
                     {DatabaseType.Access, DatabaseType.MySQL, DatabaseType.SQLServer, DatabaseType.Oracle, DatabaseType.Azure}.Select(Function(d) db.GetEnumDescriptionByCode(d)))
        Dim op = mEnums.GetQBEnumByEnumType(EnumType.TaskOperation)
        Assert.Equal("Update and Refresh", op.GetEnumDescriptionByCode(TaskOperation.RefreshDatabaseAndUpdateQuickBooks))
        ' A member with no entry in the list gives an empty description instead of a throw.
        Assert.Equal("", db.GetEnumDescriptionByCode(DatabaseType.PostgreSQL))
    End Sub

    ' Callers use the result of GetQBEnumByEnumType at once.
    <Fact>
    Public Sub EveryEnumTypeHasItsList()
        ' Each EnumType key is checked for two things: that some list exists, and that the list
        ' reports back the same key. A lookup table pointing at the wrong list is caught as well
        ' as a missing one.
        For Each key As EnumType In [Enum].GetValues(GetType(EnumType))
            Assert.True(mEnums.GetQBEnumByEnumType(key) IsNot Nothing, key.ToString())
            Assert.Equal(key, mEnums.GetQBEnumByEnumType(key).enumType)
        Next
    End Sub

    ' Report.vb counts a column with an unknown ColType tag as row data by catching this throw.
    <Fact>
    Public Sub GetEnumCodeByXmlTagThrowsOnATagTheListLacks()
        Dim rowTypes = mEnums.GetQBEnumByEnumType(EnumType.qbRowType)
        ' Tag lookup is case-sensitive. Lower-case account is found with code 1, while Account
        ' throws ArgumentException.
        Assert.Equal(1, rowTypes.GetEnumCodeByXmlTag("account"))
        Assert.Throws(Of ArgumentException)(Function() rowTypes.GetEnumCodeByXmlTag("Account"))
        ' Labels are not tags. The label "Last Month" throws even though the tag LastMonth exists
        ' for the same entry.
        Assert.Throws(Of ArgumentException)(Function() mEnums.GetQBEnumByEnumType(EnumType.qbDateMacro).GetEnumCodeByXmlTag("Last Month"))
        ' An empty string is not a tag, even in a list whose entries carry labels only.
        Assert.Throws(Of ArgumentException)(Function() mEnums.GetQBEnumByEnumType(EnumType.DatabaseType).GetEnumCodeByXmlTag(""))
    End Sub
End Class

Public Class LSLogFileTests

    ''' <summary>
    ''' Builds the path LSLogFile writes to: one .txt file per source name in the Log Files folder
    ''' under LocalApplicationData.
    ''' </summary>
    Private Shared Function LogFile(source As String) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "IxlaTra", "IxlaTraDesktop", "Log Files", source & ".txt")
    End Function

    <Fact>
    Public Sub LogEntryWritesDatedEntriesToTheSourcesFile()
        ' The GUID suffix gives this run its own log file. Lines left by earlier runs or other
        ' tests cannot enter the line count.
        Dim source As String = "EnumTest" & Guid.NewGuid().ToString("N")
        Dim log As New LSLogFile
        ' The fourth argument False appends. The next call omits the argument and still appends,
        ' as the two-line count shows.
        log.LogEntry("I", "first", source, False)
        log.LogEntry("E", "second", source)
        Dim lines = File.ReadAllLines(LogFile(source))
        Assert.Equal(2, lines.Length)
        ' Each line is a yyyy-MM-dd HH:mm:ss stamp, a tab, the level, a tab and the text, with
        ' nothing after the text.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\tI\tfirst$", lines(0))
        Assert.EndsWith(vbTab & "E" & vbTab & "second", lines(1))
        File.Delete(LogFile(source))
    End Sub

    <Fact>
    Public Sub TwoArgumentEntriesGoToSDKCore()
        Dim text As String = "two-argument " & Guid.NewGuid().ToString("N")
        ' With no source given, the entry goes to SDKCore.txt. That file is shared and not
        ' deleted, so the test searches for its own unique text rather than counting lines.
        Call New LSLogFile().LogEntry("W", text)
        Assert.Contains(vbTab & "W" & vbTab & text, File.ReadAllText(LogFile("SDKCore")))
    End Sub

    <Fact>
    Public Sub NewFileStartsTheSourcesLogAfresh()
        Dim source As String = "EnumTest" & Guid.NewGuid().ToString("N")
        Dim log As New LSLogFile
        log.LogEntry("I", "old run", source, False)
        ' True as the fourth argument starts the file over before writing. The "old run" line is
        ' gone and "Starting task" becomes the first line, followed by the appended "next".
        log.LogEntry("I", "Starting task", source, True)
        log.LogEntry("I", "next", source, False)
        Dim lines = File.ReadAllLines(LogFile(source))
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("Starting task", lines(0))
        File.Delete(LogFile(source))
    End Sub

    <Fact>
    Public Sub EntriesFromManyThreadsAreAllKeptAndAFailureNeverThrows()
        Dim source As String = "EnumTest" & Guid.NewGuid().ToString("N")
        Dim threads As New List(Of Thread)
        ' Eight threads each use their own LSLogFile instance on one shared file. Serialising per
        ' object would not be enough: all 8 × 50 = 400 entries must survive.
        For t As Integer = 0 To 7
            Dim n As Integer = t
            threads.Add(New Thread(Sub()
                                       Dim log As New LSLogFile
                                       For i As Integer = 1 To 50
                                           log.LogEntry("I", n & "-" & i, source, False)
                                       Next
                                   End Sub))
        Next
        threads.ForEach(Sub(x) x.Start())
        threads.ForEach(Sub(x) x.Join())
        ' Each text n-i occurs once, so 400 distinct lines means no entry was lost or overwritten
        ' by another thread's write.
        Assert.Equal(400, File.ReadAllLines(LogFile(source)).Distinct().Count())
        File.Delete(LogFile(source))

        ' A NUL character makes the file path invalid. The call has no assertion: the test passes
        ' only if LogEntry absorbs the failure instead of throwing.
        Call New LSLogFile().LogEntry("E", "unwritable", "bad" & ChrW(0) & "name", False)
    End Sub
End Class
