' Runs a report task end to end: it finds the report by the task's display name, connects to
' QuickBooks, opens the database and lets the report populate its table. It then records history,
' sends notifications and the error list, closes both connections and raises a completion, cancel
' or error event. PopulateReport has three exits: a success return, the BackPath label for a user
' cancel, and the ErrorPath label for failures. Connecting can run on a worker thread next to a
' second thread that waits two minutes, and both are joined before gConnected is read. Globals
' such as gCancel, gErrorList, gRecordSent and AccessCodeRet carry state between these steps.
Imports QBFC13Lib
Imports Enumerations
Imports System.Collections.Generic

Partial Public Class QBInterface

    ''' <summary>
    ''' Takes the display name used to find the report and the QuickBooks access code, and reports
    ''' its outcome only through events, status updates, logs, email and the history table.
    ''' </summary>
    Private Sub PopulateReport(ByVal _taskName As String,
                               ByVal _AccessCode As String)

        ' The Catch repeats the ErrorPath cleanup but reports ex.Message instead of
        ' gStatusMessage.
        Try


            RaiseEvent TaskStartEvent(_taskName)

            glog.LogEntry(gInfo, "Starting task: " + _taskName + ". Sending report to the database from QuickBooks.", gMyName, gCreateSDKCoreLogFileOnEachTaskRun)
            RaiseEvent StatusEvent_StatusEvent("Starting task: " + _taskName + ".", gCancel)

            ' Fresh collections each run, so columns and reports from an earlier task are not
            ' reused.
            gReportColumns = New List(Of String)
            gReports = New Reports
            gReports.Load(False, "")
            gReportToRun = New Report
            ' The lookup replaces the Report just created, and it is Nothing when no report has
            ' this display name.
            gReportToRun = gReports.GetReportToRunByDisplayName(_taskName)

            ' With no report, control falls through to ErrorPath, which reports this message and
            ' closes connections that were never opened.
            If IsNothing(gReportToRun) Then
                gStatusMessage = "There is not Report to run"

            Else
                'we change the connect to quickbooks because it is crashing if it is done from a different thread
                glog.LogEntry(gInfo, "Connecting to QuickBooks.", gMyName)
                RaiseEvent StatusEvent_StatusEvent("Connecting to QuickBooks.", gCancel)
                ' A thread started with AddressOf on a parameterless Sub cannot take arguments, so
                ' the access code reaches ConnectToQuickBooks through this field.
                AccessCodeRet = _AccessCode
                ' Chooses between connecting on a worker thread under a fixed wait and connecting
                ' directly on this thread.
                If gSetWaitingToConnectToQuickBooksThread Then
                    Dim thConnectToQuickBooks As Threading.Thread
                    thConnectToQuickBooks = New Threading.Thread(AddressOf ConnectToQuickBooks)
                    thConnectToQuickBooks.Start()

                    ' The wait thread always spins the full two minutes, so in this mode the task
                    ' pauses at least that long even when the connection succeeds quickly.
                    WaitingToConnectToQuickBooksThread = New Threading.Thread(AddressOf WaitingToConnectToQuickBooks)
                    WaitingToConnectToQuickBooksThread.Start()

                    ' Both the two-minute wait thread and the connect thread are joined, so
                    ' gConnected is checked only after the connect attempt has finished.
                    WaitingToConnectToQuickBooksThread.Join()
                    thConnectToQuickBooks.Join()

                    ' The threaded path learns the outcome only from gConnected, because
                    ' ConnectToQuickBooks discards the result of ConnectToQB.
                    If Not gConnected Then
                        gConnectionErrorMessage = "Error connecting to QuickBooks."
                        glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName)
                        gStatusMessage = gConnectionErrorMessage
                        GoTo ErrorPath
                    End If
                Else
                    ' The direct path uses ConnectToQB's Boolean result and also records the
                    ' failure through NewError, which the threaded path does not.
                    If Not ConnectToQB(_AccessCode, gTask.CompanyFilePath) Then
                        glog.LogEntry(gError, "Error connecting to QuickBooks. " & gConnectionErrorMessage, gMyName)
                        gStatusMessage = gConnectionErrorMessage
                        NewError(_taskName, "Method: PopulateReport", gStatusMessage)
                        GoTo ErrorPath
                    End If
                End If
                glog.LogEntry(gInfo, "Connected To QuickBooks.", gMyName)
                RaiseEvent StatusEvent_StatusEvent("Connected To QuickBooks.", gCancel)

                'When a report task is run, but higher tasks are done, gRecordsSent is not equal to 0 because the process did not
                'was reset to zero.


                gRecordSent = 0
                gTraceFileCount = 0
                ' If the database does not open, this block is skipped and control falls through
                ' to ErrorPath with gStatusMessage unchanged.
                If OpenDatabaseConnection() Then

                    RaiseEvent TableEvent(gReportToRun.DatabaseTableName)
                    gCurrentTableNameDB = gReportToRun.DatabaseTableName

                    gTaskStartTime = Date.Now

                    ' A history row is written before populating, with zero counts, an empty
                    ' status and the start time in both time slots. The success branch later
                    ' rewrites it with the record count and end time.
                    UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), 0, 0, 0, "", gTaskStartTime.ToString, "", gTaskStartTime.ToString)

                    ' Populate's result and gCancel together pick the path. False without a cancel
                    ' goes to ErrorPath, any cancel goes to BackPath, and True without a cancel is
                    ' success. For example, with False and gCancel True, Not gCancel is False, so
                    ' the Else sends control to BackPath.
                    gTaskOperationResponse = gReportToRun.Populate
                    gTaskEndTime = Date.Now

                    ' Populate also returns False when it stops for a cancel, which goes on to BackPath.
                    If Not gTaskOperationResponse And Not gCancel Then

                        GoTo ErrorPath
                    Else

                        ' Cancellation is only looked at after Populate returns.
                        If gCancel Then ' 20110422
                            ' cancelled during index retrieval or collection, No more processing
                            GoTo BackPath

                        Else

                            Dim OKText As String = ""
                            ' Any entry in gErrorList marks the run as completed with errors, but
                            ' it still follows the success path.
                            If gErrorList.Count > 0 Then
                                StatusUpdate("Completed with errors. Check the error table, please!")
                                OKText = "Completed with errors. Check the error table"
                            Else
                                StatusUpdate("Completed")
                                OKText = "Completed"
                            End If

                            UpdateHistoryTable_ByTaskName(gTask.Name, gEnum.GetQBEnumByEnumType(EnumType.TaskOperation).GetEnumDescriptionByCode(gTask.Operation), gRecordSent, 0, 0, OKText, gTaskStartTime.ToString, gTaskEndTime.ToString, gTaskEndTime.ToString)

                            ' The flags here are True, False with an empty message, against False,
                            ' True and a message on the cancel and error paths.
                            SendEmailNotification(True, False, "", gTaskReportList)

                            SendErrorListToDatabase()

                            CloseQBConnection()
                            CloseDatabaseConnection()

                            'TaskCompleted is using to return a value to the LSCOnsoleController, that is running this task
                            Dim _text As String = ""
                            ' The event text differs from the history status: it adds the time and
                            ' points to the error table and log file.
                            If gErrorList.Count > 0 Then
                                _text = "Completed with errors at: " & DateTime.Now.ToString & ". Check the error_table/SDKCore.txt, please!"

                            Else
                                _text = "Completed at: " & DateTime.Now.ToString
                            End If

                            RaiseEvent TaskCompletedEvent(_text)


                            ' Leaving here keeps the success path out of the BackPath and
                            ' ErrorPath code below.
                            Exit Sub 'SUCCESS

                        End If

                    End If

' Reached only by the GoTo on cancel, because the success branch exits above and failures jump
' past it.
BackPath:
                    SendErrorListToDatabase() 'no need to put a confirmation, because it self verify if is something to send. 20110422
                    StatusUpdate("Cancelled")
                    glog.LogEntry(gInfo, "Task: " + _taskName + " cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gMyName)
                    SendEmailNotification(False, True, "Cancelled by user: " & Environment.UserName & " at: " & Date.Now.ToString, gTaskReportList)
                    ' gCancel is a shared flag, so it is cleared to keep a later task from
                    ' starting out cancelled.
                    gCancel = False
                    CloseQBConnection()
                    CloseDatabaseConnection()

                    RaiseEvent TaskCancelledEvent(DateTime.Now.ToString)
                    ' Without this exit, a cancel would fall through into the error handling at
                    ' ErrorPath.
                    Exit Sub 'CANCELLED

                End If
            End If
' Reached by GoTo on a connection or Populate failure, and by falling through when no report is
' found or the database does not open.
ErrorPath:
            SendErrorListToDatabase()
            StatusUpdate("Error")
            glog.LogEntry(gError, gStatusMessage & ". Method: PopulateReport", gMyName)
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & gStatusMessage, gTaskReportList)
            CloseQBConnection()
            CloseDatabaseConnection()
            ' The task name and message are joined with no separator. For example, task "Sales"
            ' with "Error connecting to QuickBooks." gives "Error running task: SalesError
            ' connecting to QuickBooks."
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & gStatusMessage)
            Exit Sub 'ERROR

        Catch ex As Exception
            SendErrorListToDatabase()
            StatusUpdate("Error")
            glog.LogEntry(gError, ex.Message & ". Method: PopulateReport", gMyName)
            SendEmailNotification(False, True, "Error running task: " & _taskName & ". " & ex.Message, gTaskReportList)
            CloseQBConnection()
            CloseDatabaseConnection()
            RaiseEvent TaskErrorEvent("Error running task: " & _taskName & ex.Message)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' On an exception this only logs it; PopulateReport reports the error and cleans up
    ''' through its gConnected check after the wait.
    ''' </summary>
    Private Sub ConnectToQuickBooks()
        Try
            ' Reads the access code from AccessCodeRet, so PopulateReport must set that field
            ' before starting this thread.
            ConnectToQB(AccessCodeRet, gTask.CompanyFilePath)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: ConnectToQuickBooks", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Spins on DateTime.Now until two minutes past its start and never checks gConnected or
    ''' gCancel. Started at 10:00:00, it returns on the first check at or after 10:02:00.
    ''' </summary>
    Private Sub WaitingToConnectToQuickBooks()
        Try
            Dim waitStart As Date = DateTime.Now
            Dim waitEnd As Date = waitStart.AddMinutes(2) 'minutes
            Dim condition As Boolean = False
            While condition = False
                If DateTime.Now >= waitEnd Then
                    condition = True
                Else
                    condition = False
                End If
            End While
            Exit Sub
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: WaitingToConnectToQuickBooks", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Spins until gLSConfig.KillQuickBooksTaskTimeout minutes have passed, whether or not the task
    ''' has finished. It then reports a cancel, closes both connections, kills QuickBooks and ends
    ''' the console or configuration processes chosen by gRunByConsole. A timeout of 30 started at
    ''' 10:00 acts at 10:30.
    ''' </summary>
    Private Sub KillQuickBooksTaskFunction()
        Try
            Dim timeoutStart As Date = DateTime.Now
            Dim timeoutEnd As Date = timeoutStart.AddMinutes(gLSConfig.KillQuickBooksTaskTimeout) 'minutes
            Dim condition As Boolean = False
            While condition = False
                If DateTime.Now >= timeoutEnd Then
                    condition = True
                Else
                    condition = False
                End If
            End While
            StatusUpdate("Cancelled by IxlaTra")
            SendEmailNotification(False, True, "Cancelled by IxlaTra: " & Environment.UserName & " at: " & Date.Now.ToString & ". The task was cancelled by IxlaTra because it was taking more time that set as timeout on the Settings", gTaskReportList)

            glog.LogEntry(gError, "Task: " + gTask.Name + " cancelled by IxlaTra: " & Environment.UserName & " at: " & Date.Now.ToString & ". The task was cancelled by IxlaTra because it was taking more time that set as timeout on the Settings", gMyName)
            gCancel = False
            CloseQBConnection()
            CloseDatabaseConnection()
            KillQuickBooks()
            'for the scheduler if it was the console that call the QB interface task, then we kill the Console
            If gRunByConsole Then
                ' GetProcessesByName returns an empty array when nothing matches, so the loop then
                ' runs zero times.
                Dim _lsconsoleprocess() As Process = Process.GetProcessesByName("LSConsole")
                For _processConsole As Integer = 0 To _lsconsoleprocess.Length - 1
                    _lsconsoleprocess(_processConsole).Kill()
                Next _processConsole
            Else 'case running by the IxlaTraConfig
                Dim _lsconsoleprocess() As Process = Process.GetProcessesByName("LSConfig")
                For _processConsole As Integer = 0 To _lsconsoleprocess.Length - 1
                    _lsconsoleprocess(_processConsole).Kill()
                Next _processConsole
            End If

            Exit Sub
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: KillQuickBooksTaskFunction", gMyName)
        End Try
    End Sub
End Class
