' Holds the state the SDK core shares across a run: connection flags, the QuickBooks session
' fields, connection and reader objects for each database type, collected errors and run settings,
' all as public module fields that other routines read and write. It also saves per-table IDKEY
' lists to text files under the local application data folder and reads them back, creates or
' deletes a flag file for QuickBooks connection failures, finds and ends QuickBooks processes, and
' edits QuickBooks INI files. NewError collects errors in memory during a run, and
' PopulateErrorTables later writes them in one pass, choosing an insert routine by database type.
' KillQuickBooks needs an open session, because it ends that session and closes the connection
' before it ends any process.
Imports Enumerations
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports IxlaTra
Imports System.Threading
Imports LSSchedulerServerController
Imports LSEmailNotification
Imports QBXMLRP2Lib
Imports SDKDB10
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client


Partial Module Module_SDKCore


#Region "Global variables"

    Public Const gAppName As String = "IxlaTraDesktop"
    Public Const gCompanyAppName As String = "IxlaTra"
    ''' <summary>
    ''' Cleared by KillQuickBooks along with gCompanyPath; KillQuickBooks does nothing when this is
    ''' False.
    ''' </summary>
    Public gConnected As Boolean
    Public gConnectionErrorMessage As String = ""
    Public gCompany As New Company
    Public gCompanyPath As String = ""
    Public gQBXmlVersion As String = ""
    Public gBlockSize As Integer
    Public glog As New LSLogFile
    Public gMyName As String = "SDKCore"
    ''' <summary>
    ''' Request processor that holds the QuickBooks session; KillQuickBooks ends the session through
    ''' it using gTicket.
    ''' </summary>
    Public gmyRqPro As New QBXMLRP2Lib.RequestProcessor2
    ''' <summary>
    ''' Severity codes passed as the first argument of glog.LogEntry; these routines use only gError
    ''' and gInfo.
    ''' </summary>
    Public gError As String = "E"
    Public gInfo As String = "I"
    Public gWarning As String = "W"
    Public gQBVersion As Decimal
    Public gQBCA As Boolean = False
    Public gQBUK As Boolean = False
    Public gQBAU As Boolean = False
    ''' <summary>
    ''' Session ticket handed to gmyRqPro.EndSession when QuickBooks is shut down.
    ''' </summary>
    Public gTicket As String
    Public gCompanyName As String = ""
    Public gAppendData As String = ""
    ''' <summary>
    ''' Set through SetGCancelVariable; while True, NewError stops recording new errors.
    ''' </summary>
    Public gCancel As Boolean = False
    Public gTableNameTracing As String = ""
    Public gIDKEYListFromComputer As New List(Of String)
    Public gIDKEYListFromDatabase As New List(Of String)

    ''' <summary>
    ''' Declared WithEvents so its ConnectedToQuickBooks event reaches
    ''' CatchQuickBooksConnectionEvent.
    ''' </summary>
    Public WithEvents qb As New QBConnection
    'Should QuickBooks not to be open when running the task this thread will sleep and retry to establish connection with QBFC and QuickBooks
    Public WaitingToConnectToQuickBooksThread As Thread
    Public gTaskToRunQueue As New Queue(Of String)
    ''' <summary>
    ''' Filled by NewError and written to error_table by PopulateErrorTables; nothing in this module
    ''' clears it.
    ''' </summary>
    Public gErrorList As New List(Of ErrorClass)
    Public gUpdateByLineID As Boolean = False

    Public gDatabaseDLL As New QcDatabase
    Public gLSConfig As New IxlaTraConfig
    Public gTask As New Task
    Public gSharedData As New LSSchedulerServerController.SharedData
    Public gEmail As New LSEmail
    Public gTaskStatuses As New TaskStatuses
    Public gTaskStatus As New TaskStatus
    Public gDataExtDef As New DataExtDefs
    Public gXmlBuilder As New XMLBLDR
    Public gRequest As String = ""
    Public gResponse As String = ""
    Public gResponseQBError As String = ""  ' Same as response, but will not get reset when recording searchs, customer, etc
    Public gTable As New QBTable
    Public gTableList As New QBTables
    Public gEnum As New QBEnumerations
    Public gStatusCode As String = ""
    Public gStatusSeverity As String = ""
    Public gStatusMessage As String = ""
    Public gRetCount As String = ""
    Public gIteratorRemainingCount As String = ""
    Public gIteratorID As String = ""
    Public gResponseNode As XmlNode
    Public gDatabaseSchema As New Database
    Public gtotalRecord As Integer = 0
    Public gSupportUserDataField As Boolean = False
    Public gSupportSubTablesPopulate As Boolean
    Public gConnectionString As String = ""
    ''' <summary>
    ''' Set to False when an error_table insert fails with a connection message, so the next
    ''' PopulateErrorTables call opens the connection again first.
    ''' </summary>
    Public gConnectionOpen As Boolean = False
    Public gRuningAtServerStart As Boolean = False
    Public gSetOperationFieldToNULL As Boolean = False
    Public gSetOperationFieldToResult As Boolean = False
    Public gCompanyFileMappedLocation As Boolean = False
    Public gDontUpdateHistoryTable As Boolean = False

    Public gKillQuickBooksTask As Boolean = False
    Public gSetWaitingToConnectToQuickBooksThread As Boolean = False
    Public gSetLSDataQBAddedQBUpdated As Boolean = False
    'used to now if the task is ran by a console sever process. if yes a the end of the task we need to run a new task.
    Public gRunByConsole As Boolean = False
    Public gIDKEYUpdating As String = ""
    Public gUserData As String = ""
    Public gTraceFileCount As Integer = 0
    ''' <summary>
    ''' Set by CheckIfQuickBooksIsOpen and KillQuickBooks; after a successful kill it is left False.
    ''' </summary>
    Public gWasQuickBooksOpen As Boolean = False
    Public gQuickBooksPath As String = ""
    Public gRepeatedError As String = ""
    Public gPopulateMultiThreading As Boolean = True
    Public gCreateSDKCoreLogFileOnEachTaskRun As Boolean = True
    Public gKillQuickBooksBeforeRunTask As Boolean = False
    Public gPrintCustomFieldName As Boolean = False

    Public gSDKDBVer As Long
    Public gCreateTablesFromScratch As Boolean = False
    Public gSortRecordsBySeqNum As Boolean = False
    Public gIsTrialMode As Boolean = False
    Public gForceUpdateToQuickBooks As Boolean = False
    Public gSendDeletedRecordsToDatabase As Boolean = False
    Public gDeleteDeletedRecordsFromDatabase As Boolean = False
    Public gAddExtraLoggingToSDKCore As Boolean = False
    Public gLatestDatetimeFound As Boolean = False
    Public gTableHasRecords As Boolean = False
    Public gBulkImport As Boolean = False
    Public gInternalQuickBooksError As Boolean = False
    Public gPopulateByIDKEY_List As New List(Of String)
    Public gTableResult As String = ""
    Public gTableStartTime As DateTime
    Public gTableEndTime As DateTime

    Public gTaskStartTime As DateTime
    Public gTaskEndTime As DateTime

    Public gTxnLineItemIDKEY As New List(Of String)
    Public gPurchaseOrderTxnIDsLinkedToItemReceipts As New List(Of String)
    Public gPurchaseOrderTxnIDsAppliedFromReceivePayment As New List(Of String)
    Public gTxnBillLinkedIDKEY As New List(Of String)
    Public gTxnBillAppliedToTxnIDKEY As New List(Of String)

    'Populating a_report columns into into a list in gReportColumns
    Public gReportColumns As New List(Of String)

    ' Bill.VendorRef.FullName, required to also query the Vendor where it's ListID is the right one
    ' if not, when we set LSDataTranForVendorRefField (e.g. BillLSDataTranForVendorRefField), and IDKEY doesn't contain tran/item
    ' only to check against list's ListID
    Public gVendorLinkedToBill As New List(Of String)
    ' Invoice.CustomerRef.FullName, required to also query the Customer where it's ListID is the right one
    ' if not, when we set LSDataTranForCustomerRefField (e.g. InvoiceLSDataTranForCustomerRefField), and IDKEY doesn't contain tran/item
    ' only to check against list's ListID
    Public gCustomerLinkedToInvoice As New List(Of String)

    'Populating receive_payment_applied
    Public gReceivePaymentListLinkedToInvoice As New List(Of ReceivePayment)
    Public gInvoiceListLinkedToSalesOrder As New List(Of Invoice)
    Public gHandlesDeletedTxnFromQB As Boolean = False
    Public gIncludeItemsAndLinkedTxns As Boolean = False

#End Region

#Region "Sql Database"

    Public oConnSQL As New SqlConnection
    Public commandSQL As New SqlCommand
    Public dataReaderSql As SqlDataReader
    Public dataReaderDataExtRetSql As SqlDataReader

#End Region

#Region "Access Database"

    Public oConnAccess As OleDbConnection
    Public commandAccess As OleDbCommand
    Public dataReaderAccess As OleDbDataReader
    Public dataReaderDataExtRetAccess As OleDbDataReader
#End Region

#Region "MySQL Database"
    Public oConnMySQL As New MySqlConnection
    Public commandMySQL As New MySqlCommand
    Public dataReaderMySql As MySqlDataReader
    Public dataReaderDataExtRetMySql As MySqlDataReader
#End Region

#Region "Oracle Database"
    Public oConnOracle As New OracleConnection
    Public commandOracle As New OracleCommand
    Public dataReaderOracle As OracleDataReader
    Public dataReaderDataExtRetOracle As OracleDataReader
#End Region

    Public gTxnDeletedRetList As New List(Of TxnDeletedRet)
    Public gListDeletedRetList As New List(Of ListDeletedRet)

    Public dataReaderObject As Object = Nothing

    ''' <summary>
    ''' Root folder for the IDKEY files and for the SharedData flag file used below.
    ''' </summary>
    Public appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)

    Public gColDBNameList As New List(Of String)
    Public gColDBNameUseStandardizeColumnsList As New List(Of String)

    Public gRecordSent As Integer = 0

    Public Const gQueryingQB As String = "Querying QuickBooks"
    Public Const gQueriedQB As String = "QuickBooks Queried"
    Public Const gSendingToDB As String = "Sending records to database"

#Region "Public subs"

    Public gOperationResult As String = ""

#End Region

#Region "Encrypt Access Code"
    Public gCustomFieldList As New List(Of String)
    ''' <summary>
    ''' Amount added to each character code to encode, and subtracted to decode, in the access code
    ''' routines.
    ''' </summary>
    Private Const EncryptionFactor As Integer = 32
#End Region

    Public MaxKB As Integer = 10


#Region "QuickBooks events"

    ''' <summary>
    ''' The value is passed by reference but only read, so the caller's variable is never changed.
    ''' </summary>
    Public Sub SetGCancelVariable(ByRef _value As Boolean)
        gCancel = _value
    End Sub

    ''' <summary>
    ''' Runs when qb reports a connection, so the thread that sleeps and retries has nothing left to
    ''' do and is stopped.
    ''' </summary>
    Public Sub CatchQuickBooksConnectionEvent() Handles qb.ConnectedToQuickBooks
        ' The retry thread exists only when a wait was started; with no thread the event has no
        ' effect.
        If WaitingToConnectToQuickBooksThread IsNot Nothing Then
            WaitingToConnectToQuickBooksThread.Abort()
        End If
    End Sub

#End Region

#Region "Encrypt/Unencrypt access code"

    ''' <summary>
    ''' Shifts every character of the fixed code up by EncryptionFactor, so a character with code 65
    ''' becomes code 97; UnEncrypterAccessCode reverses this.
    ''' </summary>
    Public Function EncrypterAccessCode() As String
        Dim myAccessCode As String = "ACCESS_CODE"
        Dim myCodeEncrypter As String = ""
        Dim myEncrypter As String = myAccessCode
        ' Iterating a String yields one Char per step, so the result has the same length as the
        ' input.
        For Each myString As String In myEncrypter
            myCodeEncrypter = myCodeEncrypter & Chr(Asc(myString) + EncryptionFactor)
        Next
        EncrypterAccessCode = myCodeEncrypter
    End Function

    ''' <summary>
    ''' Returns True only when shifting every character down by EncryptionFactor rebuilds the fixed
    ''' code exactly, so the output of EncrypterAccessCode passes and any other input fails.
    ''' </summary>
    Public Function UnEncrypterAccessCode(ByVal _EncrypterAccessCode As String) As Boolean
        Dim myAccessCode As String = "ACCESS_CODE"
        Dim myUnEncrypterAccessCode As String = ""
        Dim myEncrypter As String = _EncrypterAccessCode
        ' An empty input decodes to an empty string, which does not equal the fixed code, so it
        ' returns False.
        For Each myString As String In myEncrypter
            myUnEncrypterAccessCode = myUnEncrypterAccessCode & Chr(Asc(myString) - EncryptionFactor)
        Next
        If myAccessCode = myUnEncrypterAccessCode Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Saves/Loads IDKEYs records updated in QuickBooks to file"

    ''' <summary>
    ''' Appends each IDKEY as its own line to &lt;table&gt;.txt in the Log Files folder, creating
    ''' the folders and the file when they are missing; LoadUpdateToQuickBooksIDKEYs reads the same
    ''' path back. Errors are logged and not rethrown.
    ''' </summary>
    Public Sub SaveUpdateToQuickBooksIDKEYs(ByVal _tableName As String, ByVal _IDKEYList As List(Of String), Optional ByVal _deleteFile As Boolean = False)

        Dim StreamWriter As StreamWriter
        Dim dir As String
        Try
            'Create AppData folder if it doesn't exist
            If Not (Directory.Exists(appDataPath & "\" & gCompanyName & "\" & gAppName)) Then
                System.IO.Directory.CreateDirectory(appDataPath & "\" & gCompanyName & "\" & gAppName)
            End If
            'Create LogFiles folder if it doesn't exist
            If Not (Directory.Exists(appDataPath & "\" & gCompanyName & "\" & gAppName & "\Log Files")) Then
                System.IO.Directory.CreateDirectory(appDataPath & "\" & gCompanyName & "\" & gAppName & "\Log Files")
            End If

            'Log File
            dir = appDataPath & "\" & gCompanyName & "\" & gAppName & "\Log Files\" & _tableName & ".txt"
            ' Verify whether the file exists
            If _deleteFile Then
                If File.Exists(dir) Then
                    File.Delete(dir)
                End If
            End If
            ' Disposing the stream from File.Create releases the handle at once, so the
            ' StreamWriter below can open the same file.
            If Not File.Exists(dir) Then
                File.Create(dir).Dispose()
            End If

            ' True opens the file in append mode, so without _deleteFile new IDKEYs go after the
            ' ones already saved.
            StreamWriter = New StreamWriter(dir, True)

            ' An empty list still leaves an empty file, which loads back as no IDKEYs.
            For Each myID As String In _IDKEYList
                StreamWriter.WriteLine(myID)
            Next

            ' closing data writer
            StreamWriter.Close()
        Catch ex As Exception
            ' If writing fails partway, lines already written stay in the file.
            glog.LogEntry(gError, ex.Message & ". Method: SaveUpdateToQuickBooksIDKEYs", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds every non-blank line of &lt;table&gt;.txt to the caller's list without clearing it
    ''' first, so entries already in the list are kept and duplicates are possible. The path uses
    ''' the current gCompanyName, so it matches a saved file only when that value is the same as at
    ''' save time.
    ''' </summary>
    Public Sub LoadUpdateToQuickBooksIDKEYs(ByVal _tableName As String, ByRef _IDKEYList As List(Of String))

        Try
            'Log File
            Dim dir As String = appDataPath & "\" & gCompanyName & "\" & gAppName & "\Log Files\" & _tableName & ".txt"

            ' A missing file leaves the list unchanged, with no error logged.
            If Not File.Exists(dir) Then
                Exit Sub
            End If

            ' Uses the Visual Basic file-number API with shared read access, so other processes
            ' can still open the file while it is read.
            Dim fileNumber As Integer = FreeFile()
            Dim line As String = ""
            FileOpen(fileNumber, dir, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            While Not EOF(fileNumber)
                ' A failure on one line is ignored and the loop moves on to the next line.
                Try
                    line = LineInput(fileNumber)
                    ' Blank lines, such as a trailing newline, are skipped so that no empty IDKEY
                    ' is added.
                    If line = "" Then
                        Continue While
                    End If

                    _IDKEYList.Add(line)
                Catch ex As Exception

                End Try
            End While
            FileClose(fileNumber)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: LoadUpdateToQuickBooksIDKEYs", gMyName, False)
        End Try
    End Sub

#End Region

#Region "Delete/Create File Error Connecting To QuickBooks"

    Public Sub DeleteFile_ErrorConnectingToQuickBooks()
        Try
            ' Uses the fixed IxlaTra folder, not gCompanyName, so this path can differ from the
            ' IDKEY file folder when the company name is something else.
            Dim fileName As String = appDataPath & "\IxlaTra\" & gAppName & "\SharedData" & "\ErrorConnectingToQuickBooks.xml"
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteFile_ErrorConnectingToQuickBooks", gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' The file's presence is the signal; XmlWriter writes nothing, so the file is created or
    ''' overwritten empty.
    ''' </summary>
    Public Sub CreateFile_ErrorConnectingToQuickBooks()
        Try
            Dim fileName As String = appDataPath & "\IxlaTra\" & gAppName & "\SharedData" & "\ErrorConnectingToQuickBooks.xml"
            Dim writeSettings As XmlWriterSettings = New XmlWriterSettings()
            writeSettings.Indent = True
            ' Create an XmlWriter object.
            Dim writer As XmlWriter
            ' The SharedData folder is not created here; if it is missing, the exception goes to
            ' the catch and is logged.
            writer = XmlWriter.Create(fileName, writeSettings)
            writer.Close()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CreateFile_ErrorConnectingToQuickBooks", gMyName, False)
        End Try
    End Sub

#End Region

#Region "Catch Error"

    ''' <summary>
    ''' Queues an error record for PopulateErrorTables to write later, stamping it with the current
    ''' local time as text. Every argument is optional and defaults to an empty string, and empty
    ''' fields are left out of the insert.
    ''' </summary>
    Public Sub NewError(Optional ByVal _TableName As String = "",
                        Optional ByVal _FunctionFail As String = "",
                        Optional ByVal _ErrorMessage As String = "",
                        Optional ByVal _IDKEY As String = "")
        Try

            ' Missing-key messages from dictionary lookups are dropped and never recorded.
            If _ErrorMessage.Contains("The given key was not present in the dictionary") Then
                Exit Sub
            End If

            ' Once the run is cancelled, later failures are not recorded.
            If gCancel = True Then
                Exit Sub
            End If

            Dim myError As New ErrorClass
            With myError
                .TimeCreated = DateTime.Now.ToString
                .IDKEY = _IDKEY
                .TableName = _TableName
                .FunctionFail = _FunctionFail
                .ErrorMessage = _ErrorMessage
            End With

            gErrorList.Add(myError)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: NewError", gMyName, False)
        End Try
    End Sub

#End Region

#Region "Check if QuickBooks is Open"
    ''' <summary>
    ''' Returns True when any process named QBW or QBW32 is running, and stores the same answer in
    ''' gWasQuickBooksOpen.
    ''' </summary>
    Public Function CheckIfQuickBooksIsOpen() As Boolean
        Try
            'qbw32 for QuickBooks 2012 and before
            'qbw for QuickBooks 2013 and up
            Dim qbw32Processes() As Process
            qbw32Processes = Process.GetProcessesByName("QBW32")

            Dim qbwProcesses() As Process
            qbwProcesses = Process.GetProcessesByName("QBW")
            ' Or evaluates both counts; a running process of either name is enough.
            If qbwProcesses.Length > 0 Or qbw32Processes.Length > 0 Then
                gWasQuickBooksOpen = True
                Return True
            Else
                gWasQuickBooksOpen = False
                Return False
            End If
        Catch ex As Exception
            ' A failure while listing processes counts as QuickBooks not being open.
            glog.LogEntry(gError, ex.Message & ". Method: CheckIfQuickBooksIsOpen", gMyName, False)
            gWasQuickBooksOpen = False
            Return False
        End Try
    End Function
#End Region

#Region "Kill QuickBooks"
    ''' <summary>
    ''' Returns True only when a session was open, ending it and closing the connection succeeded,
    ''' and at least one QBW or QBW32 process was found and ended.
    ''' </summary>
    Public Function KillQuickBooks() As Boolean
        'qbw32 for QuickBooks 2012 and before
        'qbw for QuickBooks 2013 and up
        Try
            'No QuickBooks company open
            If gConnected = False Then
                ' With no connection, the function returns before it touches the session or any
                ' process.
                Return False

            End If
            ' The session ends before the connection closes; if either call throws, the function
            ' returns False and no process is ended.
            Try
                'End QuickBooks session
                gmyRqPro.EndSession(gTicket)

                'Close QuickBooks connection
                gmyRqPro.CloseConnection()

                'Reset connection variables 
                gConnected = False
                gCompanyPath = ""
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: KillQuickBooks. Before QuickBooks process is ended", gMyName, False)
                Return False
            End Try

            'Try to kill QuickBooks Process if exist
            Dim qbwProcesses(), qbw32Processes() As Process
            ' Processes are listed again after the session is closed, so a QuickBooks that has
            ' already exited returns False.
            qbwProcesses = Process.GetProcessesByName("QBW")
            qbw32Processes = Process.GetProcessesByName("QBW32")
            If qbwProcesses.Length > 0 Or qbw32Processes.Length > 0 Then
                gWasQuickBooksOpen = True
            Else
                gWasQuickBooksOpen = False
                Return False
            End If

            If qbwProcesses.Length = 0 And qbw32Processes.Length = 0 Then
                Return False
            End If

            'Try to Close QuickBooks
            For i As Integer = 0 To qbwProcesses.Length - 1
                ' Processes are ended one at a time; if Kill throws, the remaining processes are
                ' skipped and the outer catch returns False.
                qbwProcesses(i).Kill()
                gWasQuickBooksOpen = False
            Next

            For i As Integer = 0 To qbw32Processes.Length - 1
                qbw32Processes(i).Kill()
                gWasQuickBooksOpen = False
            Next

            ' gWasQuickBooksOpen is False here because every kill loop sets it after a kill
            ' succeeds.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: KillQuickBooks", gMyName, False)
            Return False
        End Try

    End Function
#End Region

#Region "Comment QuickBooks Datafile"
    ''' <summary>
    ''' Finds the company folder from the path GetQBWPath returns, then puts an apostrophe in front
    ''' of the fourth line of that folder's QBWUSER.INI. Any failure is logged and nothing is
    ''' rethrown.
    ''' </summary>
    Public Sub CommentQuickBooksDatafile()
        Try
            glog.LogEntry(gInfo, "Commenting QuickBooks datafile.", gMyName, False)
            'cause problems when opening a QuickBooks file
            Dim fileWithPath As String = ""
            ' An empty result means no path was found, and the method stops after logging.
            Dim qbwFilePath As String = GetQBWPath()

            If qbwFilePath = "" Then
                glog.LogEntry(gError, ". Method: Comment QuickBooks Datafile wasn't found", gMyName, False)
                Exit Sub
            End If

            ' Takes the fourth backslash-separated segment; for "C:\A\B\C\file.qbw" the parts are
            ' C:, A, B, C, file.qbw, so company is "C". A path with fewer than four segments
            ' throws into the catch.
            Dim strArray() As String = Split(qbwFilePath, "\")
            Dim company As String = strArray(3)

            ' Looks for the file under the user profile's AppData\Local\Intuit\<company> folder;
            ' if it is not there, fileWithPath stays empty and reading it throws into the catch.
            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile).ToString & "\AppData\Local\Intuit\" & company & "\QBWUSER.INI") Then
                fileWithPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile).ToString & "\AppData\Local\Intuit\" & company & "\QBWUSER.INI"
            End If

            Dim ArrLines() As String = File.ReadAllLines(fileWithPath)

            ' Each call adds one more apostrophe to the same line, so calling it twice gives two.
            ' A file with fewer than four lines throws into the catch.
            ArrLines(3) = "'" & ArrLines(3)

            File.WriteAllLines(fileWithPath, ArrLines)
            glog.LogEntry(gInfo, "QuickBooks datafilecommented.", gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CommentQuickBooksDatafile", gMyName, False)
        End Try
    End Sub

#End Region

#Region "Get QBW"
    ''' <summary>
    ''' Returns the value after "=" on the last line of the QuickBooks instance-finder INI in the
    ''' common application data folder, or an empty string when the file is missing or reading
    ''' fails.
    ''' </summary>
    Public Function GetQBWPath() As String
        Try
            Dim QBWUSERINIPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString & "\Intuit\QuickBooks\QBINSTANCEFINDER17.INI"
            If File.Exists(QBWUSERINIPath) Then
                Dim qbwFilePath As String = ""
                Dim lines() As String = File.ReadAllLines(QBWUSERINIPath)
                ' Only the last line is used; an empty file makes this index -1, which throws, and
                ' the catch returns an empty string.
                Dim line As String = lines(lines.Length - 1)
                ' For a last line such as "File=C:\Data\co.qbw", element 1 is "C:\Data\co.qbw".
                Dim companyWithPath() As String = Split(line, "=")
                If companyWithPath.Length > 0 Then
                    ' Split always returns at least one element, so a line with no "=" fails on
                    ' index 1 and the catch logs it and returns an empty string. A path that
                    ' itself contains "=" is cut off at that character.
                    qbwFilePath = companyWithPath(1)
                Else
                    qbwFilePath = ""
                End If
                Return qbwFilePath
            Else
                Return ""
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetQBWPath", gMyName, False)
            Return ""
        End Try
    End Function

#End Region

#Region "Populate Error_table"

    ''' <summary>
    ''' Writes every queued error to error_table of the task database, choosing the insert routine
    ''' by gDatabaseSchema.DbType. It does nothing when no errors are queued.
    ''' </summary>
    Public Sub PopulateErrorTables()
        Try
            If gErrorList.Count = 0 Then
                Exit Sub
            End If
            glog.LogEntry(gInfo, "Populating error_table to database: " & gTask.DatabaseName, gMyName, False)
            ' A run that failed before its database was opened (or after it was closed) opens it here.
            If gConnectionOpen = False Then OpenDatabaseConnection()


            ' Azure and SQL Server share one routine; any other database type writes nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    PopulateErrorTablesAccess()
                Case DatabaseType.Azure
                    PopulateErrorTablesSqlServer()
                Case DatabaseType.SQLServer
                    PopulateErrorTablesSqlServer()
                Case DatabaseType.MySQL
                    PopulateErrorTablesMySQLServer()
                Case DatabaseType.Oracle
                    PopulateErrorTablesOracle()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating error_table to database. " & ex.Message & ". PopulateErrorTables", gMyName, False)
            ' The failure is added to gErrorList, so a later call tries to write it along with the
            ' rest.
            NewError("ModuleDLL", "PopulateErrorTables", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row per queued error through the shared Access connection, listing only the
    ''' columns whose value is not empty.
    ''' </summary>
    Private Sub PopulateErrorTablesAccess()
        Dim SQL As String = ""
        Dim strColumnName As String = ""
        Dim strColumnValues As String = ""

        Try
            ' The first failing insert leaves the loop, so later errors are not written in this
            ' pass.
            For Each myError As ErrorClass In gErrorList
                strColumnName = ""
                strColumnValues = ""

                SQL = "INSERT INTO error_table ( "

                ' A new command is built for each error so that parameters from the previous row
                ' do not carry over.
                commandAccess = New OleDbCommand()

                With commandAccess
                    .Parameters.Clear()
                    ' TimeCreated must parse as a date here; stored text that will not convert
                    ' throws and stops the loop.
                    If Not myError.TimeCreated = "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myError.TimeCreated))
                        strColumnName = strColumnName + "TimeCreated"
                        strColumnValues = strColumnValues + "@TimeCreated"
                    End If

                    ' OleDb matches parameters by position, not name, so the order of AddWithValue
                    ' calls must stay the same as the order of the column list built beside them.
                    If Not myError.IDKEY = "" Then
                        .Parameters.AddWithValue("@IDKEY", myError.IDKEY)
                        strColumnName = strColumnName + ",IDKEY"
                        strColumnValues = strColumnValues + ",@IDKEY"
                    End If
                    If Not myError.TableName = "" Then
                        .Parameters.AddWithValue("@TableName", myError.TableName)
                        strColumnName = strColumnName + ",TableName"
                        strColumnValues = strColumnValues + ",@TableName"
                    End If
                    If Not myError.FunctionFail = "" Then
                        .Parameters.AddWithValue("@FunctionFail", myError.FunctionFail)
                        strColumnName = strColumnName + ",FunctionFail"
                        strColumnValues = strColumnValues + ",@FunctionFail"
                    End If

                    If Not myError.ErrorMessage = "" Then
                        .Parameters.AddWithValue("@ErrorMessage", myError.ErrorMessage)
                        strColumnName = strColumnName + ",ErrorMessage"
                        strColumnValues = strColumnValues + ",@ErrorMessage"
                    End If

                    ' Removes the leading comma when TimeCreated is empty: with only IDKEY and
                    ' TableName set, ",IDKEY,TableName" becomes "IDKEY,TableName". With every
                    ' field empty, the statement has no columns and the insert throws.
                    SQL = SQL + strColumnName.TrimStart(","c) + " ) VALUES ( " + strColumnValues.TrimStart(","c) + " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = SQL
                End With

                ' Each row is committed by its own ExecuteNonQuery, so rows written before a
                ' failure stay in the table.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Next
        Catch ex As Exception
            ' The query text is logged with the message, but the parameter values are not.
            glog.LogEntry(gError, ex.Message & ". Method: PopulateErrorTablesAccess. Query: " & SQL, gMyName, False)
            NewError("ModuleDLL", "PopulateErrorTablesAccess", ex.Message)
            ' A connection-related message marks the connection closed, so PopulateErrorTables
            ' opens it again on the next call.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

        Return

    End Sub

#End Region

End Module
