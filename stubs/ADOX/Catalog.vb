' Stand-in for ADOX.Catalog (COM, Windows only), which creates Access database files. Only Create is called.
' Create makes the file named by "Data Source=" in the connection string, as an empty file: the Jet engine that
' would write a real database into it does not exist here, so the tables written later through OleDb fail there.

Namespace ADOX

    Public Class Catalog

        ''' <summary>
        ''' Creates the file the connection string names. A string without "Data Source" and a file
        ''' that exists already are refused, as the real catalog refuses them.
        ''' </summary>
        Public Sub Create(ByVal ConnectString As String)
            Dim dataSource As String = ""
            For Each part As String In ConnectString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    dataSource = pair(1).Trim()
                End If
            Next
            If dataSource = "" Then
                Throw New ArgumentException("The connection string names no Data Source.")
            End If
            If System.IO.File.Exists(dataSource) Then
                Throw New System.IO.IOException("Database already exists: " & dataSource)
            End If
            System.IO.File.Create(dataSource).Close()
        End Sub

    End Class

End Namespace
