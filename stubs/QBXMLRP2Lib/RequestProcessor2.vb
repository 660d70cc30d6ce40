' Stand-in for QuickBooks Desktop's qbXML request processor (the COM class QBXMLRP2Lib.RequestProcessor2 and the
' enums QBFileMode and QBXMLRPConnectionType), which cannot be had here. Only the members the project calls.
' A session opens a company data file: a qbXML document of ...Ret elements (see CompanyFile.vb). ProcessRequest
' answers each ...Rq of a request from that file. Failures are thrown as COMException, as the COM class does.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace QBXMLRP2Lib

    Public Enum QBFileMode
        qbFileOpenDoNotCare
    End Enum

    Public Enum QBXMLRPConnectionType
        localQBD
        remoteQBD
    End Enum

    Public Class RequestProcessor2

        Friend Const ParseError As String = "QuickBooks found an error when parsing the provided XML text stream."

        ' Sessions of this process by ticket; the company opened last is the one "open in QuickBooks".
        Private Shared ReadOnly Sessions As New Dictionary(Of String, CompanyFile)
        Private Shared OpenCompany As String = ""
        Private Shared ReadOnly Lock As New Object

        Private mConnected As Boolean
        Private mMajorVersion As Short

        Public Sub OpenConnection(appID As String, appName As String)
            If String.IsNullOrEmpty(appName) Then Throw New COMException("The application name is missing. Call OpenConnection with the name of the application.", &H80040402)
            mConnected = True
        End Sub

        Public Function BeginSession(qbFileName As String, reqFileMode As QBFileMode) As String
            If Not mConnected Then Throw New COMException("OpenConnection must be called before BeginSession.", &H80040402)
            SyncLock Lock
                Dim path As String = If(qbFileName, "")
                If path = "" Then path = OpenCompany
                If path = "" Then Throw New COMException("If the QuickBooks company data file is not open, a call to the ""BeginSession"" method must include the name of the data file.", &H80040416)
                If Not File.Exists(path) Then Throw New COMException("Could not find the QuickBooks company data file " & path & ".", &H80040408)
                Dim company As New CompanyFile(path)
                Dim ticket As String = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
                Sessions(ticket) = company
                OpenCompany = path
                mMajorVersion = company.MajorVersion
                Return ticket
            End SyncLock
        End Function

        Public Function GetCurrentCompanyFileName(ticket As String) As String
            Return Session(ticket).Path
        End Function

        Public Function QBXMLVersionsForSession(ticket As String) As String()
            Return Session(ticket).SupportedVersions
        End Function

        Public ReadOnly Property MajorVersion As Short
            Get
                Return mMajorVersion
            End Get
        End Property

        Public Function ProcessRequest(ticket As String, inputRequest As String) As String
            Dim company As CompanyFile = Session(ticket)
            ' The request starts with <?xml ...?> and a DOCTYPE that no parser accepts; its version is read, then both go.
            Dim version As Match = Regex.Match(inputRequest, "(?:QBD\s+|qbxml\s+version\s*=\s*[""'])([0-9]+\.[0-9]+)", RegexOptions.IgnoreCase)
            If version.Success AndAlso Not company.SupportedVersions.Contains(version.Groups(1).Value) Then
                Throw New COMException("The version of QBXML that was requested is not supported or is unknown.", &H80040409)
            End If
            Dim body As String = Regex.Replace(inputRequest, "<\?[^>]*\?>|<!DOCTYPE[^>]*>", "")
            Dim request As XDocument
            Try
                request = XDocument.Parse(body)
            Catch ex As Exception
                Throw New COMException(ParseError, &H80040400)
            End Try
            Dim msgs As XElement = request.Root?.Element("QBXMLMsgsRq")
            If request.Root.Name.LocalName <> "QBXML" OrElse msgs Is Nothing Then Throw New COMException(ParseError, &H80040400)
            SyncLock company
                Return "<?xml version=""1.0"" ?>" & vbCrLf & New XElement("QBXML", company.Answer(msgs)).ToString(SaveOptions.DisableFormatting)
            End SyncLock
        End Function

        Public Sub EndSession(ticket As String)
            Session(ticket)
            SyncLock Lock
                Sessions.Remove(ticket)
            End SyncLock
        End Sub

        Public Sub CloseConnection()
            mConnected = False
        End Sub

        Private Shared Function Session(ticket As String) As CompanyFile
            SyncLock Lock
                Dim company As CompanyFile = Nothing
                If ticket Is Nothing OrElse Not Sessions.TryGetValue(ticket, company) Then Throw New COMException("The ticket parameter is invalid.", &H80040403)
                Return company
            End SyncLock
        End Function
    End Class

End Namespace
