Imports System.IO
Imports Xunit

' Runs the built LSConsole.exe under Mono as a user would, with its own app data folder (XDG_DATA_HOME) holding a
' config with one task. The console counts running LSConsole processes, so these tests run one after another.
Friend Class ConsoleRun
    Implements IDisposable
    Private ReadOnly mAppData As String = Path.Combine(Path.GetTempPath(), "lsconsole-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly DesktopFolder As String =
        Path.Combine(mAppData, "IxlaTra", "IxlaTraDesktop")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(DesktopFolder, "SharedData"))
        File.WriteAllText(Path.Combine(DesktopFolder, "ConfigFile.xml"),
            "<ConfigFile><Settings/><CompanyFiles/><Databases/><Tasks><Task><Name>Nightly Refresh</Name></Task></Tasks></ConfigFile>")
    End Sub

    Public ReadOnly Property StatusFile As String
        Get
            Return Path.Combine(DesktopFolder, "SharedData", "SchedulerServerStatus.xml")
        End Get
    End Property

    Public Function LogText() As String
        Return File.ReadAllText(Path.Combine(DesktopFolder, "Log Files", "LSConsole.txt"))
    End Function

    Public Function Run(ByVal args As String) As String
        Dim exe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
            "..", "..", "..", "LSConsole", "src", "bin", "Debug", "LSConsole.exe"))
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("XDG_DATA_HOME") = mAppData
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("LANG") = "en_US.UTF-8"
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mAppData, True)
    End Sub
End Class

<Collection("Console")>
Public Class ConsoleStartTests

    <Fact>
    Public Sub WithoutATaskNameItAsksForOne()
        Using console As New ConsoleRun
            Assert.Equal("Enter a task name in order to run it", console.Run("").Trim)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownTaskIsReportedAndLogged()
        Using console As New ConsoleRun
            Dim output As String = console.Run("Weekly Refresh")
            Assert.StartsWith("There is no task with that name.", output)
            Assert.Contains("There is no task with that name.. Console", console.LogText)
        End Using
    End Sub

End Class

<Collection("Console")>
Public Class ConsoleLicenceTests

    ' The task is known and nothing else runs: the console marks itself running, the licence check refuses, and the
    ' refusal is printed, logged and mailed before the mark is cleared (written back as Stopped).
    <Fact>
    Public Sub AKnownTaskIsRefusedByTheLicenceCheck()
        Using console As New ConsoleRun
            Dim smtp As New SuiteClasses.LSEmailTests.SmtpListener
            smtp.Start()
            Dim output As String
            Try
                File.WriteAllText(Path.Combine(console.DesktopFolder, "EmailSettings.xml"),
                    "<EmailSettings><SmtpServer>127.0.0.1</SmtpServer><Port>" & smtp.Port.ToString & "</Port>" &
                    "<From>ixlatra@example.com</From><To>admin@example.com</To><TaskFails>true</TaskFails></EmailSettings>")
                output = console.Run("Nightly Refresh")
            Finally
                smtp.Stop()
            End Try

            Assert.StartsWith("An error was thrown. Message: Error running task: Nightly Refresh. IxlaTra Desktop Console didn't find either a trial or subscription license.", output)
            Assert.Contains("didn't find either a trial or subscription license. Go to IxlaTra Desktop to register, or contact the IxlaTra Support team, please.. Method: Main", console.LogText)
            Assert.Contains("<Status>0</Status>", File.ReadAllText(console.StatusFile))
            Dim message As String = Assert.Single(smtp.Messages)
            Assert.Contains("Nightly Refresh", message)
            Assert.Contains("subscription license", message)
            Assert.False(File.Exists(Path.Combine(console.DesktopFolder, "LSConsoleLEC.txt")))
        End Using
    End Sub

End Class

<Collection("Console")>
Public Class ConsoleStatusTests

    ' A status held by the scheduler server or IxlaTra Desktop stops the console and is left as it is. A console mark
    ' left behind with no other console running is cleared, and the run goes on to the licence check.
    <Theory>
    <InlineData(1, "Scheduler Server is running at this moment", 1)>
    <InlineData(3, "Scheduler Server is running a task at this moment", 3)>
    <InlineData(4, "IxlaTra UI is running a task at this moment", 4)>
    <InlineData(5, "An error was thrown. Message: Error running task: Nightly Refresh. IxlaTra Desktop Console didn't find either a trial or subscription license. Go to IxlaTra Desktop to register, or contact the IxlaTra Support team, please.", 0)>
    Public Sub TheSharedStatusDecidesWhetherTheTaskStarts(ByVal held As Integer, ByVal expected As String, ByVal after As Integer)
        Using console As New ConsoleRun
            File.WriteAllText(console.StatusFile, "<SharedData><Status>" & held.ToString & "</Status></SharedData>")
            Dim output As String = console.Run("Nightly Refresh")
            Assert.Equal(expected, output.Trim)
            Assert.Contains("<Status>" & after.ToString & "</Status>", File.ReadAllText(console.StatusFile))
        End Using
    End Sub

End Class
