' Holds the process-wide state used by QcDatabase: the shared log object, one-letter severity
' codes, and the access-code pair that gates CreateDatabase and AddTablesToDatabase. The access
' code works by shifting every character by EncryptionFactor. EncrypterAccessCode shifts a fixed
' value up, and UnEncrypterAccessCode shifts the caller's string down and compares it with that
' same fixed value. The file also declares option enums and error-code and message constants.
Imports Enumerations

Module Globals_SDKDB

    Public Const gMyName As String = "SDKDB"
    Public Const gAppName As String = "IxlaTraDesktop"
    Public Const gCompanyName As String = "IxlaTra"
    ''' <summary>
    ''' Character-code offset used by both access-code functions; changing it changes the string
    ''' callers must supply.
    ''' </summary>
    Public Const EncryptionFactor As Integer = 32


    ''' <summary>
    ''' These one-letter codes are passed as the first argument of every gLog.LogEntry call to mark
    ''' severity.
    ''' </summary>
    Public gError As String = "E"
    Public gInfo As String = "I"
    Public gWarning As String = "W"
    Public gAccessCode As String
    Public gConnected As Boolean = False
    ''' <summary>
    ''' Single shared instance through which all QcDatabase methods write their log entries.
    ''' </summary>
    Public gLog As New LSLogFile
    Public logPath As String = ""
    Public gTables As New QBTables
    ''' <summary>
    ''' Resolved once, when the module is first used, to the local application data folder.
    ''' </summary>
    Public appDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)


    '***************************************************************
    Public Function EncrypterAccessCode() As String

        ' this code converts the string into a new string.
        ' the method is used for encrypting/encoding data
        Dim mVal As String = "298611327"

        Dim numChar As String
        Dim fString As String = ""
        For Each numChar In mVal
            ' Each character's code is raised by EncryptionFactor. The output has the same length
            ' as the fixed value and is exactly what UnEncrypterAccessCode accepts.
            fString = fString & Chr(Asc(numChar) + EncryptionFactor)
        Next

        Return fString

    End Function
    ''' <summary>
    ''' Reverses the shift character by character and then compares the whole result. A string of a
    ''' different length, or with any character off, fails, so only the output of
    ''' EncrypterAccessCode round-trips to True.
    ''' </summary>
    Public Function UnEncrypterAccessCode(ByVal _EncrypterAccessCode As String) As Boolean
        ' this code is used for unencrypting the code that was converted using the
        ' EncrypterAccessCode method, with the same "EncryptionFactor".

        Dim mVal As String = "298611327"

        Dim fString As String = ""
        Dim numChar As String
        Dim madeValue As String
        madeValue = _EncrypterAccessCode
        For Each numChar In madeValue
            fString = fString & Chr(Asc(numChar) - EncryptionFactor)
        Next

        ' Exact, case-sensitive string equality against the same fixed value used by
        ' EncrypterAccessCode.
        If mVal = fString Then
            Return True
        Else
            Return False
        End If

    End Function

End Module

''' <summary>
''' The explicit values 0 to 2 fix the stored numbers regardless of member order.
''' </summary>
Public Enum qbEnumInternationalSupport
    ' Summary:
    ' Enumeration defining National QuickBooks Versions Supported
    qbNationalAll = 0
    qbNationalUSOnly = 1
    qbNationalCDNOnly = 2
End Enum

Public Enum qbDBUpdateSupport
    ' Summary:
    ' Enumeration defining Database Update Support Options
    qbDBNone = 0
    qbDBAdd = 1
    qbDBUpdate = 2
End Enum

Public Enum qbProductType
    ' Summary
    ' Enumeration defining Quickbooks Product Types
    qbProductAll = 0
    qbProductPremier = 1
    qbProductAccountant = 2
    qbProductEnterprise = 3
End Enum

''' <summary>
''' No explicit values, so USVersion is 0 and CanadianVersion is 1 by declaration order.
''' </summary>
Public Enum QBDBVersion
    USVersion
    CanadianVersion
End Enum

Module modConstants

    Public Const MODULE_NAME As String = "coreObjXDB"

    ''' <summary>
    ''' The error codes count up by one from this base (E8, E9, EA, EB in the low byte).
    ''' ERC_NO_DATABASE reuses the base value itself.
    ''' </summary>
    Public Const ERC_BASE As Integer = &H800403E8
    Public Const ERC_NO_DATABASE As Integer = &H800403E8
    Public Const S_NO_DATABASE As String = "Database Name no specified. Please specify a database name and then try again."

    Public Const ERC_NO_CONNECTION As Integer = &H800403E9
    Public Const S_NO_CONNECTION As String = "Empty ConnectionString passed."

    Public Const ERC_INVALID_TABLE As Integer = &H800403EA
    Public Const MSG_INVALID_TABLE As String = "Invalid table specified:"

    Public Const ERC_CANT_SELECT As Integer = &H800403EB
    Public Const MSG_CANT_SELECT As String = "Child tables cannot be selected."

    Public Const S_MYSQL_NO_CONNECTION_351 As String = "[MySQL][ODBC 3.51 Driver]Can't connect to MySQL server on 'localhost' (10061)"
    Public Const S_MYSQL_NO_CONNECTION_352 As String = "[MySQL][ODBC 3.52 Driver]Can't connect to MySQL server on 'localhost' (10061)"
    Public Const S_SQL_NO_CONNECTION As String = "[DBNETLIB][ConnectionOpen (Connect()).]SQL Server does not exist or access denied."

    Public Const S_NO_ADOCONN As String = "Not a valid connection. If you are trying to populate SQL Server or MySql database, then please set the ADOConnection property of the Connection object to your SQL / MySql database connection and then try again."
    ''' <summary>
    ''' Same value as ERC_INVALID_TABLE, so the number alone cannot tell these two conditions apart;
    ''' only the message text differs.
    ''' </summary>
    Public Const ERC_NO_ADOCONN As Integer = &H800403EA

End Module
