Imports System.IO
Imports Xunit
Imports LSSchedulerServerController

Namespace SuiteClasses

<Collection("SuiteClasses")>
Public Class SharedDataTests

    ''' <summary>
    ''' This is the file through which separate SharedData instances see each other's status.
    ''' </summary>
    Private Shared Function StatusFile() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "IxlaTra", "IxlaTraDesktop", "SharedData", "SchedulerServerStatus.xml")
    End Function

    ' Writes a status as the scheduler server or IxlaTra Desktop would.
    Private Shared Sub WriteStatus(ByVal status As SchedulerServerStatus)
        Directory.CreateDirectory(Path.GetDirectoryName(StatusFile()))
        ' The status is stored as the integer value of the enum.
        File.WriteAllText(StatusFile(), "<SharedData><Status>" & CInt(status).ToString & "</Status></SharedData>")
    End Sub

    <Fact>
    Public Sub TwoInstancesShareTheConsoleStatusThroughTheFile()
        Try
            ' Starting with no file, a read is expected to give UnreachingStatus.
            File.Delete(StatusFile())
            Dim console As New SharedData
            ' The two instances share nothing in memory, so every change must pass through the
            ' file.
            Dim other As New SharedData
            Assert.Equal(SchedulerServerStatus.UnreachingStatus, other.GetStatus())

            Dim result As String = ""
            ' Success leaves result unchanged and writes the console-task status that the other
            ' instance then reads.
            console.SetToIxlaTraConsoleRunningTask_ToRun(result)
            Assert.Equal("", result)
            Assert.Equal(SchedulerServerStatus.RunningIxlaTraConsoleTask, other.GetStatus())

            other.SetToIxlaTraConsoleRunningTask_ToStop()
            Assert.Equal(SchedulerServerStatus.Stopped, console.GetStatus())
        Finally
            File.Delete(StatusFile())
        End Try
    End Sub

    <Fact>
    Public Sub ToRunRefusesWhileAnotherHoldsTheStatusAndToStopLeavesItAlone()
        ' Each status held by another party is paired with the text that ToRun must report when
        ' refusing.
        Dim cases As New Dictionary(Of SchedulerServerStatus, String) From {
            {SchedulerServerStatus.RunningServer, "ServerRunning"},
            {SchedulerServerStatus.RunningTask, "ServerRunningTask"},
            {SchedulerServerStatus.RunningIxlaTraUITask, "IxlaTraUIRunningTask"}}
        Try
            Dim console As New SharedData
            For Each held In cases
                WriteStatus(held.Key)
                Dim result As String = ""
                console.SetToIxlaTraConsoleRunningTask_ToRun(result)
                Assert.Equal(held.Value, result)
                console.SetToIxlaTraConsoleRunningTask_ToStop()
                ' A fresh instance reads the file, showing that ToStop from a caller that was
                ' refused leaves the held status in place.
                Assert.Equal(held.Key, New SharedData().GetStatus())
            Next
        Finally
            File.Delete(StatusFile())
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableStatusFileGivesErrorAndUnreachingStatus()
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(StatusFile()))
            ' Content that is not XML must make ToRun report "error" and make GetStatus give
            ' UnreachingStatus.
            File.WriteAllText(StatusFile(), "not a status")
            Dim console As New SharedData
            Dim result As String = ""
            console.SetToIxlaTraConsoleRunningTask_ToRun(result)
            Assert.Equal("error", result)
            Assert.Equal(SchedulerServerStatus.UnreachingStatus, console.GetStatus())
        Finally
            File.Delete(StatusFile())
        End Try
    End Sub

End Class

End Namespace
