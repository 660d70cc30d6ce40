Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Xml
Imports Enumerations

' E-mail notification of task runs. The settings (SMTP server, port, SSL, user, password, sender, recipients and the
' two switches TaskCompletes / TaskFails) are read from EmailSettings.xml in the IxlaTra\IxlaTraDesktop folder under the
' local application data folder:
'   <EmailSettings><SmtpServer/><Port/><EnableSsl/><User/><Password/><From/><To/><TaskCompletes/><TaskFails/></EmailSettings>
' <To> may hold several addresses separated by ";" or ",".
Public Class LSEmail
    ''' <summary>
    ''' Failures in Load and in SendEmailTaskNotification are logged here at level "E", and a
    ''' successful send at level "I".
    ''' </summary>
    Private mLog As New LSLogFile
    Private mMyName As String = "LSEmail"
    Private Const mSettingsFileName As String = "EmailSettings.xml"

    ''' <summary>
    ''' This gates sending. It stays false until Load finds a non-empty server, sender and To text,
    ''' and SendEmailTaskNotification returns at once while it is false.
    ''' </summary>
    Private mLoaded As Boolean = False
    Private mSmtpServer As String = ""
    ''' <summary>
    ''' This is the port used when the file gives no Port element, or gives text that is not an
    ''' integer.
    ''' </summary>
    Private mPort As Integer = 25
    Private mEnableSsl As Boolean = False
    Private mUser As String = ""
    Private mPassword As String = ""
    Private mFrom As String = ""
    Private mTo As String = ""

    ''' <summary>
    ''' Within this class these two are only set by Load. SendEmailTaskNotification reads its own
    ''' _TaskCompletes and _TaskFails arguments instead of these properties.
    ''' </summary>
    Public Property TaskCompletes As Boolean = False
    Public Property TaskFails As Boolean = False

    Private Function SettingsFilePath() As String
        Dim appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        ' The result is <LocalApplicationData>\IxlaTra\IxlaTraDesktop\EmailSettings.xml. The
        ' folder is not created here, and Load only checks whether the file exists.
        Return Path.Combine(appDataPath, "IxlaTra", "IxlaTraDesktop", mSettingsFileName)
    End Function

    Private Function NodeText(ByVal xmlDoc As XmlDocument, ByVal name As String) As String
        ' The XPath is relative to the document node, so the root element must be EmailSettings. A
        ' missing element gives "", and surrounding whitespace is trimmed from the ones found.
        Dim _Node As XmlNode = xmlDoc.SelectSingleNode("EmailSettings/" & name)
        If _Node Is Nothing Then Return ""
        Return _Node.InnerText.Trim
    End Function

    ' Reads the settings file. No file (or an unreadable one): nothing is configured and nothing will be sent.
    Public Sub Load()
        ' These are reset before the Try, so a later Load that fails or finds no file turns
        ' sending off even after an earlier good Load. The other fields keep their old values but
        ' go unused while mLoaded is false.
        mLoaded = False
        TaskCompletes = False
        TaskFails = False
        Try
            Dim fileName As String = SettingsFilePath()
            If Not File.Exists(fileName) Then Exit Sub
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(fileName)
            mSmtpServer = NodeText(xmlDoc, "SmtpServer")
            ' TryParse writes 0 into mPort when the text is empty or not numeric, so the default
            ' 25 is put back. A Port of "587" gives 587.
            If Not Integer.TryParse(NodeText(xmlDoc, "Port"), mPort) Then mPort = 25
            ' Only the text true, in any letter case, switches SSL on. "1", "yes" or an empty
            ' element leave it off, and the two task switches below use the same test.
            mEnableSsl = (NodeText(xmlDoc, "EnableSsl").ToLower = "true")
            mUser = NodeText(xmlDoc, "User")
            mPassword = NodeText(xmlDoc, "Password")
            mFrom = NodeText(xmlDoc, "From")
            mTo = NodeText(xmlDoc, "To")
            TaskCompletes = (NodeText(xmlDoc, "TaskCompletes").ToLower = "true")
            TaskFails = (NodeText(xmlDoc, "TaskFails").ToLower = "true")
            ' User and Password may stay empty. A file lacking SmtpServer, From or To still sets
            ' the two switches, but sending stays off.
            mLoaded = (mSmtpServer <> "" AndAlso mFrom <> "" AndAlso mTo <> "")
        Catch ex As Exception
            ' The exception is logged and not rethrown, so a malformed file leaves mLoaded false
            ' without reaching the caller.
            mLog.LogEntry("E", ex.Message & ". Method: Load", mMyName, False)
        End Try
    End Sub

    ' Sends one message about a task run to the configured recipients. Nothing is sent when no settings are loaded;
    ' a failed send is logged, not thrown.
    Public Sub SendEmailTaskNotification(ByVal _TaskName As String, ByVal _TaskFailsReasonList As List(Of String), _
                                         ByVal _TaskReportList As List(Of String), ByVal _TaskCompletes As Boolean, _
                                         ByVal _TaskFails As Boolean, ByVal _TaskFailsReason As String)
        ' Load must run first. Without it mLoaded is false, and this call does nothing and logs
        ' nothing.
        If Not mLoaded Then Exit Sub
        Try
            Dim _Result As String = "finished"
            ' Failure takes precedence. With both flags true the result is "failed", and with
            ' neither it is "finished"; the same word ends the subject line.
            If _TaskFails Then
                _Result = "failed"
            ElseIf _TaskCompletes Then
                _Result = "completed"
            End If

            Dim body As New StringBuilder
            body.AppendLine("Task: " & _TaskName)
            body.AppendLine("Result: " & _Result)
            body.AppendLine("Date: " & DateTime.Now.ToString)
            ' In Visual Basic a Nothing string compares equal to "", so a null reason adds no
            ' Reason line, just as an empty one does.
            If _TaskFailsReason <> "" Then body.AppendLine("Reason: " & _TaskFailsReason)
            If _TaskFailsReasonList IsNot Nothing AndAlso _TaskFailsReasonList.Count > 0 Then
                body.AppendLine()
                body.AppendLine("Errors (table, function, message):")
                For Each _Line As String In _TaskFailsReasonList
                    body.AppendLine(_Line)
                Next
            End If
            If _TaskReportList IsNot Nothing AndAlso _TaskReportList.Count > 0 Then
                body.AppendLine()
                body.AppendLine("Report:")
                For Each _Line As String In _TaskReportList
                    body.AppendLine(_Line)
                Next
            End If

            Using message As New MailMessage()
                message.From = New MailAddress(mFrom)
                ' For example "first;second," yields "first" and "second", because empty pieces
                ' are dropped and each piece is trimmed. A malformed entry throws in To.Add, and
                ' then nothing is sent.
                For Each _Address As String In mTo.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    message.To.Add(_Address.Trim)
                Next
                ' A task named Backup that failed gives the subject "IxlaTra task Backup failed".
                message.Subject = "IxlaTra task " & _TaskName & " " & _Result
                message.Body = body.ToString
                Using client As New SmtpClient(mSmtpServer, mPort)
                    client.EnableSsl = mEnableSsl
                    ' Credentials are attached only when a user is configured. An empty password
                    ' is still passed along with a non-empty user.
                    If mUser <> "" Then client.Credentials = New NetworkCredential(mUser, mPassword)
                    client.Send(message)
                End Using
            End Using
            ' This is reached only when Send returned without throwing, after Using has disposed
            ' the client and the message.
            mLog.LogEntry("I", "Notification e-mail sent for task " & _TaskName & ". Method: SendEmailTaskNotification", mMyName, False)
        Catch ex As Exception
            mLog.LogEntry("E", ex.Message & ". Method: SendEmailTaskNotification", mMyName, False)
        End Try
    End Sub

End Class
