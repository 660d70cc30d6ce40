' Connects to QuickBooks and loads its settings, manages a database error table, and starts or
' stops the QuickBooks desktop process for terminal-server runs. Connection work goes through the
' shared qb object, and each Get function sets the shared gCurrentTableNameDB before filling a
' shared object. The error-table methods work on whatever database the global connection string
' points to. Every method catches its own exceptions and logs them through glog. Functions then
' return False, Nothing or an empty list rather than throwing.
Imports Enumerations
Imports System.Data
Imports System.Data.Odbc

Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports System.Threading
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10

Partial Public Class QBInterface
    
    ''' <summary>
    ''' Returns whatever qb.Connect reports, so a refused connection and an exception both give
    ''' False to the caller. Only the exception path writes the error file through
    ''' CreateFile_ErrorConnectingToQuickBooks.
    ''' </summary>
    Private Function ConnectToQB(ByVal _AccessCode As String, ByVal _CompanyPath As String) As Boolean
        Try
            Return qb.Connect("IxlaTraDesktop", _AccessCode, _CompanyPath)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: ConnectToQB", gMyName, False)

            Call CreateFile_ErrorConnectingToQuickBooks()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exceptions are logged and swallowed, so this can be called during cleanup without throwing.
    ''' </summary>
    Public Sub CloseQBConnection()
        Try
            qb.CloseConnection()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CloseConnectToQB", gMyName, False)
        End Try
    End Sub

    Private Function GetDataExtDefFromQB() As Boolean
        Try
            ' The shared current-table name is set before Populate runs, so it reads DataExtDef
            ' while population is in progress; GetCompanyPreferences and GetQuickBooksSetting
            ' follow the same order with Preferences and Host.
            gCurrentTableNameDB = "DataExtDef"

            Return gDataExtDef.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataExtDefFromQB", gMyName, False)
            Return False
        End Try
    End Function

    Private Function GetCompanyPreferences() As Boolean
        Try
            gCurrentTableNameDB = "Preferences"

            Return Preferences.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetCompanyPreferences", gMyName, False)
            Return False
        End Try
    End Function

    Private Function GetQuickBooksSetting() As Boolean
        Try
            gCurrentTableNameDB = "Host"

            Return Host.Populate()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetQuickBooksSetting", gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True on success; _errorMessage is written only when an exception is caught and is
    ''' otherwise left as passed in.
    ''' </summary>
    Public Function ClearRecordsFromErrorTable(ByVal _databaseName As String, ByRef _errorMessage As String) As Boolean
        Try

            ' A fresh configuration is loaded on every call, and the schema is looked up by
            ' _databaseName before the connection is opened.
            gLSConfig = New IxlaTra.IxlaTraConfig
            gLSConfig.Load()
            gDatabaseSchema = gLSConfig.databases.ItemExists(_databaseName)
            ' Sets gConnectionString to the named database, as ValidateDatabase does.
            OpenDatabaseConnection()

            ' Clearing is done by calling CreateTable on error_table with the schema's DbType and
            ' the connection string set just above.
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "error_table", gConnectionString)
            CloseDatabaseConnection()

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: ClearRecordFromErrorTable", gMyName, False)
            _errorMessage = ex.Message
            Return False
        End Try
    End Function

    Public Function GetRecordsFromErrorTable() As List(Of ErrorClass)
        Try
            ' This first ErrorClass instance is never added to the list; each row gets its own
            ' instance inside the loop.
            Dim _result As New List(Of ErrorClass)
            Dim _record As New ErrorClass
            Dim dr = GetDataRecordsByTableName("error_table")
            ' A Nothing reader yields an empty list, while an exception yields Nothing, so callers
            ' see two different results.
            If dr IsNot Nothing Then
                Try
                Do While dr.Read()
                    ' A new object per row keeps list entries distinct; reusing one instance would
                    ' make every entry point at the last row read.
                    _record = New ErrorClass
                    ' we now have one record
                    If IsDBNull(dr("TimeCreated")) Then
                        _record.TimeCreated = ""
                    Else : _record.TimeCreated = dr("TimeCreated")
                    End If
                    If IsDBNull(dr("TableName")) Then
                        _record.TableName = ""
                    Else : _record.TableName = dr("TableName")
                    End If
                    If IsDBNull(dr("FunctionFail")) Then
                        _record.FunctionFail = ""
                    Else : _record.FunctionFail = dr("FunctionFail")
                    End If
                    If IsDBNull(dr("ErrorMessage")) Then
                        _record.ErrorMessage = ""
                    Else : _record.ErrorMessage = dr("ErrorMessage")
                    End If

                    _result.Add(_record)

                Loop

                Finally
                    ' Closes the reader even when reading a column throws; that exception then
                    ' reaches the outer Catch and the method returns Nothing.
                    dr.Close()
                End Try
            End If

            Return _result

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetRecordsFromErrorTable", gMyName, False)
            Return Nothing
        End Try
    End Function

    Private Sub StartQuickBooksForTerminalServer()
        Try
            CommentQuickBooksDatafile()
            ' If QuickBooks is already open, nothing is started; otherwise every QBW process is
            ' asked to close and a new one is launched from GetQBWPath.
            If CheckIfQuickBooksIsOpen() Then
            Else
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. Ending QBW.EXE process before running the task.", gMyName, False)
                Dim qbwProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("QBW")
                Dim ii As Integer
                For ii = 0 To qbwProcesses.Count - 1
                    ' CloseMainWindow only sends a close request and does not wait for the process
                    ' to exit.
                    qbwProcesses(ii).CloseMainWindow()
                Next
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW.EXE process ended.", gMyName, False)

                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW.EXE starting process.", gMyName, False)
                System.Diagnostics.Process.Start(GetQBWPath)
                glog.LogEntry(gInfo, "Method: StartQuickBooksForTerminalServer. QBW.EXE process started.", gMyName, False)
            End If

            ' Blocks the calling thread for 20000 ms, which is 20 seconds, in both branches.
            Threading.Thread.Sleep(20000)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: StartQuickBooksForTerminalServer", gMyName, False)
        End Try
    End Sub

    Private Sub EndQuickBooksForTerminalServer()
        Try

            KillQuickBooks()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: EndQuickBooksForTerminalServer", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only qbTableName.Customer is handled, returning QuickBooksFieldsCustomer; an exception
    ''' returns an empty list.
    ''' </summary>
    Public Function GetQuickBooksFieldsByTable(_table As qbTableName) As List(Of String)
        Try
            Select Case _table
                Case qbTableName.Customer
                    Return QuickBooksFieldsCustomer
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetQuickBooksFieldsByTable", gMyName, False)
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Handler signatures for events: the record delegates pass counts sent and total, and
    ''' StatusEvent passes _Cancel ByRef so a handler can set it.
    ''' </summary>
    Public Delegate Sub CancelEvent_CancelEventEventHandler()
    Public Delegate Sub ChildRecordEvent_ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub ChildTableEvent_ChildTableEventEventHandler(ByVal _ChildTableName As String)
    Public Delegate Sub LoadConfigFileEventHandler()
    Public Delegate Sub RecordEvent_RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEvent_StatusEventEventHandler(ByVal _Status As String, ByRef _Cancel As Boolean)
    Public Delegate Sub TableCompletedEventHandler(ByVal _TableName As String, ByVal _TaskOperation As String, ByVal _RowsAdded As Integer, ByVal _RowsUpdated As Integer, ByVal _RowsDeleted As Integer)
    Public Delegate Sub TableEventEventHandler(ByVal _TableName As String)
    Public Delegate Sub TaskCancelledEventEventHandler(ByVal _Date As String)
    Public Delegate Sub TaskCompletedEventEventHandler(ByVal _Date As String)
    Public Delegate Sub TaskErrorEventEventHandler(ByVal _Message As String)
    Public Delegate Sub TaskStartEventEventHandler(ByVal _TaskName As String)
End Class
