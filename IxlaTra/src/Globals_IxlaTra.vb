' Shared state for the library: a single log (gLog) with the severity codes passed to it,
' application name constants, the local application data folder under which the mapping files are
' kept, a list of file extensions, and a helper that turns a 12-hour clock string into hour and
' minute numbers.
Imports Enumerations

Module Globals_IxlaTra

    Public gEnums As New QBEnumerations
    Public gLog As New LSLogFile
    ''' <summary>
    ''' These one-letter codes are passed as the first argument of gLog.LogEntry to mark an entry as
    ''' error, information or warning.
    ''' </summary>
    Public gError As String = "E"
    Public gInfo As String = "I"
    Public gWarning As String = "W"


    Public Const gCompanyName As String = "IxlaTra"
    Public Const gAppName As String = "IxlaTraDesktop"
    Public Const gMyName As String = "IxlaTraDLL"
    Public appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)


    Public gAccount_AddMappingFieldList As New List(Of String) From {
        "txt",
        "csv",
        "xls",
        "xlsx",
        "xlt",
        "xml",
        "iif",
        "qif",
        "qfx",
        "ofx",
        "qbo",
        "ods",
        "mdb",
        "accdb",
        "accdt",
        "sql"
    }

    Public Const EncryptionFactor As Integer = 32

    ''' <summary>
    ''' Expects "h:mm AM" or "h:mm PM", for example "7:05 PM": the first split gives "7" and "05
    ''' PM", the second gives "05" and "PM", so _hour = 19 and _minutes = 5.
    ''' </summary>
    Public Sub TimeSplitter(_time As String, ByRef _hour As Integer, ByRef _minutes As Integer)

        Try

            ' The string pieces are converted to Integer implicitly, so a non-numeric part throws
            ' and ends up in the Catch below.
            Dim newTime() = Split(_time, ":")
            _hour = newTime(0)
            newTime = Split(newTime(1), " ")
            _minutes = newTime(0)

            ' Only PM hours below 12 are shifted, so "12:30 PM" stays 12; "12:xx AM" becomes 0 and
            ' other AM hours are kept as given.
            If newTime(1) = "PM" And (_hour < 12) Then
                _hour = _hour + 12
            ElseIf newTime(1) = "AM" And (_hour = 12) Then
                _hour = 0
            End If
        Catch ex As Exception

            gLog.LogEntry(gError, ex.Message & ". Method: TimeSplitter", gMyName, False)

            _hour = Date.Now.Hour
            _minutes = Date.Now.Minute
        End Try

    End Sub

End Module
