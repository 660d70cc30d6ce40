Imports Xunit
Imports IxlaTra
Imports Enumerations

Public Class IxlaTraTaskAndDatabaseTests

    ''' <summary>
    ''' Runs the schedule calculation and converts NextRunDateTime, which is a string, back to a
    ''' Date for comparison.
    ''' </summary>
    Private Shared Function NextRun(t As Task) As Date
        t.CalculateNextTimeRun()
        Return CDate(t.NextRunDateTime)
    End Function

    ' TimeSplitter is reached through CalculateNextTimeRun, which reads StartTime with it.
    <Fact>
    Public Sub TimeSplitterReadsAmPmTimesAndFallsBackToNow()
        ' A start date of tomorrow keeps the result independent of the time the test runs. The
        ' first run is simply the start date at the start time.
        Dim tomorrow As Date = Date.Today.AddDays(1)
        Dim daily As New Task With {.RunTaskEvery = 3, .StartDate = tomorrow.ToString, .StartTime = "3:45 PM"}
        Assert.Equal(tomorrow.AddHours(15).AddMinutes(45), NextRun(daily))
        ' "12:30 AM" is read as 00:30, not 12:30.
        daily.StartTime = "12:30 AM"
        Assert.Equal(tomorrow.AddMinutes(30), NextRun(daily))

        Dim before As Date = Date.Now
        ' A 24-hour time without AM or PM is not read, and TimeSplitter falls back to the current
        ' time. Only the hour and minute are checked, bounded by the clock before and after the
        ' call.
        daily.StartTime = "15:45"
        Dim result As Date = NextRun(daily)
        Dim after As Date = Date.Now
        Dim hm As New TimeSpan(result.Hour, result.Minute, 0)
        Assert.Equal(tomorrow, result.Date)
        Assert.InRange(hm, New TimeSpan(before.Hour, before.Minute, 0), New TimeSpan(after.Hour, after.Minute, 0))
    End Sub

    <Fact>
    Public Sub CalculateNextTimeRunFollowsTheScheduleFields()
        Dim yesterday As Date = Date.Today.AddDays(-1)
        ' Every second day from yesterday: today is skipped.
        Dim everyOther As New Task With {.RunTaskEvery = 3, .RepeatRecur = 2, .StartDate = yesterday.ToString, .StartTime = "3:45 PM"}
        ' Starting yesterday and repeating every 2 days, runs fall on yesterday and then on
        ' yesterday + 2, tomorrow, at 3:45 PM.
        Assert.Equal(yesterday.AddDays(2).AddHours(15).AddMinutes(45), NextRun(everyOther))

        ' Weekly: only the weekday of the day after tomorrow.
        Dim target As Date = Date.Today.AddDays(2)
        Dim weekly As New Task With {.RunTaskEvery = 3, .WeeklyRun = True, .StartTime = "9:05 AM"}
        ' DaysOfTheWeek counts Sunday as 1, while DayOfWeek counts Sunday as 0, hence the + 1.
        weekly.DaysOfTheWeek.Add(CInt(target.DayOfWeek) + 1)
        Assert.Equal(target.AddHours(9).AddMinutes(5), NextRun(weekly))

        ' Every 30 minutes from 1:00 AM to 1:20 AM: one run a day, at 1:00 AM.
        Dim minutes As New Task With {.RunTaskEvery = 1, .RepeatRecur = 30, .StartDate = yesterday.ToString,
            .StartTime = "1:00 AM", .StopTime = "1:20 AM"}
        ' A 30-minute repeat inside a 20-minute window leaves only the 1:00 AM run each day. Once
        ' today's 1:00 AM has passed, the next run is tomorrow's.
        Dim expected As Date = Date.Today.AddHours(1)
        Dim result As Date = NextRun(minutes)
        If Date.Now >= expected Then expected = expected.AddDays(1)
        Assert.Equal(expected, result)

        ' Every 2 hours from a start in the future: the start itself.
        Dim hours As New Task With {.RunTaskEvery = 2, .RepeatRecur = 2, .StartDate = Date.Today.AddDays(3).ToString, .StartTime = "2:10 PM"}
        ' When the start lies in the future, the first run is the start itself, whatever the
        ' interval.
        Assert.Equal(Date.Today.AddDays(3).AddHours(14).AddMinutes(10), NextRun(hours))

        ' Not scheduled: NextRunDateTime is left as it was.
        Dim none As New Task With {.NextRunDateTime = "kept"}
        none.CalculateNextTimeRun()
        Assert.Equal("kept", none.NextRunDateTime)
    End Sub

    <Fact>
    Public Sub ConnectionStringPerDatabaseType()
        ' One Database object is switched between types, so the same server, port, user and
        ' password feed each format.
        Dim db As New Database With {.DbName = "qbdata", .DbServer = "srv", .DbUser = "u", .DbPassword = "p", .DbPort = "3307"}

        db.DbType = DatabaseType.MySQL
        Dim mysql = db.ConnectionString()
        ' MySQL puts server, port, user and password first and ends with SslMode=Disabled, since
        ' UseSSL is not set. The database name is not included.
        Assert.StartsWith("Server=srv;Port=3307;Uid=u;Pwd=p", mysql)
        Assert.EndsWith("SslMode=Disabled", mysql)
        Assert.DoesNotContain("qbdata", mysql)

        db.DbType = DatabaseType.SQLServer
        ' SQL Server joins server and port with a comma, and the database name is again left out.
        Assert.StartsWith("Data Source=srv,3307;User ID=u;Password=p", db.ConnectionString())
        Assert.DoesNotContain("qbdata", db.ConnectionString())
        db.IntegratedSecurity = True
        ' With IntegratedSecurity on, SSPI replaces the user and password pair.
        Assert.Contains("Integrated Security=SSPI", db.ConnectionString())
        Assert.DoesNotContain("Password", db.ConnectionString())

        db.DbType = DatabaseType.Azure
        ' Azure includes the database as Initial Catalog.
        Assert.Contains("Initial Catalog=qbdata", db.ConnectionString())

        db.DbType = DatabaseType.Oracle
        db.OracleSID = "ORCL"
        ' Oracle puts the SID into the descriptor and adds the user and password.
        Assert.Contains("(SID=ORCL)", db.ConnectionString())
        Assert.Contains("User Id=u;Password=p", db.ConnectionString())

        db.DbType = DatabaseType.Access
        db.NameAccessDB = "C:\data\qb.mdb"
        ' Access ignores the server fields and uses NameAccessDB as the data source, with the
        ' password.
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\data\qb.mdb;Jet OLEDB:Database Password=p", db.ConnectionString())

        db.Overwrite = True
        db.OverwriteConnectionString = "Server=other"
        ' The override applies whatever DbType is set.
        Assert.Equal("Server=other", db.ConnectionString)
    End Sub
End Class
