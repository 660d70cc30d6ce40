Imports Enumerations

''' <summary>
''' One database of the config. Databases.Save/Load persist every field under
''' /ConfigFile/Databases/Database; DbPassword and OverwriteConnectionString are stored shifted.
''' </summary>
Public Class Database
    Public Name As String = ""
    Public DbName As String = ""
    ' Full path of the .mdb file for Access.
    Public NameAccessDB As String = ""
    Public DbServer As String = ""
    Public DbFormat As String = ""
    Public DbUser As String = ""
    Public DbPassword As String = ""
    Public DbPort As String = ""
    Public UseSSL As Boolean = False
    Public IntegratedSecurity As Boolean = False
    Public OracleSID As String = ""
    ' Seconds to wait for the connection to open.
    Public DBTimeout As Integer = 30
    Public OverwriteConnectionString As String = ""
    ' When set, OverwriteConnectionString is used as it is instead of the built string.
    Public Overwrite As Boolean = False
    Public SDKDBVer As Long = 0
    Public DbType As DatabaseType

    ''' <summary>
    ''' MySQL and SQL Server give a server-level string: the callers append ";database=" &amp;
    ''' DbName. Azure and Oracle give a string that reaches the database itself, Access an OleDb
    ''' string with its provider.
    ''' </summary>
    Public Function ConnectionString() As String
        If Overwrite Then Return OverwriteConnectionString
        Select Case DbType
            Case DatabaseType.Access
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NameAccessDB
                If DbPassword <> "" Then ConnectionString &= ";Jet OLEDB:Database Password=" & DbPassword
            Case DatabaseType.MySQL
                ConnectionString = "Server=" & DbServer & If(DbPort <> "", ";Port=" & DbPort, "") &
                    ";Uid=" & DbUser & ";Pwd=" & DbPassword & ";Connection Timeout=" & DBTimeout &
                    ";SslMode=" & If(UseSSL, "Required", "Disabled")
            Case DatabaseType.SQLServer
                ConnectionString = "Data Source=" & DbServer & If(DbPort <> "", "," & DbPort, "") &
                    If(IntegratedSecurity, ";Integrated Security=SSPI", ";User ID=" & DbUser & ";Password=" & DbPassword) &
                    If(UseSSL, ";Encrypt=True;TrustServerCertificate=True", "") & ";Connect Timeout=" & DBTimeout
            Case DatabaseType.Azure
                ConnectionString = "Server=tcp:" & DbServer & "," & If(DbPort <> "", DbPort, "1433") &
                    ";Initial Catalog=" & DbName & ";User ID=" & DbUser & ";Password=" & DbPassword &
                    ";Encrypt=True;TrustServerCertificate=False;Connect Timeout=" & DBTimeout
            Case DatabaseType.Oracle
                ConnectionString = "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=" & DbServer &
                    ")(PORT=" & If(DbPort <> "", DbPort, "1521") & "))(CONNECT_DATA=(SID=" & OracleSID &
                    ")));User Id=" & DbUser & ";Password=" & DbPassword & ";Connection Timeout=" & DBTimeout
            Case Else
                ConnectionString = ""
        End Select
    End Function
End Class
