Imports SDKCore10
Imports Enumerations
Imports LSSchedulerServerController
Imports IxlaTra
Imports LSEmailNotification
Imports System.IO

''' <summary>
''' Console entry module that runs one named task from the command line. Main loads the
''' configuration, waits while another copy of this executable is running, checks the shared
''' scheduler status, claims the shared running-task marker, checks the license and runs the task on
''' a worker thread. Events from mQBInterface report progress to the console and release the marker
''' when the task ends. Every path through Main finishes with Environment.Exit(0), so the exit code
''' never tells success from failure.
''' </summary>
Module Module1
    Private WithEvents mQBInterface As QBInterface
    ''' <summary>
    ''' Shared status store used to check whether the scheduler server, the desktop UI or another
    ''' console already holds a task. The console claims it with
    ''' SetToIxlaTraConsoleRunningTask_ToRun and releases it with
    ''' SetToIxlaTraConsoleRunningTask_ToStop.
    ''' </summary>
    Private WithEvents mSharedData As New LSSchedulerServerController.SharedData
    Private mConfig As New IxlaTra.IxlaTraConfig
    Private mlog As New Enumerations.LSLogFile
    Private mEmail As New LSEmailNotification.LSEmail
    Private mStatusMessage As String = ""
    Private mCancel As Boolean = False
    Private mTaskToRun As String = ""
    ''' <summary>
    ''' Severity codes passed as the first argument of mlog.LogEntry: error, information and
    ''' warning.
    ''' </summary>
    Private mError As String = "E"
    Private mInfo As String = "I"
    Private mWarning As String = "W"
    Private mMyName As String = "LSConsole"
    Private mRunTask As Boolean = False
    Private mTaskStatus As String = ""
    Private mRecordSent As String = ""
    ''' <summary>
    ''' Used in Main as the attempt counter for the wait loop, and later also incremented on each
    ''' record event, so it is not a pure retry count after the task starts.
    ''' </summary>
    Private mCounterEvent As Long = 0
    ''' <summary>
    ''' Set only by ReadSplitterPositionFromComputer. A positive whole-number value here lets Main
    ''' skip the license validator.
    ''' </summary>
    Private mEvaluationRemainingDays As String = ""
    Private mTempSchedulerServerStatus As SchedulerServerStatus
    ''' <summary>
    ''' Character shift used by EncrypterAccessCode and UnEncrypterAccessCode. Both must use the
    ''' same value or the round trip fails.
    ''' </summary>
    Private Const EncryptionFactor As Integer = 32
    Public lv As New LSConsole.QLM.LicenseValidator
    ''' <summary>
    ''' Worker thread for DoWork. It is kept as a field so the Catch in Main can interrupt and join
    ''' it.
    ''' </summary>
    Dim RunTaskThread As System.Threading.Thread

    Sub Main()
        Try

            mCounterEvent = 1
            mTaskToRun = ""
            mRunTask = False
            mQBInterface = New QBInterface
            ' Handlers are attached before any other work so that events raised during RunTask
            ' reach the console output and the shared-marker cleanup.
            AddHandler mQBInterface.TableEvent, AddressOf TableEvent
            AddHandler mQBInterface.TaskStartEvent, AddressOf TaskStartEvent
            AddHandler mQBInterface.TaskCancelledEvent, AddressOf TaskCancelledEvent
            AddHandler mQBInterface.TaskErrorEvent, AddressOf TaskErrorEvent
            AddHandler mQBInterface.TaskCompletedEvent, AddressOf TaskCompletedEvent
            AddHandler mQBInterface.RecordEvent_RecordEvent, AddressOf RecordEvent_RecordEvent
            AddHandler mQBInterface.StatusEvent_StatusEvent, AddressOf StatusEvent_StatusEvent
            AddHandler mQBInterface.CancelEvent_CancelEvent, AddressOf CancelEvent_CancelEvent
            AddHandler mQBInterface.TableCompleted, AddressOf TableCompletedConsole

            'Reading the txt file and Locating the location for config file and loading it.
            Dim _ConfigFile As String = SetConfigFilePathForLSConsoleRead()
            ' ReadLine returns Nothing for an empty file, and VB treats Nothing as equal to ""
            ' here, so an empty or missing pointer file falls back to Load with an empty path.
            If _ConfigFile <> "" Then

                mConfig.Load(False, "", _ConfigFile)

            Else

                mConfig.Load(False, "", "")
            End If

            mEmail.Load()

            Dim IsLSConsoleRunningATask As Boolean = False

            ' Waits while more than one process named LSConsole exists, since this process counts
            ' as one. For example, with LSConsoleNumberoftry = 3, the counter goes 1, 2, 3 with a
            ' sleep each time, then 4 > 3 ends the loop. After the tries run out, execution
            ' continues anyway.
            While True
                Dim localprocesses As Process() = Process.GetProcessesByName("LSConsole")

                If localprocesses.Length > 1 Then
                    IsLSConsoleRunningATask = True

                Else
                    IsLSConsoleRunningATask = False

                End If

                If IsLSConsoleRunningATask = False Then
                    Exit While
                Else

                    Dim _LSConsoleTimeout As Integer = mConfig.LSConsoleTimeout

                    If mCounterEvent > mConfig.LSConsoleNumberoftry Then
                        Exit While
                    Else


                        System.Console.WriteLine("Console is running a task at this moment. Number of try: " & mCounterEvent.ToString _
                                                & " Console Timeout: " & _LSConsoleTimeout.ToString)

                        mlog.LogEntry(mError, mStatusMessage & ". Console", mMyName, True)
                        ' Thread.Sleep takes milliseconds, so LSConsoleTimeout is read as a
                        ' millisecond delay between checks.
                        System.Threading.Thread.Sleep(_LSConsoleTimeout)
                        mCounterEvent = mCounterEvent + 1
                    End If

                End If
            End While

            ' Command() returns the whole argument string, so the full text after the executable
            ' name is used as one task name, spaces included.
            If Command() = "" Then
                System.Console.WriteLine("Enter a task name in order to run it")
                System.Environment.Exit(0)
                Exit Sub
            Else
                mTaskToRun = Command()
            End If

            ' An unknown task name skips the else branch and falls through to StopHere, so it is
            ' also logged, emailed and reported as an error.
            If mConfig.tasks.ItemExists(mTaskToRun) Is Nothing Then
                mStatusMessage = "There is no task with that name."
                System.Console.WriteLine("There is no task with that name.")
                mlog.LogEntry(mError, mStatusMessage & ". Console", mMyName, True)
            Else
                'GetStatus
                GetStatus(mRunTask)
                ' GetStatus sets mRunTask through its ByRef parameter. True means another
                ' component is busy, and the console then exits quietly without logging or
                ' emailing.
                If mRunTask Then
                    System.Environment.Exit(0)
                    Exit Sub
                End If

                'RunTask
                Dim _ConsoleOrError As String = ""
                ' The outcome is read back from _ConsoleOrError. Only the four strings checked
                ' below block the run; any other value, including an unchanged "", is treated as
                ' permission to proceed.
                mSharedData.SetToIxlaTraConsoleRunningTask_ToRun(_ConsoleOrError)

                If _ConsoleOrError = "ServerRunning" Then
                    mStatusMessage = "IxlaTra Console can't start running a task until the Task Scheduler Server is stoped. " _
                        & "If you want to run this task now; please go to the Task Scheduler Server and stop the server."
                ElseIf _ConsoleOrError = "ServerRunningTask" Then
                    mStatusMessage = "IxlaTra Console can't start running a task until the Task Scheduler Server finishes to run the task and to be stoped. " _
                        & "If you want to run this task now; please go to the Task Scheduler Server stop the task and stop the server."
                ElseIf _ConsoleOrError = "IxlaTraUIRunningTask" Then
                    mStatusMessage = "IxlaTra Console can't start running a task until IxlaTra Desktop finishes to run the task and to be stoped. " _
                        & "If you want to run this task now; please go to IxlaTra Desktop stop the task and stop the server."
                ElseIf _ConsoleOrError = "error" Then
                    mStatusMessage = "IxlaTra Console can't run this task because an error was thrown. Please check the log files."
                Else

                    ' Must run before the license check, because it fills
                    ' mEvaluationRemainingDays, which decides whether the validator is called.
                    ReadSplitterPositionFromComputer()

                    'License
                    Dim _Licensed As Boolean = True
                    Dim _LicenseCode As String = String.Empty
                    Dim _LicenseIsValid As Boolean = False
                    Dim _RemainingDays As Integer = 0

                    ' A positive evaluation day count leaves the empty If branch in force and
                    ' bypasses ValidateLicenseAtStartup entirely.
                    If mEvaluationRemainingDays <> "" AndAlso Integer.TryParse(mEvaluationRemainingDays, _RemainingDays) AndAlso _RemainingDays > 0 Then
                    Else

                        _LicenseIsValid = lv.ValidateLicenseAtStartup(System.Environment.MachineName, _Licensed, _LicenseCode)
                        If _LicenseIsValid = False Then
                            mStatusMessage = "IxlaTra Desktop Console didn't find either a trial or subscription license. Go to IxlaTra Desktop to register, or contact the IxlaTra Support team, please."
                            GoTo StopHere
                        End If
                    End If

                    mlog.LogEntry(mInfo, "Windows User: " & Environment.UserName & ". Method: RunTask Console", mMyName, True)

                    RunTaskThread = New System.Threading.Thread(AddressOf DoWork)
                    RunTaskThread.Start()

                    ' Join blocks Main until DoWork returns, so the task effectively runs
                    ' synchronously. Releasing the marker and exiting happen only after the task
                    ' is finished.
                    RunTaskThread.Join()

                    mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
                    mRunTask = False
                    System.Environment.Exit(0)
                    Exit Sub

                End If
            End If

' Reached when a blocking status string was returned, when the task name was unknown, or by GoTo
' after a failed license check. In every case mStatusMessage holds the reason.
StopHere:

            mlog.LogEntry(mError, mStatusMessage & ". Method: Main", mMyName, False)
            mEmail.SendEmailTaskNotification(mTaskToRun, New List(Of String), New List(Of String), False, True, mStatusMessage)
            mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
            ' Called directly, not as an event, so the shared marker is released a second time and
            ' the reason is printed to the console.
            TaskErrorEvent("Error running task: " + mTaskToRun & ". " & mStatusMessage)

            System.Environment.Exit(0)

        Catch ex As Exception
            mlog.LogEntry(mError, ex.Message & ". " & mStatusMessage & ". Method: Main", mMyName, False)
            mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
            System.Console.WriteLine(ex.Message)
            ' The worker may still be running when Main fails, so it is interrupted and joined
            ' before the process exits.
            If RunTaskThread IsNot Nothing Then
                RunTaskThread.Interrupt()
                RunTaskThread.Join()
            End If
            System.Environment.Exit(0)
        End Try

    End Sub

    Private Sub DoWork()
        Try
            ' When the configuration asks for it, the pointer file is read again and its path is
            ' passed to RunTask; otherwise an empty string is passed in a local variable.
            If mConfig.SetConfigFilePathForLSConsole Then
                mQBInterface.RunTask(mTaskToRun, EncrypterAccessCode, True, False, SetConfigFilePathForLSConsoleRead)
            Else
                Dim s1 As String = ""
                mQBInterface.RunTask(mTaskToRun, EncrypterAccessCode, True, False, s1)
            End If
        Catch ex As Exception
            ' Failures inside the task end the process from the worker thread itself, after
            ' releasing the shared marker. Main's Join then never returns normally.
            mlog.LogEntry(mError, ex.Message & ". " & mStatusMessage & ". Method: DoWork", mMyName, False)
            mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
            System.Console.WriteLine(ex.Message)
            System.Environment.Exit(0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first line of SetConfigFilePathForLSConsole.txt in the executable's folder. If
    ''' the file is missing or unreadable, the error is logged and "" is returned.
    ''' </summary>
    Private Function SetConfigFilePathForLSConsoleRead() As String
        Try
            Dim assemblyFolder As String = ""
            Dim assembly As System.Reflection.Assembly
            assembly = System.Reflection.Assembly.GetExecutingAssembly()
            assemblyFolder = Path.GetDirectoryName(assembly.Location)

            Dim filepath = System.IO.Path.Combine(assemblyFolder, "SetConfigFilePathForLSConsole.txt")
            Dim objReaderLSConsole As New StreamReader(filepath)
            Dim _ConfigFilePath As String = ""

            _ConfigFilePath = (objReaderLSConsole.ReadLine())
            objReaderLSConsole.Close()

            Return _ConfigFilePath

        Catch ex As Exception
            mlog.LogEntry(mError, ex.Message & ". " & mStatusMessage & ". Method: SetConfigFilePathForLSConsoleRead", mMyName, False)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Maps the shared scheduler status to a run/skip decision written into _mRunTask. True means
    ''' another component is busy and the console must not start.
    ''' </summary>
    Private Sub GetStatus(ByRef _mRunTask As Boolean)
        Try
            mTempSchedulerServerStatus = mSharedData.GetStatus()

            Select Case mTempSchedulerServerStatus
                Case SchedulerServerStatus.RunningServer
                    _mRunTask = True
                    System.Console.WriteLine("Scheduler Server is running at this moment")
                    Exit Select
                Case SchedulerServerStatus.RunningTask
                    System.Console.WriteLine("Scheduler Server is running a task at this moment")
                    _mRunTask = True
                    Exit Select
                Case SchedulerServerStatus.Stopped
                    _mRunTask = False
                    Exit Select
                ' An unreachable status is treated like Stopped, so the console proceeds when the
                ' shared store cannot report a state.
                Case SchedulerServerStatus.UnreachingStatus
                    _mRunTask = False
                    Exit Select
                Case SchedulerServerStatus.RunningIxlaTraUITask
                    _mRunTask = True
                    System.Console.WriteLine("IxlaTra UI is running a task at this moment")
                    Exit Select
                ' A console status with only this process alive means the marker was left behind
                ' by a console that ended without releasing it. The marker is then cleared and the
                ' run is allowed.
                Case SchedulerServerStatus.RunningIxlaTraConsoleTask
                    If mTempSchedulerServerStatus = SchedulerServerStatus.RunningIxlaTraConsoleTask Then
                        Dim localprocesses As Process() = Process.GetProcessesByName("LSConsole")

                        If localprocesses.Length = 1 Then
                            mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
                            _mRunTask = False
                            Exit Sub
                        End If
                    End If

                    ' Any other console process means the marker is genuine, so this run is
                    ' refused.
                    _mRunTask = True
                    System.Console.WriteLine("Console is running a task at this moment")
                    Exit Select
            End Select

        Catch ex As Exception
            System.Console.WriteLine(ex.Message)
            mlog.LogEntry(mError, ex.Message, mMyName, False)
        End Try
    End Sub

    Private Sub TableEvent(ByVal _TableName As String)
        System.Console.WriteLine(_TableName + " started at: " + DateTime.Now.ToString)
    End Sub

    Private Sub TaskStartEvent(ByVal _TaskName As String)
        System.Console.WriteLine(_TaskName)
    End Sub

    ''' <summary>
    ''' Releases the shared marker so the scheduler and the desktop UI can start tasks after a
    ''' failure.
    ''' </summary>
    Private Sub TaskErrorEvent(ByVal _Message As String)
        mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
        System.Console.WriteLine("An error was thrown. Message: " & _Message)
    End Sub

    Private Sub TableCompletedConsole(ByVal _TableName As String, ByVal _TaskOperation As String, ByVal _RowsAdded As Integer, ByVal _RowsUpdated As Integer, _
                                ByVal _RowsDeleted As Integer)
        Dim mStringToConsole As String = "Table name: " + _TableName + " Operation: " + _TaskOperation _
            + " RowsAdded: " + _RowsAdded.ToString + " RowsUpdated: " + _RowsUpdated.ToString() + " RowsDeleted: " + _RowsDeleted.ToString
        System.Console.WriteLine(mStringToConsole)
    End Sub

    ''' <summary>
    ''' Prints progress only when the text changes, so repeated events with the same counts, such as
    ''' 5 of 10 twice, produce one line.
    ''' </summary>
    Private Sub RecordEvent_RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)

        mCounterEvent = mCounterEvent + 1
        Dim _SentMessage = "Sent: " + _CountSent.ToString + " of " + _CountTotal.ToString
        If mRecordSent <> _SentMessage Then
            mRecordSent = _SentMessage
            System.Console.WriteLine(_SentMessage)
        End If

    End Sub

    ''' <summary>
    ''' Repeated identical statuses return early without printing. Because of that early return,
    ''' _Cancel is only written from mCancel when the status text changes.
    ''' </summary>
    Private Sub StatusEvent_StatusEvent(ByVal _Status As String, ByRef _Cancel As Boolean)
        If mTaskStatus = _Status Then
            Exit Sub
        Else
            mTaskStatus = _Status
        End If

        System.Console.WriteLine(_Status)
        _Cancel = mCancel
    End Sub

    Private Sub CancelEvent_CancelEvent()
        System.Console.WriteLine("Cancelling...")
    End Sub

    ''' <summary>
    ''' Cancellation closes the connection and releases the shared marker, as completion does.
    ''' </summary>
    Private Sub TaskCancelledEvent(ByVal _Date As String)
        mCancel = False
        System.Console.WriteLine("Cancelled at: " + _Date)
        mCancel = False
        mQBInterface.CloseQBConnection()
        mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
    End Sub

    Private Sub TaskCompletedEvent(ByVal _Date As String)
        System.Console.WriteLine("Completed at: " + _Date)
        mQBInterface.CloseQBConnection()
        mSharedData.SetToIxlaTraConsoleRunningTask_ToStop()
    End Sub

    ''' <summary>
    ''' Builds the access code passed to RunTask by adding EncryptionFactor to each character code.
    ''' For example, "A" (65) becomes "a" (97).
    ''' </summary>
    Private Function EncrypterAccessCode() As String

        Dim _AccessCode As String = "ACCESS_CODE"

        Dim _AccessCodeTemp As String = ""
        For Each _Char As String In _AccessCode
            _AccessCodeTemp = _AccessCodeTemp & Chr(Asc(_Char) + EncryptionFactor)
        Next
        Return _AccessCodeTemp
    End Function


    ''' <summary>
    ''' Reads the first non-blank line of LSConsoleLEC.txt under the local application data folder
    ''' and shifts each character down by 32. The result is split on "[" into a day count and a
    ''' start date. mEvaluationRemainingDays is set only if the date plus that many days is still in
    ''' the future.
    ''' </summary>
    Private Sub ReadSplitterPositionFromComputer()
        Try
            Dim mPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Dim LocalComputerPath As String = mPath & "\IxlaTra\IxlaTraDesktop\LSConsoleLEC.txt"
            Dim StringFromLocalComputer As String = ""

            If IO.File.Exists(LocalComputerPath) Then

                ' Opens a separate reader on the same file; the loop below reads through the
                ' FileOpen handle instead.
                Dim strmR As IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(LocalComputerPath)
                Dim otherFile As Integer = FreeFile()
                Dim line As String

                FileOpen(otherFile, LocalComputerPath, Microsoft.VisualBasic.OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

                Do While Not EOF(otherFile)
                    line = LineInput(otherFile)

                    If line = "" Then
                    Else
                        StringFromLocalComputer = line
                        Exit Do
                    End If

                Loop

                FileClose(otherFile)

            End If

            ' Local copy with the same value as the module constant; it shadows that constant
            ' inside this method.
            Dim EncryptionFactor As Integer = 32

            'Get the ReadFile 
            Dim _ReadFileText As String = ""
            _ReadFileText = StringFromLocalComputer

            'Unencrypt the first file
            Dim FirstFileStringUnEncrypted As String = ""
            If _ReadFileText <> "" Then

                For Each _Char As String In _ReadFileText
                    FirstFileStringUnEncrypted = FirstFileStringUnEncrypted & Chr(Asc(_Char) - EncryptionFactor)
                Next

                'Convert to Days Remaining to string
                Dim _Split() As String = Split(FirstFileStringUnEncrypted, "[", , CompareMethod.Binary)
                Dim _DaysRemainingAsInteger As Integer = 0

                ' A zero, negative or non-numeric day count clears the value, so the full license
                ' check runs.
                If Integer.TryParse(_Split(0), _DaysRemainingAsInteger) Then
                    If _DaysRemainingAsInteger <= 0 Then

                        mEvaluationRemainingDays = ""
                        Return
                    End If
                Else
                    mEvaluationRemainingDays = ""
                    Return
                End If

                Dim _DateTime As DateTime
                If DateTime.TryParse(_Split(1), _DateTime) Then

                    _DateTime = _DateTime.AddDays(_DaysRemainingAsInteger)
                    ' For example, a count of 30 is kept as "30" only while the stored date plus
                    ' 30 days is later than now.
                    If DateTime.Compare(_DateTime, Date.Now) > 0 Then
                        mEvaluationRemainingDays = _Split(0)
                    Else
                        mEvaluationRemainingDays = ""
                        Return
                    End If
                Else
                    mEvaluationRemainingDays = ""

                End If

            Else
                'File was not found
                mEvaluationRemainingDays = ""

            End If

        Catch ex As Exception
            mlog.LogEntry(mError, ex.Message, mMyName, False)

        End Try
    End Sub

    ''' <summary>
    ''' Inverse of EncrypterAccessCode: it shifts each character down by EncryptionFactor and
    ''' compares the result with the expected code. UnEncrypterAccessCode(EncrypterAccessCode())
    ''' therefore returns True.
    ''' </summary>
    Public Function UnEncrypterAccessCode(ByVal _EncrypterAccessCode As String) As Boolean

        Dim _AccessCode As String = "ACCESS_CODE"

        Dim _AccessCodeTemp As String = ""
        For Each _Char As String In _EncrypterAccessCode
            _AccessCodeTemp = _AccessCodeTemp & Chr(Asc(_Char) - EncryptionFactor)
        Next

        If _AccessCode = _AccessCodeTemp Then
            Return True
        Else
            Return False
        End If

    End Function

End Module
