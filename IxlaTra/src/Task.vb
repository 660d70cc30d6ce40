Imports Enumerations

''' <summary>
''' One task of the config: which company file and database it joins, the operation, the tables,
''' the date filter and the schedule. Tasks.Save/Load persist every field under
''' /ConfigFile/Tasks/Task; the values below are what a new task starts with.
''' </summary>
Public Class Task
    Public Name As String = ""
    Public CompanyFilePath As String = ""
    Public DatabaseName As String = ""
    Public Operation As TaskOperation = TaskOperation.Populate
    ' Display names of the tables (QBTable.Name), e.g. "Customer", "Item Inventory".
    Public Tables As New List(Of String)
    Public TablesNotRun As New List(Of String)
    Public AmountRecordsPerQuery As Integer = 100
    Public DateMacro As qbDateMacro = qbDateMacro.All
    Public FromDate As String = ""
    Public ToDate As String = ""
    Public AppendData As Boolean = False
    Public FilterSet As Boolean = False
    Public SupportSubTablesPopulate As Boolean = True
    Public BulkImport As Boolean = False
    Public NumberOfDayInChunk As Long = 0

    ' Schedule. RunTaskEvery: 0 not scheduled, 1 minutes, 2 hours, 3 daily (list RunTaskEvery);
    ' RepeatRecur is the count of those units between runs. BeginTheTaskOn: 1 on schedule,
    ' 2 at startup then on schedule (list BeginTheTask). StartTime/StopTime are "h:mm AM/PM".
    Public StartDate As String = ""
    Public StartTime As String = ""
    Public StopTime As String = ""
    Public RunTaskEvery As Integer = 0
    Public RepeatRecur As Long = 1
    Public BeginTheTaskOn As Integer = 1
    Public WeeklyRun As Boolean = False
    Public DaysOfTheWeek As New List(Of Enumerations.DaysOfTheWeek)
    Public NextRunDateTime As String = ""
    Public StartRunDateTime As String = ""

    Public RunCompleted As Boolean = False
    Public LastRunStatus As String = "it has't run yet"
    Public LastRunDateTime As String = ""

    ''' <summary>
    ''' Sets NextRunDateTime (current culture text, like LastRunDateTime) to the first run time
    ''' after now. Runs start on StartDate (today when empty) at StartTime. Minutes and Hours
    ''' repeat every RepeatRecur units from StartTime until StopTime (end of day when empty) on
    ''' each day; Daily runs at StartTime every RepeatRecur days from StartDate. With WeeklyRun
    ''' only the days in DaysOfTheWeek (1 Sunday .. 7 Saturday) are used. A task that is not
    ''' scheduled keeps its value. BeginTheTaskOn only matters when the scheduler starts.
    ''' </summary>
    Public Sub CalculateNextTimeRun()
        Try
            If RunTaskEvery = 0 Then Exit Sub

            Dim nowTime As Date = Date.Now
            Dim startHour, startMinutes As Integer
            TimeSplitter(StartTime, startHour, startMinutes)
            Dim startOfDay As TimeSpan = New TimeSpan(startHour, startMinutes, 0)
            Dim endOfDay As TimeSpan = New TimeSpan(23, 59, 59)
            If StopTime <> "" Then
                Dim stopHour, stopMinutes As Integer
                TimeSplitter(StopTime, stopHour, stopMinutes)
                If New TimeSpan(stopHour, stopMinutes, 0) >= startOfDay Then endOfDay = New TimeSpan(stopHour, stopMinutes, 0)
            End If

            Dim firstDay As Date = nowTime.Date
            If StartDate <> "" AndAlso IsDate(StartDate) Then firstDay = CDate(StartDate).Date

            Dim interval As Long = RepeatRecur
            If interval < 1 Then interval = 1
            Dim stepMinutes As Long = interval
            If RunTaskEvery = 2 Then stepMinutes = interval * 60

            Dim day As Date = firstDay
            If day < nowTime.Date Then day = nowTime.Date
            ' Up to two years of days are searched for the next run.
            For i As Integer = 0 To 732
                Dim candidate As Date = Nothing
                If WeeklyRun AndAlso DaysOfTheWeek.Count > 0 AndAlso Not DaysOfTheWeek.Contains(CInt(day.DayOfWeek) + 1) Then
                    ' not a run day
                ElseIf RunTaskEvery = 3 Then
                    If WeeklyRun OrElse (day - firstDay).Days Mod interval = 0 Then candidate = day.Add(startOfDay)
                    If candidate <= nowTime Then candidate = Nothing
                Else
                    candidate = day.Add(startOfDay)
                    If candidate <= nowTime Then
                        Dim steps As Long = CLng(Math.Floor((nowTime - candidate).TotalMinutes / stepMinutes)) + 1
                        candidate = candidate.AddMinutes(steps * stepMinutes)
                    End If
                    If candidate > day.Add(endOfDay) Then candidate = Nothing
                End If
                If candidate <> Nothing Then
                    NextRunDateTime = candidate.ToString
                    Exit Sub
                End If
                day = day.AddDays(1)
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "CalculateNextTimeRun:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
End Class
