Imports System.IO
Imports System.Xml
Imports Enumerations

' Run status shared by the Task Scheduler Server, IxlaTra Desktop and each IxlaTra Console process.
' Codes follow the SchedulerServerStatus description list in Enumerations (0 Idle, 1 Running, 2 Pause, 3 Running Task,
' 4 IxlaTraUI Running Task, 5 IxlaTra Console Running Task).
Public Enum SchedulerServerStatus
    Stopped = 0
    RunningServer = 1
    RunningTask = 3
    RunningIxlaTraUITask = 4
    RunningIxlaTraConsoleTask = 5
    UnreachingStatus = -1
End Enum

' The status is kept in a small XML file in the SharedData folder under the local application data folder, so that
' separate processes see the same status. Each change is a read-modify-write on the file opened without sharing.
Public Class SharedData
    Private mLog As New LSLogFile
    Private mMyName As String = "SharedData"
    Private Const mStatusFileName As String = "SchedulerServerStatus.xml"
    Private Const mTries As Integer = 50

    Private Function SharedDataFolder() As String
        Dim appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        Return Path.Combine(appDataPath, "IxlaTra", "IxlaTraDesktop", "SharedData")
    End Function

    Private Function StatusFilePath() As String
        Return Path.Combine(SharedDataFolder(), mStatusFileName)
    End Function

    ' Opens the status file for an exclusive read-modify-write, waiting a little while another process holds it.
    Private Function OpenStatusFile() As FileStream
        Directory.CreateDirectory(SharedDataFolder())
        Dim _Try As Integer = 1
        While True
            Try
                Return New FileStream(StatusFilePath(), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Catch ex As IOException
                If _Try >= mTries Then Throw
                _Try = _Try + 1
                System.Threading.Thread.Sleep(20)
            End Try
        End While
        Return Nothing
    End Function

    ' An empty (new) file reads as Stopped.
    Private Function ReadStatus(ByVal stream As Stream) As SchedulerServerStatus
        If stream.Length = 0 Then Return SchedulerServerStatus.Stopped
        stream.Position = 0
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(stream)
        Dim _Node As XmlNode = xmlDoc.SelectSingleNode("SharedData/Status")
        If _Node Is Nothing Then Throw New InvalidDataException("The shared status file holds no status.")
        Dim _Code As Integer = Integer.Parse(_Node.InnerText)
        If Not [Enum].IsDefined(GetType(SchedulerServerStatus), _Code) Then
            Throw New InvalidDataException("Unknown shared status: " & _Node.InnerText)
        End If
        Return CType(_Code, SchedulerServerStatus)
    End Function

    Private Sub WriteStatus(ByVal stream As Stream, ByVal status As SchedulerServerStatus)
        Dim xmlDoc As New XmlDocument
        Dim root As XmlElement = xmlDoc.CreateElement("SharedData")
        Dim statusElem As XmlElement = xmlDoc.CreateElement("Status")
        statusElem.InnerText = CInt(status).ToString
        root.AppendChild(statusElem)
        xmlDoc.AppendChild(root)
        stream.SetLength(0)
        stream.Position = 0
        xmlDoc.Save(stream)
        stream.Flush()
    End Sub

    ' The status as the file holds it; UnreachingStatus when the file is missing or cannot be read.
    Public Function GetStatus() As SchedulerServerStatus
        Try
            If Not File.Exists(StatusFilePath()) Then Return SchedulerServerStatus.UnreachingStatus
            Using stream As FileStream = OpenStatusFile()
                Return ReadStatus(stream)
            End Using
        Catch ex As Exception
            mLog.LogEntry("E", ex.Message & ". Method: GetStatus", mMyName, False)
            Return SchedulerServerStatus.UnreachingStatus
        End Try
    End Function

    ' Marks the console as running a task when neither the server nor IxlaTra Desktop is busy. Otherwise the status
    ' is left as it is and _Result says who holds it: "ServerRunning", "ServerRunningTask", "IxlaTraUIRunningTask",
    ' or "error" when the status could not be read or written.
    Public Sub SetToIxlaTraConsoleRunningTask_ToRun(ByRef _Result As String)
        Try
            Using stream As FileStream = OpenStatusFile()
                Select Case ReadStatus(stream)
                    Case SchedulerServerStatus.RunningServer
                        _Result = "ServerRunning"
                    Case SchedulerServerStatus.RunningTask
                        _Result = "ServerRunningTask"
                    Case SchedulerServerStatus.RunningIxlaTraUITask
                        _Result = "IxlaTraUIRunningTask"
                    Case Else
                        WriteStatus(stream, SchedulerServerStatus.RunningIxlaTraConsoleTask)
                End Select
            End Using
        Catch ex As Exception
            _Result = "error"
            mLog.LogEntry("E", ex.Message & ". Method: SetToIxlaTraConsoleRunningTask_ToRun", mMyName, False)
        End Try
    End Sub

    ' Clears the console's own mark; a status set by the server or IxlaTra Desktop is left alone.
    Public Sub SetToIxlaTraConsoleRunningTask_ToStop()
        Try
            Using stream As FileStream = OpenStatusFile()
                If ReadStatus(stream) = SchedulerServerStatus.RunningIxlaTraConsoleTask Then
                    WriteStatus(stream, SchedulerServerStatus.Stopped)
                End If
            End Using
        Catch ex As Exception
            mLog.LogEntry("E", ex.Message & ". Method: SetToIxlaTraConsoleRunningTask_ToStop", mMyName, False)
        End Try
    End Sub

End Class
