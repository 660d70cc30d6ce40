' Creates, drops and tests databases on several engines and creates their tables. It tests
' connections for Access, Oracle, SQL Server and MySQL, creates and drops SQL Server and MySQL
' databases, and builds Access files. CreateDatabase and AddTablesToDatabase check the caller's
' access code with UnEncrypterAccessCode. They then store the database type, name and connection
' string in the shared fields before calling the per-engine CreateTablesFor* methods, which get
' only an overwrite flag and empty strings. The SQL Server and MySQL connection and command fields
' are replaced by every method that uses them, so one object serves a single call at a time.
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports Enumerations
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class QcDatabase
    ' Private declarations
    Private m_MDBPath As String
    ''' <summary>
    ''' Set by CreateDatabase and AddTablesToDatabase to the caller's engine; CreateDatabase's error
    ''' handler reads it to pick the engine-specific recovery.
    ''' </summary>
    Private mDatabaseType As DatabaseType
    ''' <summary>
    ''' Holds the last database name given to any public method; for Access, CreateDatabase reduces
    ''' it to the file name only.
    ''' </summary>
    Private mDatabaseName As String = ""
    ''' <summary>
    ''' Overwritten by every public method that takes a connection string; for Access it is replaced
    ''' with a Jet provider string built from the file path.
    ''' </summary>
    Private mConnectionString As String = ""
    Private QBTableList As New QBTables
    ' SQL Objects
    Private oConnSQL As New SqlConnection
    ''' <summary>
    ''' Each method assigns a new command bound to oConnSQL, so opening commandSQL.Connection opens
    ''' that shared connection.
    ''' </summary>
    Private commandSQL As New SqlCommand
    Private oConnMySQL As New MySqlConnection
    Private commandMySQL As New MySqlCommand

  
    ''' <summary>
    ''' Returns whatever connection string the most recent call stored, or the empty string if none
    ''' has run yet.
    ''' </summary>
    Public Function ConnectionString() As String
        ConnectionString = mConnectionString
    End Function
    ''' <summary>
    ''' Opens and closes a Jet 4.0 connection to the file path in _databaseName. With no password,
    ''' success sets passwordProtectedRet to False. With a password, success sets invalidPasswordRet
    ''' to False. A connection that opens but is not in the Open state falls through to the final
    ''' False.
    ''' </summary>
    Public Function TestAccessConnection(ByVal _databaseName As String,
                                         ByRef passwordProtectedRet As Boolean,
                                         Optional ByVal _password As String = Nothing,
                                         Optional ByRef invalidPasswordRet As Boolean = False) As Boolean
        Try
            Dim accessProvider As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
            Dim oConnAccess As OleDb.OleDbConnection

            If _password Is Nothing Then
                oConnAccess = New OleDb.OleDbConnection(accessProvider & _databaseName)
                oConnAccess.Open()
                If oConnAccess.State = ConnectionState.Open Then
                    oConnAccess.Close()
                    passwordProtectedRet = False
                    Return True
                End If
            Else
                ' The password is concatenated as-is into the Jet OLEDB:Database Password
                ' attribute of the connection string.
                oConnAccess = New OleDb.OleDbConnection(accessProvider & _databaseName & ";Persist Security Info=False;Jet OLEDB:Database Password=" & _password & ";")
                oConnAccess.Open()
                If oConnAccess.State = ConnectionState.Open Then
                    oConnAccess.Close()
                    invalidPasswordRet = False
                    Return True
                End If
            End If

        Catch ex As Exception
            ' Err is filled from the caught exception. Error number 5 returns False without
            ' logging, and only when no password was supplied does it also set both ByRef flags to
            ' True.
            If Err.Number = 5 Then
                If _password Is Nothing Then
                    ' database is password protected
                    passwordProtectedRet = True
                    invalidPasswordRet = True
                End If
                Return False
            End If

            ' Any other failure is logged and falls through to the final False, leaving both ByRef
            ' flags unchanged.
            gLog.LogEntry(gError, "Error description: TestAccessConnection. " & ex.Message, "SDKDB", False)
        End Try

        Return False


    End Function
    ''' <summary>
    ''' Returns True only if the connection reaches the Open state. On an exception it logs, copies
    ''' the message into errorMessage, closes and returns False. errorMessage is not touched on
    ''' success.
    ''' </summary>
    Public Function TestOracleConnection(ByVal OracleConnectionString As String, ByRef errorMessage As String) As Boolean
        ' Created before the Try so the Close in the Catch has an object even if the constructor
        ' on the next assignment throws.
        Dim OracleConn As New Oracle.ManagedDataAccess.Client.OracleConnection
        Try
            gLog.LogEntry(gInfo, "Testing connection to Oracle database.", "SDKDB", False)
            OracleConn = New OracleConnection(OracleConnectionString)
            OracleConn.Open()
            If OracleConn.State = ConnectionState.Open Then
                OracleConn.Close()
                Return True
            End If

        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: TestOracleConnection. " & ex.Message, "SDKDB", False)
            errorMessage = ex.Message
            OracleConn.Close()
            Return False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Tests by actually running CREATE DATABASE and then DROP DATABASE for the given name, so
    ''' success means the login can create and drop databases on that server. It also stores the
    ''' name and connection string in the shared fields.
    ''' </summary>
    Public Function TestSQLConnection(ByVal _databaseName As String, _connectionString As String, ByRef errorMessage As String) As Boolean
        Try
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            gLog.LogEntry(gInfo, "Testing connection to sql server database.", "SDKDB", False)
            oConnSQL = New SqlConnection(mConnectionString)
            commandSQL = New SqlCommand("CREATE DATABASE " + QuoteSQLName(mDatabaseName), oConnSQL)
            ' The DROP command below reuses oConnSQL while it is still open from this call, so no
            ' second Open is needed.
            commandSQL.Connection.Open()
            commandSQL.ExecuteNonQuery()
            errorMessage = ""
            commandSQL = New SqlCommand("DROP DATABASE " + QuoteSQLName(mDatabaseName), oConnSQL)
            gLog.LogEntry(gInfo, "Database: " & mDatabaseName & " was droped and recreated.", "SDKDB", False)
            commandSQL.ExecuteNonQuery()
            oConnSQL.Close()
            Return True

        Catch ex As Exception
            ' When the message mentions "exists" or "master", errorMessage is set to the database
            ' name itself. Callers can compare errorMessage with the name they passed to tell a
            ' name clash apart from other failures, which get Err.Description and a log entry.
            If ex.Message.Contains("exists") Or ex.Message.Contains("master") Then
                errorMessage = _databaseName
            Else
                errorMessage = Err.Description
                gLog.LogEntry(gError, "Error description: TestSQLConnection. " & ex.Message, "SDKDB", False)
            End If

            oConnSQL.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same create-then-drop test as TestSQLConnection but through the MySQL client. Only an
    ''' "exists" message sets errorMessage to the database name.
    ''' </summary>
    Public Function TestMySQLConnection(ByVal _databaseName As String, _connectionString As String, ByRef errorMessage As String) As Boolean
        Try
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            gLog.LogEntry(gInfo, "Testing connection to MySql server database.", "SDKDB", False)

            oConnMySQL = New MySqlConnection(mConnectionString)
            commandMySQL = New MySqlCommand("CREATE DATABASE " + QuoteMySQLName(mDatabaseName), oConnMySQL)
            commandMySQL.Connection.Open()
            commandMySQL.ExecuteNonQuery()
            errorMessage = ""
            commandMySQL = New MySqlCommand("DROP DATABASE " + QuoteMySQLName(mDatabaseName), oConnMySQL)
            commandMySQL.ExecuteNonQuery()

            oConnMySQL.Close()
            Return True

        Catch ex As Exception
            If ex.Message.Contains("exists") Then
                errorMessage = _databaseName
            Else
                errorMessage = Err.Description
                gLog.LogEntry(gError, "Error description: TestMySQLConnection. " & ex.Message, "SDKDB", False)
            End If

            oConnMySQL.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Drops the named database with a backtick-quoted name. Returns True on success; on failure it
    ''' logs, closes the connection and returns False. It also overwrites the stored name and
    ''' connection string.
    ''' </summary>
    Public Function DropMySQLDatabase(ByVal _databaseName As String, _connectionString As String) As Boolean
        Try
            mConnectionString = _connectionString
            mDatabaseName = _databaseName

            oConnMySQL = New MySqlConnection(mConnectionString)
            commandMySQL = New MySqlCommand("DROP DATABASE " + QuoteMySQLName(mDatabaseName), oConnMySQL)
            commandMySQL.Connection.Open()
            commandMySQL.ExecuteNonQuery()

            oConnMySQL.Close()

            Return True

        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: DropMySQLDatabase. " & ex.Message, "SDKDB", False)
            oConnMySQL.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' SQL Server counterpart of DropMySQLDatabase. Here the shared connection is opened directly
    ''' before the command is built, which has the same effect as opening through
    ''' commandSQL.Connection.
    ''' </summary>
    Public Function DropSQLDatabase(ByVal _databaseName As String, _connectionString As String) As Boolean
        Try
            Dim commandString As String
            mConnectionString = _connectionString
            mDatabaseName = _databaseName

            oConnSQL = New SqlConnection(mConnectionString)
            commandString = "DROP DATABASE " + QuoteSQLName(mDatabaseName)
            oConnSQL.Open()
            commandSQL = New SqlCommand(commandString, oConnSQL)
            commandSQL.ExecuteNonQuery()
            oConnSQL.Close()
            Return True

        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: DropSQLDatabase. " & ex.Message, "SDKDB", False)
            oConnSQL.Close()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The access code is checked before anything else; a wrong code only logs and returns.
    ''' Exceptions from the table methods are caught and logged with Err.Number and are not
    ''' rethrown, so the caller gets no failure signal.
    ''' </summary>
    Public Sub AddTablesToDatabase(ByVal _AccessCode As String, _databaseName As String, ByVal _databaseType As DatabaseType,
                                   _connectionString As String, Optional ByVal overwriteTable As Boolean = False)
        If Not (UnEncrypterAccessCode(_AccessCode)) Then
            gLog.LogEntry(gError, "The Access Code supplied is incorrect. Method: AddTablesToDatabase", "SDKDB", False)
            Exit Sub
        End If
        Try


            ' These fields must be set before dispatching, because the CreateTablesFor* calls
            ' below receive only the overwrite flag and empty strings.
            mDatabaseType = _databaseType
            mDatabaseName = _databaseName
            mConnectionString = _connectionString

            gLog.LogEntry(gInfo, "Adding tables to the database: AddTablesToDatabase. " & _databaseName, "SDKDB", False)

            ' The type checks are separate If blocks. Because mDatabaseType holds one value, at
            ' most one of them runs.
            If mDatabaseType = DatabaseType.SQLServer Then
                CreateTablesForSQL(overwriteTable, False, "", "")
            End If
            If mDatabaseType = DatabaseType.Azure Then
                CreateTablesForAzure(overwriteTable, False, "", "")

            End If
            If mDatabaseType = DatabaseType.MySQL Then
                CreateTablesForMySQL(overwriteTable, False, "", "")
            End If

            If mDatabaseType = DatabaseType.Oracle Then

                CreateTablesForOracle(overwriteTable, False, "", "")

            End If

            gLog.LogEntry(gInfo, "Tables were added.", "SDKDB", False)

        Catch ex As Exception
            gLog.LogEntry(gError, "AddTablesToDatabase. " & ex.Message & Err.Number, "SDKDB", False)
        End Try

    End Sub
    ''' <summary>
    ''' Uses unstructured error handling: after On Error, every runtime error, including the Throw
    ''' for an existing Access file, jumps to EndError. For SQL Server and MySQL an "exists" error
    ''' with Overwrite set drops the database and jumps back to retry the CREATE. Azure and Oracle
    ''' get no CREATE DATABASE here, only table creation.
    ''' </summary>
    Public Sub CreateDatabase(ByVal _AccessCode As String, ByVal _databaseName As String, _databaseType As DatabaseType,
                              ByVal _connectionString As String,
                              Optional ByVal Overwrite As Boolean = False, Optional ByVal _CreateTables As Boolean = True)

        If Not (UnEncrypterAccessCode(_AccessCode)) Then
            gLog.LogEntry(gError, "The Access Code supplied is incorrect. Method: CreateDataBase", "SDKDB", False)
            Exit Sub
        End If


        ' Placed after the access-code check, so a wrong code exits without reaching EndError or
        ' its final log entry.
        On Error GoTo EndError

        gLog.LogEntry(gInfo, "Creating database: CreateDataBase. " & _databaseName, "SDKDB", False)
        mDatabaseType = _databaseType
        mDatabaseName = _databaseName
        mConnectionString = _connectionString

        Dim stemp() As String

        If mDatabaseType = DatabaseType.Access Then
            ' For Access, _databaseName is a file path. For example, C:\data\shop.mdb splits on
            ' backslashes into C:, data and shop.mdb, so mDatabaseName becomes shop.mdb while
            ' m_MDBPath keeps the full path.
            stemp = Split(mDatabaseName, "\")
            mDatabaseName = stemp(UBound(stemp))
            m_MDBPath = _databaseName
            If IO.File.Exists(_databaseName) Then
                ' With Overwrite, the old file is deleted so Catalog.Create can make a new one in
                ' its place. Otherwise the Throw goes to EndError, which for Access only logs
                ' Err.Description.
                If Overwrite Then
                    IO.File.Delete(_databaseName)
                Else
                    gLog.LogEntry(gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDB", False)
                    Throw New Exception("Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase")
                End If

            End If
            ' The caller's connection string is discarded for Access and rebuilt from the file
            ' path, so ConnectionString returns this Jet string afterward.
            mConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_MDBPath
            Dim oDatabase = New ADOX.Catalog
            ' ADOX Catalog.Create makes a new empty database file at the Data Source path.
            oDatabase.Create(mConnectionString)

            ' create the tables

            If _CreateTables Then
                CreateTablesForAccess(Overwrite, False, "", "")
            End If


        End If

        If mDatabaseType = DatabaseType.SQLServer Then
            oConnSQL = New SqlConnection(mConnectionString)
' Target of the GoTo in EndError. After an existing database is dropped, control returns here and
' builds a fresh CREATE command on the same oConnSQL.
CreateDB:
            commandSQL = New SqlCommand("CREATE DATABASE " + QuoteSQLName(mDatabaseName), oConnSQL)
            commandSQL.Connection.Open()
            commandSQL.ExecuteNonQuery()
            ' Closed before table creation, so the table methods do not inherit an open shared
            ' connection from this step.
            oConnSQL.Close()
            ' create tables and relationships etc.

            If _CreateTables Then
                CreateTablesForSQL(Overwrite, False, "", "")
            End If

        End If
SkipSQL:
        ' No database is created for Azure. The database named in the connection string is used as
        ' is, and only the tables are added.
        If mDatabaseType = DatabaseType.Azure Then

            If _CreateTables Then
                CreateTablesForAzure(Overwrite, False, "", "")
            End If


        End If
SkipAzure:
        If mDatabaseType = DatabaseType.MySQL Then    ' MySql

' Target of the MySQL retry GoTo in EndError, mirroring CreateDB.
CreateMyDB:
            oConnMySQL = New MySqlConnection(mConnectionString)
            commandMySQL = New MySqlCommand("CREATE DATABASE " + QuoteMySQLName(mDatabaseName), oConnMySQL)
            commandMySQL.Connection.Open()
            commandMySQL.ExecuteNonQuery()
            oConnMySQL.Close()

            If _CreateTables Then
                CreateTablesForMySQL(Overwrite, False, "", "")
            End If
        End If
SkipMySQL:
        If mDatabaseType = DatabaseType.Oracle Then

            If _CreateTables Then
                CreateTablesForOracle(Overwrite, False, "", "")
            End If

        End If
SkipOracle:
        gLog.LogEntry(gInfo, "Database was created: CreateDataBase. " & _databaseName, "SDKDB", False)
        Exit Sub
' Reached only through On Error, because Exit Sub above ends the normal path.
EndError:

        If mDatabaseType = DatabaseType.SQLServer Then

            ' Only a message containing "exists" is handled. Any other SQL Server error closes
            ' the connection and goes to the final log entry.
            If Err.Description.Contains("exists") Then
                ' Drops the existing database and jumps back to CreateDB, so the end result is a
                ' fresh, empty database of the same name.
                If Overwrite Then
                    commandSQL = New SqlCommand("DROP DATABASE " + QuoteSQLName(mDatabaseName), oConnSQL)
                    gLog.LogEntry(gInfo, "Database: " & mDatabaseName & " was droped and recreated.", "SDKDB", False)
                    ' The failed create left the connection open.
                    oConnSQL.Close()
                    ' commandSQL.Connection is oConnSQL, so this reopens the connection that was
                    ' just closed.
                    commandSQL.Connection.Open()
                    commandSQL.ExecuteNonQuery()
                    oConnSQL.Close()
                    GoTo CreateDB

                Else
                    oConnSQL.Close()
                    gLog.LogEntry(gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDB", False)

                End If


            Else
                oConnSQL.Close()
            End If
        End If

        ' Same recovery as the SQL Server branch, using the backtick-quoted name and CreateMyDB as
        ' the retry target.
        If mDatabaseType = DatabaseType.MySQL Then
            If Err.Description.Contains("exists") Then
                If Overwrite Then
                    commandMySQL = New MySqlCommand("DROP DATABASE " + QuoteMySQLName(mDatabaseName), oConnMySQL)
                    gLog.LogEntry(gInfo, "Database: " & mDatabaseName & " was droped and recreated. CreateDataBase", "SDKDB", False)
                    ' The failed create left the connection open.
                    oConnMySQL.Close()
                    commandMySQL.Connection.Open()
                    commandMySQL.ExecuteNonQuery()
                    oConnMySQL.Close()
                    GoTo CreateMyDB
                Else
                    oConnMySQL.Close()
                    gLog.LogEntry(gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDB", False)

                End If
            End If
        End If

        ' Every error path that does not jump back ends here. The sub returns normally, so callers
        ' see only this log entry, not an exception.
        gLog.LogEntry(gError, "CreateDataBase" & Err.Description, "SDKDB", False)

    End Sub
    ''' <summary>
    ''' Dispatches on the type passed in and forwards all arguments unchanged. Unlike
    ''' AddTablesToDatabase, it does no access-code check and does not set the stored type, name or
    ''' connection string.
    ''' </summary>
    Public Sub CreateTable(ByVal _databaseType As DatabaseType, Optional ByVal overwriteTable As Boolean = False, Optional _openConnection As Boolean = False, Optional _tableNameDBToCreate As String = "", Optional _connectionString As String = "")

        Select Case _databaseType
            Case DatabaseType.Access
                CreateTablesForAccess(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.SQLServer
                CreateTablesForSQL(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.Azure
                CreateTablesForAzure(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.MySQL
                CreateTablesForMySQL(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.Oracle
                CreateTablesForOracle(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
        End Select


    End Sub

    ''' <summary>
    ''' Returns the name unchanged when Len(sName) is at most Max. Otherwise it keeps the first
    ''' character and drops every later a, e, i, o or u. For example, Quantity with Max 5 becomes
    ''' Qntty. The result can still exceed Max, since only vowels are removed: Strength with Max 3
    ''' gives Strngth.
    ''' </summary>
    Private Function FixFieldName(ByVal sName As String, ByVal Max As Integer) As String
        Dim iLoop As Integer
        Dim sResult As String
        Dim sChar As String
        Try
            If Len(sName) > Max Then
                sResult = Left(sName, 1)
                ' The loop starts at 2, so a leading vowel is kept: Account with Max 3 gives
                ' Accnt.
                For iLoop = 2 To Len(sName)
                    sChar = Mid(sName, iLoop, 1)
                    If InStr("aeiou", sChar) = 0 Then
                        sResult = sResult & sChar
                    End If
                Next
                FixFieldName = sResult
            Else
                FixFieldName = sName
            End If

        Catch ex As Exception
            gLog.LogEntry(gError, "Error description: FixFieldName. " + ex.Message, "SDKDB", False)
            FixFieldName = sName
        End Try
    End Function

    ' SQL Server identifier in brackets
    Private Function QuoteSQLName(ByVal _name As String) As String
        ' Doubling a closing bracket escapes it inside the brackets, so a]b becomes [a]]b].
        Return "[" & Replace(_name, "]", "]]") & "]"
    End Function

    ' MySql identifier in backticks
    Private Function QuoteMySQLName(ByVal _name As String) As String
        ' Doubling a backtick escapes it inside the quotes, so a`b becomes `a``b`.
        Return "`" & Replace(_name, "`", "``") & "`"
    End Function

End Class
