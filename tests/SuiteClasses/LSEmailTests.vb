Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit
Imports LSEmailNotification

Namespace SuiteClasses

<Collection("SuiteClasses")>
Public Class LSEmailTests

    ''' <summary>
    ''' The path is the per-user application-data location, and these tests rely on LSEmail.Load
    ''' reading this exact file, so each test writes it before Load and deletes it in Finally.
    ''' </summary>
    Friend Shared Function SettingsFile() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "IxlaTra", "IxlaTraDesktop", "EmailSettings.xml")
    End Function

    Friend Shared Sub WriteSettings(ByVal port As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile()))
        File.WriteAllText(SettingsFile(), "<EmailSettings><SmtpServer>127.0.0.1</SmtpServer><Port>" & port.ToString &
                          "</Port><EnableSsl>false</EnableSsl><From>ixlatra@example.com</From><To>admin@example.com</To>" &
                          "<TaskCompletes>true</TaskCompletes><TaskFails>true</TaskFails></EmailSettings>")
    End Sub

    ' A tiny SMTP server on 127.0.0.1: answers each session and keeps the DATA of every message it receives.
    Friend Class SmtpListener
        ''' <summary>
        ''' Port 0 lets the operating system choose a free port; the real number appears in
        ''' LocalEndpoint only after Start, so read Port after calling Start.
        ''' </summary>
        Public ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)
        ''' <summary>
        ''' Filled by the Serve thread under SyncLock; tests read it only after Stop has joined that
        ''' thread, so the list is complete when asserted.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)
        Private mThread As Thread

        Public ReadOnly Property Port As Integer
            Get
                Return CType(Listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Start()
            Listener.Start()
            mThread = New Thread(AddressOf Serve)
            ' A background thread cannot keep the test process alive if AcceptTcpClient is still
            ' blocked.
            mThread.IsBackground = True
            mThread.Start()
        End Sub

        Public Sub [Stop]()
            ' Stopping the listener makes the blocked AcceptTcpClient throw, which ends Serve;
            ' Join then waits up to five seconds so all captured messages are in place.
            Listener.Stop()
            mThread.Join(5000)
        End Sub

        Private Sub Serve()
            Try
                While True
                    ' Sessions are served one at a time, and each is fully handled before the next
                    ' connection is accepted.
                    Using client As TcpClient = Listener.AcceptTcpClient()
                        Dim stream As NetworkStream = client.GetStream()
                        Dim reader As New StreamReader(stream, Encoding.ASCII)
                        Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                        ' An SMTP client waits for the 220 greeting before it sends its first
                        ' command.
                        writer.WriteLine("220 localhost")
                        Dim line As String = reader.ReadLine()
                        While line IsNot Nothing
                            ' The first word of the command decides the reply, in any letter case:
                            ' "mail FROM:<a@b>" becomes "MAIL" and gets "250 ok".
                            Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                            If verb = "DATA" Then
                                writer.WriteLine("354 go ahead")
                                Dim data As New StringBuilder
                                Dim dataLine As String = reader.ReadLine()
                                ' DATA ends at a line holding only "."; the stored text keeps
                                ' headers and body exactly as sent.
                                While dataLine IsNot Nothing AndAlso dataLine <> "."
                                    data.AppendLine(dataLine)
                                    dataLine = reader.ReadLine()
                                End While
                                SyncLock Messages
                                    Messages.Add(data.ToString)
                                End SyncLock
                                writer.WriteLine("250 queued")
                            ElseIf verb = "QUIT" Then
                                writer.WriteLine("221 bye")
                                ' Leaves only the command loop, so the client is disposed and the
                                ' outer loop accepts the next session.
                                Exit While
                            Else
                                writer.WriteLine("250 ok")
                            End If
                            ' Nothing means the client closed without QUIT, which also ends the
                            ' session.
                            line = reader.ReadLine()
                        End While
                    End Using
                End While
            Catch ex As SocketException
                ' the listener was stopped
            Catch ex As ObjectDisposedException
            End Try
        End Sub
    End Class

    <Fact>
    Public Sub SendsTheTaskNotificationToTheConfiguredServer()
        Dim smtp As New SmtpListener
        smtp.Start()
        Try
            WriteSettings(smtp.Port)
            Dim email As New LSEmail
            email.Load()
            ' Confirms that Load took the settings file written just before.
            Assert.True(email.TaskFails)
            email.SendEmailTaskNotification("NightlyRefresh", New List(Of String) From {"Customers" & vbTab & "Populate" & vbTab & "boom"},
                                            New List(Of String), False, True, "Cancelled by user")
        Finally
            ' Stop runs before the assertions so that Join guarantees the send's session has been
            ' recorded.
            File.Delete(SettingsFile())
            smtp.Stop()
        End Try
        ' Exactly one message must have arrived.
        Dim message As String = Assert.Single(smtp.Messages)
        Assert.Contains("NightlyRefresh", message)
        Assert.Contains("Cancelled by user", message)
        Assert.Contains("failed", message)
    End Sub

    <Fact>
    Public Sub WithoutSettingsNothingIsSentAndAFailedSendIsNotThrown()
        Dim smtp As New SmtpListener
        smtp.Start()
        Dim port As Integer = smtp.Port
        Try
            WriteSettings(port)
            Dim email As New LSEmail
            email.Load()
            ' Deleting the file and loading again shows that a missing file resets the settings,
            ' as the False TaskCompletes check proves.
            File.Delete(SettingsFile())
            email.Load()
            Assert.False(email.TaskCompletes)
            email.SendEmailTaskNotification("NightlyRefresh", New List(Of String), New List(Of String), False, True, "reason")
            ' No queued connection and no captured message together show that no send was
            ' attempted.
            Assert.False(smtp.Listener.Pending())
            Assert.Empty(smtp.Messages)

            ' With the listener stopped the port refuses connections, so this send fails; the test
            ' passes only if SendEmailTaskNotification does not throw.
            smtp.Stop()
            WriteSettings(port)
            email.Load()
            email.SendEmailTaskNotification("NightlyRefresh", New List(Of String), New List(Of String), True, False, "")
        Finally
            File.Delete(SettingsFile())
            ' Stop is called a second time here, on a listener and thread that have already ended.
            smtp.Stop()
        End Try
    End Sub

End Class

End Namespace
