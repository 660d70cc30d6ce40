Imports System.IO

''' <summary>
''' The log of every part: one text file per source name (SDKCore.txt, SDKDB.txt, ...) in the
''' "IxlaTra\IxlaTraDesktop\Log Files" folder under LocalApplicationData. Each entry is one line
''' of date and time, level and message. Writing is serialised over all instances and never throws.
''' </summary>
Public Class LSLogFile

    Private Shared ReadOnly mLock As New Object

    Public Sub LogEntry(level As String, message As String, Optional source As String = "SDKCore", Optional newFile As Boolean = False)
        Try
            Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\IxlaTra\IxlaTraDesktop\Log Files"
            Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & level & vbTab & message & vbCrLf
            SyncLock mLock
                Directory.CreateDirectory(folder)
                Dim fileName As String = folder & "\" & source & ".txt"
                ' A new file replaces the previous log of this source.
                If newFile Then
                    File.WriteAllText(fileName, line)
                Else
                    File.AppendAllText(fileName, line)
                End If
            End SyncLock
        Catch
            ' Logging must never break the caller.
        End Try
    End Sub
End Class
