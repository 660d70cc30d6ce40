' Opens and closes a QuickBooks Desktop session through the QBXMLRP2Lib request processor and
' keeps all session state in globals: gmyRqPro, gTicket, gConnected, gCompanyPath and the version
' values. Connect must succeed before the other calls, because CloseConnection and GetCompany use
' the processor and ticket it stores. Connect first checks the access code, then opens the
' connection and session, records the company file and the qbXML version, and raises
' ConnectedToQuickBooks. CloseConnection either ends the session or kills QuickBooks, depending on
' gWasQuickBooksOpen.
Imports QBXMLRP2Lib

Public Class QBConnection
    ''' <summary>
    ''' The event fires with True once the session is up, and with False from any exception inside
    ''' Connect. It does not fire when the access code is rejected.
    ''' </summary>
    Public Event ConnectedToQuickBooks(_connection As Boolean)
    Public Function Get_ConnectionErrorMessage() As String
        Return gConnectionErrorMessage
    End Function
    Public Function Connect(AppName As String, _AccessCode As String, _CompanyPath As String) As Boolean
        'Connects to a company file. If a companyfile name is not sent (_CompanyPath=""),
        'the one already open in QuickBooks will be used.
        'Returns False if not connected to QuickBooks, or if trying to open a different company than the one currently open in QB

        Dim cnt As Integer = 0

        Try
            ' Cleared on each attempt so that Get_ConnectionErrorMessage reports only the latest
            ' failure.
            gConnectionErrorMessage = ""

            ' A rejected code returns before any connection is made. Only gCompanyPath is cleared.
            If UnEncrypterAccessCode(_AccessCode) = False Then
                'Wrong access Code
                glog.LogEntry(gError, "The Access Code supplied is incorrect. Method: Connect", gMyName, False)
                gCompanyPath = ""
                Return False
            End If

            CheckIfQuickBooksIsOpen()

            glog.LogEntry(gInfo, "Connect from: " + AppName +
                          " : Company path: " + _CompanyPath +
                          ". Method: Connect", gMyName, False)

            Dim fileMode As QBXMLRPConnectionType
            If gCompanyFileMappedLocation = True Then
                fileMode = QBXMLRPConnectionType.remoteQBD 'remote Qbd DB
            Else
                fileMode = QBXMLRPConnectionType.localQBD 'local Qbd DB
            End If


            ' Every call to Connect drops the earlier processor reference and opens a fresh
            ' connection.
            gmyRqPro = Nothing
            gmyRqPro = New RequestProcessor2
            gmyRqPro.OpenConnection("", AppName)

            If _CompanyPath = "" Then
                gTicket = gmyRqPro.BeginSession("", QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)
            Else
                gTicket = gmyRqPro.BeginSession(_CompanyPath, QBXMLRP2Lib.QBFileMode.qbFileOpenDoNotCare)
            End If

            glog.LogEntry(gInfo, "Connected", gMyName, False)

            ' The path is read back from QuickBooks rather than copied from the argument, so it
            ' names the file actually opened, including when an empty path was passed.
            gCompanyPath = gmyRqPro.GetCurrentCompanyFileName(gTicket)

            gConnected = True

            RaiseEvent ConnectedToQuickBooks(True)

            'Get the Qb XML version
            Dim vers() As String
            vers = gmyRqPro.QBXMLVersionsForSession(gTicket)
            ' Last takes the final entry of the supported-version array and throws on an empty
            ' array. Such a failure reaches the Catch after the True event, which then sets
            ' gConnected to False and raises False.
            gQBXmlVersion = vers.Last
            gQBVersion = gmyRqPro.MajorVersion

            Return True
        Catch ex As Exception

            glog.LogEntry(gError, ex.Message + ". Method: Connect", gMyName, False)

            ' For this one error text the previous gCompanyPath is kept. Any other failure clears
            ' it.
            If ex.Message <> "A QuickBooks company data file is already open and it is different from the one requested or there are multiple company files open." Then
                gCompanyPath = "" 'enable to reconnect on a new company if previous was not open
            End If

            gConnectionErrorMessage = ex.Message
            gConnected = False


            RaiseEvent ConnectedToQuickBooks(False)

            CreateFile_ErrorConnectingToQuickBooks()

            Return False
        End Try
    End Function

    Public Function CloseConnection() As Boolean
        'Disconnects from QuickBooks
        Try

            ' Returns False without doing anything when no session is recorded.
            If gConnected = True Then
                ' In this branch the session is not ended, and gCompanyPath keeps its value.
                If gWasQuickBooksOpen = False Then
                    'QuickBooks was closed and it had to be opened, so close it
                    KillQuickBooks()
                    gConnected = False
                    Return True
                Else
                    gmyRqPro.EndSession(gTicket)
                    gmyRqPro.CloseConnection()
                    gConnected = False
                    gCompanyPath = ""
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error closing connection from: IxlaTraDesktop : Company path: " +
                          gCompanyPath + " : Description: " + ex.Message + ". Method: CloseConnection", gMyName, False)
            Return False
        End Try
    End Function


    Public Function GetCompanyPath() As String
        Return gCompanyPath
    End Function

    Public Function GetCompanyName() As String
        ' gCompanyName is refreshed by a company query on every call. It is not a cached lookup.
        GetCompany()
        Return gCompanyName
    End Function

    Private Sub GetCompany()
        Try
            Dim _xml As String = ""

            Dim xmlb As New XMLBLDR
            Dim com As New Company
            SendRequestToQB("Company", Enumerations.qbTableName.Company)
            GetAttributes("Company")
            ' A status code of "0" means the query succeeded. Any other code leaves the name
            ' empty.
            If gStatusCode = "0" Then
                com.WalkCompanyQueryRs()
            Else
                gCompanyName = ""
            End If
        Catch ex As Exception
            ' The error clears gCompanyPath and is rethrown with its message only, so the caller
            ' of GetCompanyName receives it.
            gCompanyPath = ""
            glog.LogEntry(gError, ex.Message + ". Method: GetCompany", gMyName, False)
            Throw New Exception(ex.Message)
        End Try

    End Sub

End Class
