' Keeps an ordered in-memory list of Task objects, looked up by Name, and moves it to and from the
' Tasks section of an XML config file. Load rebuilds the list from /ConfigFile/Tasks/Task elements
' and skips nameless or repeated names. Save writes one Task element per list item under
' /ConfigFile/Tasks of a file that must already exist. ItemExists is the shared name lookup used
' by MoveTaskPosition and Load. Failures are caught and logged through gLog rather than thrown,
' and Save and Load also report the message through ErrorMssg.
Imports Enumerations

Public Class Tasks
    ''' <summary>
    ''' List order is meaningful: Save writes tasks in this order and MoveTaskPosition reorders it.
    ''' Load replaces the list with a new instance, and UpdateTasksList makes it the caller's own
    ''' list.
    ''' </summary>
    Public tasks As List(Of Task)

    Sub New()
        tasks = New List(Of Task)
    End Sub

    ''' <summary>
    ''' Copies the configuration fields of oldObj onto an existing newObj, so newObj must already be
    ''' constructed. A Nothing argument throws inside the Try and is only logged, which can leave
    ''' newObj partly filled.
    ''' </summary>
    Sub Clone(ByRef newObj As Task, ByVal oldObj As Task)
        Try
            newObj.Name = oldObj.Name
            newObj.CompanyFilePath = oldObj.CompanyFilePath
            newObj.DatabaseName = oldObj.DatabaseName
            newObj.Operation = oldObj.Operation
            newObj.Tables = oldObj.Tables
            newObj.AmountRecordsPerQuery = oldObj.AmountRecordsPerQuery
            newObj.DateMacro = oldObj.DateMacro
            newObj.FromDate = oldObj.FromDate
            newObj.ToDate = oldObj.ToDate
            newObj.AppendData = oldObj.AppendData
            newObj.FilterSet = oldObj.FilterSet
            newObj.SupportSubTablesPopulate = oldObj.SupportSubTablesPopulate
            newObj.BulkImport = oldObj.BulkImport
            newObj.NumberOfDayInChunk = oldObj.NumberOfDayInChunk
            newObj.StartDate = oldObj.StartDate
            newObj.StartTime = oldObj.StartTime
            newObj.StopTime = oldObj.StopTime
            newObj.RunTaskEvery = oldObj.RunTaskEvery
            newObj.RepeatRecur = oldObj.RepeatRecur
            newObj.BeginTheTaskOn = oldObj.BeginTheTaskOn
            newObj.WeeklyRun = oldObj.WeeklyRun
            newObj.DaysOfTheWeek = oldObj.DaysOfTheWeek
            newObj.NextRunDateTime = oldObj.NextRunDateTime
            newObj.StartRunDateTime = oldObj.StartRunDateTime
            ' The run history is reset so the copy starts out as never run, using the same default
            ' status text as TaskStatus. RunCompleted is still carried over from oldObj.
            newObj.TablesNotRun = New List(Of String)
            newObj.RunCompleted = oldObj.RunCompleted
            newObj.LastRunStatus = "it has't run yet"
            newObj.LastRunDateTime = ""
        Catch ex As Exception
            gLog.LogEntry(gError, "CloneTask:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    ''' <summary>
    '''  Check if item already exist
    ''' </summary>
    ''' <param name="_name"></param>
    ''' <returns></returns>
    Public Function ItemExists(ByVal _name As String) As Task
        For Each iter In tasks
            If iter.Name = _name Then
                Return iter
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' _ToPosition is an index into the list after the task has been removed. For example, with
    ''' A,B,C, moving A to 2 removes it to give B,C and then inserts it to give B,C,A. The valid
    ''' range is 0 to Count-1 of the original list. An out-of-range index raises an exception that
    ''' is only logged. An unknown name leaves the list untouched.
    ''' </summary>
    Public Sub MoveTaskPosition(ByVal _TaskName As String, ByVal _ToPosition As Integer)
        Try
            Dim pTask As Task
            pTask = ItemExists(_TaskName)
            If pTask Is Nothing Then Exit Sub
            tasks.Remove(pTask)
            tasks.Insert(_ToPosition, pTask)
        Catch ex As Exception
            gLog.LogEntry(gError, "MoveTaskPosition:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    ''' <summary>
    '''  Update Task
    ''' </summary>
    ''' <param name="_task"></param>
    Public Sub UpdateTask(ByVal _task As Task)
        Try
            ' For Each gives no position, so index is counted by hand. It stops at the first name
            ' match, so with A,B,C, updating B gives index 1.
            Dim index As Integer = 0
            Dim Found As Boolean = False
            For Each iter In tasks
                If iter.Name = _task.Name Then
                    Found = True
                    Exit For
                End If
                index += 1
            Next
            If Found = True Then
                ' Removing and inserting at the same index replaces the task in place, so its
                ' position is kept. When no name matches, nothing is added.
                tasks.RemoveAt(index)
                tasks.Insert(index, _task)
            End If
        Catch ex As Exception
            gLog.LogEntry(gError, "UpdateTask:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    Public Sub UpdateTasksList(ByVal _NewList As List(Of Task))
        ' The caller's list object becomes this collection's list, so later changes through either
        ' reference affect both.
        tasks = _NewList
    End Sub

    Public Sub UpdateCompanyPath(ByVal _oldCompanyPath As String, ByVal _newCompanyPath As String)
        Try
            ' Changes the Task objects in place, so any other holder of these same objects sees
            ' the new path. Only exact string matches on the old path are changed.
            For Each iter In tasks
                If iter.CompanyFilePath = _oldCompanyPath Then
                    iter.CompanyFilePath = _newCompanyPath
                End If
            Next
        Catch ex As Exception
            gLog.LogEntry(gError, "UpdateCompanyPath:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    ''' <summary>
    '''  Save List of tasks to file
    ''' </summary>
    ''' <param name="configFilePath">Destination file</param>
    Public Sub Save(ByVal configFilePath As String, Optional ByRef ErrorMssg As String = "")
        ' Nothing is written unless the file already exists. In that case ErrorMssg is not
        ' touched, so it keeps whatever the caller passed in. The file must contain a
        ' /ConfigFile/Tasks element. Otherwise parentNode is Nothing, the first AppendChild
        ' throws, and the error lands in ErrorMssg.
        Try
            Dim xmlDoc As New Xml.XmlDocument()
            If System.IO.File.Exists(configFilePath) Then
                xmlDoc.Load(configFilePath)
                Dim parentNode As Xml.XmlNode
                parentNode = xmlDoc.DocumentElement.SelectSingleNode("/ConfigFile/Tasks")
                For Each iter In tasks
                    Dim xmlNodeTask As Xml.XmlElement
                    Dim xmlNodeName, xmlNodeCompanyFile, xmlNodeDatabaseName, xmlNodeOperation, xmlNodeAmountRecordsPerQuery As Xml.XmlElement
                    Dim xmlNodeDateMacro, xmlNodeFromDate, xmlNodeToDate, xmlNodeAppendData, xmlNodeSupportSubTablesPopulate, xmlNodeBulkImport, xmlNodeNumberOfDayInChunk As Xml.XmlElement
                    Dim xmlNodeFilterSet, xmlNodeStartDate, xmlNodeStartTime, xmlNodeStopTime, xmlNodeRunTaskEvery, xmlNodeRepeatRecur, xmlNodeBeginTheTaskOn As Xml.XmlElement
                    Dim xmlNodeWeeklyRun, xmlNodeDaysOfTheWeek, xmlNodeNextRunDateTime, xmlNodeStartRunDateTime As Xml.XmlElement
                    ' Non-string values are turned into text implicitly. Booleans become "True" or
                    ' "False" and numbers become their digits, which is the form that CBool, CInt
                    ' and CLng in Load read back.
                    xmlNodeTask = xmlDoc.CreateElement("Task")
                    xmlNodeName = xmlDoc.CreateElement("Name")
                    xmlNodeName.InnerText = iter.Name
                    xmlNodeCompanyFile = xmlDoc.CreateElement("CompanyFile")
                    xmlNodeCompanyFile.InnerText = iter.CompanyFilePath
                    xmlNodeDatabaseName = xmlDoc.CreateElement("DatabaseName")
                    xmlNodeDatabaseName.InnerText = iter.DatabaseName
                    xmlNodeOperation = xmlDoc.CreateElement("Operation")
                    xmlNodeOperation.InnerText = iter.Operation
                    xmlNodeAmountRecordsPerQuery = xmlDoc.CreateElement("AmountRecordsPerQuery")
                    xmlNodeAmountRecordsPerQuery.InnerText = iter.AmountRecordsPerQuery
                    xmlNodeDateMacro = xmlDoc.CreateElement("DateMacro")
                    xmlNodeDateMacro.InnerText = iter.DateMacro
                    xmlNodeFromDate = xmlDoc.CreateElement("FromDate")
                    xmlNodeFromDate.InnerText = iter.FromDate
                    xmlNodeToDate = xmlDoc.CreateElement("ToDate")
                    xmlNodeToDate.InnerText = iter.ToDate
                    xmlNodeAppendData = xmlDoc.CreateElement("AppendData")
                    xmlNodeAppendData.InnerText = iter.AppendData
                    xmlNodeSupportSubTablesPopulate = xmlDoc.CreateElement("SupportSubTablesPopulate")
                    xmlNodeSupportSubTablesPopulate.InnerText = iter.SupportSubTablesPopulate
                    xmlNodeBulkImport = xmlDoc.CreateElement("BulkImport")
                    xmlNodeBulkImport.InnerText = iter.BulkImport
                    xmlNodeNumberOfDayInChunk = xmlDoc.CreateElement("NumberOfDayInChunk")
                    xmlNodeNumberOfDayInChunk.InnerText = iter.NumberOfDayInChunk
                    xmlNodeFilterSet = xmlDoc.CreateElement("FilterSet")
                    xmlNodeFilterSet.InnerText = iter.FilterSet

                    ' Schedule elements are created only when RunTaskEvery is non-zero. For a task
                    ' with RunTaskEvery 0, no schedule data is saved, and Load leaves those fields
                    ' at the Task defaults.
                    If iter.RunTaskEvery Then
                        xmlNodeStartDate = xmlDoc.CreateElement("StartDate")
                        xmlNodeStartDate.InnerText = iter.StartDate
                        xmlNodeStartTime = xmlDoc.CreateElement("StartTime")
                        xmlNodeStartTime.InnerText = iter.StartTime
                        xmlNodeStopTime = xmlDoc.CreateElement("StopTime")
                        xmlNodeStopTime.InnerText = iter.StopTime
                        xmlNodeRunTaskEvery = xmlDoc.CreateElement("RunTaskEvery")
                        xmlNodeRunTaskEvery.InnerText = iter.RunTaskEvery
                        xmlNodeRepeatRecur = xmlDoc.CreateElement("RepeatRecur")
                        xmlNodeRepeatRecur.InnerText = iter.RepeatRecur
                        xmlNodeBeginTheTaskOn = xmlDoc.CreateElement("BeginTheTaskOn")
                        xmlNodeBeginTheTaskOn.InnerText = iter.BeginTheTaskOn
                        xmlNodeWeeklyRun = xmlDoc.CreateElement("WeeklyRun")
                        xmlNodeWeeklyRun.InnerText = iter.WeeklyRun
                        xmlNodeNextRunDateTime = xmlDoc.CreateElement("NextRunDateTime")
                        xmlNodeNextRunDateTime.InnerText = iter.NextRunDateTime
                        xmlNodeStartRunDateTime = xmlDoc.CreateElement("StartRunDateTime")
                        xmlNodeStartRunDateTime.InnerText = iter.StartRunDateTime

                        ' Each day value is followed by a dot, so a list holding 1 and 3 is
                        ' written as "1.3.". An empty list gives an empty string. Load splits on
                        ' the dot and drops the empty trailing piece.
                        Dim pDays As String = ""
                        For Each pIter In iter.DaysOfTheWeek
                            pDays += pIter & "."
                        Next

                        xmlNodeDaysOfTheWeek = xmlDoc.CreateElement("DaysOfTheWeek")
                        xmlNodeDaysOfTheWeek.InnerText = pDays
                    End If

                    ' Uses the same dot-terminated format, so a table name containing a dot would
                    ' come back from Load as two names. For example, A and B are saved as "A.B.".
                    Dim pTables As String = ""
                    For Each iter2 In iter.Tables
                        pTables += iter2 & "."
                    Next

                    Dim xmlNodeTables As Xml.XmlElement
                    xmlNodeTables = xmlDoc.CreateElement("Tables")
                    xmlNodeTables.InnerText = pTables

                    Dim pTablesNotRun As String = ""
                    For Each iterNR In iter.TablesNotRun
                        pTablesNotRun += iterNR & "."
                    Next

                    Dim xmlNodeTablesNotRun As Xml.XmlElement
                    xmlNodeTablesNotRun = xmlDoc.CreateElement("TablesNotRun")
                    xmlNodeTablesNotRun.InnerText = pTablesNotRun

                    Dim xmlRunCompleted As Xml.XmlElement
                    xmlRunCompleted = xmlDoc.CreateElement("RunCompleted")
                    xmlRunCompleted.InnerText = iter.RunCompleted

                    Dim xmlLastRunStatus As Xml.XmlElement
                    xmlLastRunStatus = xmlDoc.CreateElement("LastRunStatus")
                    xmlLastRunStatus.InnerText = iter.LastRunStatus

                    Dim xmlLastRun As Xml.XmlElement
                    xmlLastRun = xmlDoc.CreateElement("LastRunDateTime")
                    xmlLastRun.InnerText = iter.LastRunDateTime


                    ' The children are appended in a fixed order. Load finds each child by element
                    ' name with SelectSingleNode, so this order does not affect reading.
                    xmlNodeTask.AppendChild(xmlNodeName)
                    xmlNodeTask.AppendChild(xmlNodeCompanyFile)
                    xmlNodeTask.AppendChild(xmlNodeDatabaseName)
                    xmlNodeTask.AppendChild(xmlNodeOperation)
                    xmlNodeTask.AppendChild(xmlNodeAmountRecordsPerQuery)
                    xmlNodeTask.AppendChild(xmlNodeTables)
                    xmlNodeTask.AppendChild(xmlNodeTablesNotRun)
                    xmlNodeTask.AppendChild(xmlRunCompleted)
                    xmlNodeTask.AppendChild(xmlLastRunStatus)
                    xmlNodeTask.AppendChild(xmlLastRun)
                    xmlNodeTask.AppendChild(xmlNodeDateMacro)
                    xmlNodeTask.AppendChild(xmlNodeFromDate)
                    xmlNodeTask.AppendChild(xmlNodeToDate)
                    xmlNodeTask.AppendChild(xmlNodeAppendData)
                    xmlNodeTask.AppendChild(xmlNodeSupportSubTablesPopulate)
                    xmlNodeTask.AppendChild(xmlNodeBulkImport)
                    xmlNodeTask.AppendChild(xmlNodeNumberOfDayInChunk)
                    xmlNodeTask.AppendChild(xmlNodeFilterSet)

                    ' Uses the same condition as at creation, so the schedule variables are always
                    ' assigned before use here. RunTaskEvery is appended twice, but AppendChild
                    ' moves a node that is already in the tree, so it ends up once, after
                    ' StopTime.
                    If iter.RunTaskEvery Then
                        xmlNodeTask.AppendChild(xmlNodeStartDate)
                        xmlNodeTask.AppendChild(xmlNodeStartRunDateTime)
                        xmlNodeTask.AppendChild(xmlNodeNextRunDateTime)
                        xmlNodeTask.AppendChild(xmlNodeStartTime)
                        xmlNodeTask.AppendChild(xmlNodeRunTaskEvery)
                        xmlNodeTask.AppendChild(xmlNodeStopTime)
                        xmlNodeTask.AppendChild(xmlNodeRunTaskEvery)
                        xmlNodeTask.AppendChild(xmlNodeRepeatRecur)
                        xmlNodeTask.AppendChild(xmlNodeBeginTheTaskOn)
                        xmlNodeTask.AppendChild(xmlNodeWeeklyRun)
                        xmlNodeTask.AppendChild(xmlNodeDaysOfTheWeek)
                    End If


                    ' New Task elements are added after any already under the node, and existing
                    ' ones are not removed. Saving tasks the file already holds therefore repeats
                    ' them. Load then keeps the first copy and sets _DuplicateRecords.
                    parentNode.AppendChild(xmlNodeTask)
                Next
                ' The file is written only after every task has been appended. An exception
                ' anywhere earlier leaves the file on disk unchanged.
                xmlDoc.Save(configFilePath)
                ErrorMssg = ""
            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Save:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list only when the file exists; otherwise the current list stays and ErrorMssg
    ''' is still cleared. _DuplicateRecords is only ever set to True, never reset, so callers should
    ''' pass it in as False. If a conversion throws partway, the list holds only the tasks read
    ''' before the failing one.
    ''' </summary>
    Public Sub Load(ByVal configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False, Optional ByRef ErrorMssg As String = "")
        Try
            If System.IO.File.Exists(configFilePath) Then
                Dim xmlDoc As New Xml.XmlDocument()
                xmlDoc.Load(configFilePath)
                Dim Nodes As Xml.XmlNodeList
                Nodes = xmlDoc.DocumentElement.SelectNodes("/ConfigFile/Tasks/Task")
                ' Resetting the list before the loop means the repeat check below compares only
                ' against tasks read from this file.
                tasks = New List(Of Task)
                For Each node As Xml.XmlNode In Nodes
                    Dim pTask As New Task
                    ' Name is required. Elements with a missing or empty Name are skipped without
                    ' any report.
                    If node.SelectSingleNode("Name") IsNot Nothing Then
                        pTask.Name = node.SelectSingleNode("Name").InnerText
                    Else
                        Continue For
                    End If

                    If pTask.Name = "" Then Continue For

                    ' When names repeat, the first occurrence wins, later ones are dropped, and
                    ' the caller is told through _DuplicateRecords.
                    If Not IsNothing(ItemExists(pTask.Name)) Then
                        _DuplicateRecords = True
                        Continue For
                    End If

                    If node.SelectSingleNode("CompanyFile") IsNot Nothing Then pTask.CompanyFilePath = node.SelectSingleNode("CompanyFile").InnerText

                    If node.SelectSingleNode("DatabaseName") IsNot Nothing Then pTask.DatabaseName = node.SelectSingleNode("DatabaseName").InnerText

                    ' CInt, CBool and CLng throw on text they cannot convert. That aborts the rest
                    ' of the load and the message goes to ErrorMssg. A missing element leaves the
                    ' Task default in place.
                    If node.SelectSingleNode("Operation") IsNot Nothing Then pTask.Operation = CInt(node.SelectSingleNode("Operation").InnerText)

                    If node.SelectSingleNode("AmountRecordsPerQuery") IsNot Nothing Then pTask.AmountRecordsPerQuery = CInt(node.SelectSingleNode("AmountRecordsPerQuery").InnerText)

                    If node.SelectSingleNode("DateMacro") IsNot Nothing Then pTask.DateMacro = CInt(node.SelectSingleNode("DateMacro").InnerText)

                    If node.SelectSingleNode("FromDate") IsNot Nothing Then pTask.FromDate = node.SelectSingleNode("FromDate").InnerText

                    If node.SelectSingleNode("ToDate") IsNot Nothing Then pTask.ToDate = node.SelectSingleNode("ToDate").InnerText

                    If node.SelectSingleNode("AppendData") IsNot Nothing Then pTask.AppendData = CBool(node.SelectSingleNode("AppendData").InnerText)

                    If node.SelectSingleNode("SupportSubTablesPopulate") IsNot Nothing Then pTask.SupportSubTablesPopulate = CBool(node.SelectSingleNode("SupportSubTablesPopulate").InnerText)

                    If node.SelectSingleNode("BulkImport") IsNot Nothing Then pTask.BulkImport = CBool(node.SelectSingleNode("BulkImport").InnerText)

                    If node.SelectSingleNode("NumberOfDayInChunk") IsNot Nothing Then pTask.NumberOfDayInChunk = CLng(node.SelectSingleNode("NumberOfDayInChunk").InnerText)

                    If node.SelectSingleNode("FilterSet") IsNot Nothing Then pTask.FilterSet = CBool(node.SelectSingleNode("FilterSet").InnerText)

                    ' For Edit, Delete and Void operations, the date filter is forced off whatever
                    ' the file says. DateMacro becomes All, both dates are cleared and FilterSet
                    ' is set to False. This runs after those four fields are read so that it
                    ' overrides them.
                    If pTask.Operation = TaskOperation.Edit Or pTask.Operation = TaskOperation.Delete Or pTask.Operation = TaskOperation.Void Then
                        pTask.DateMacro = qbDateMacro.All
                        pTask.FromDate = ""
                        pTask.ToDate = ""
                        pTask.FilterSet = False
                    End If

                    ' Schedule elements are optional, matching Save, which writes them only for
                    ' tasks with a non-zero RunTaskEvery.
                    If node.SelectSingleNode("StartDate") IsNot Nothing Then pTask.StartDate = node.SelectSingleNode("StartDate").InnerText

                    If node.SelectSingleNode("NextRunDateTime") IsNot Nothing Then pTask.NextRunDateTime = node.SelectSingleNode("NextRunDateTime").InnerText

                    If node.SelectSingleNode("StartRunDateTime") IsNot Nothing Then pTask.StartRunDateTime = node.SelectSingleNode("StartRunDateTime").InnerText

                    If node.SelectSingleNode("StartTime") IsNot Nothing Then pTask.StartTime = node.SelectSingleNode("StartTime").InnerText

                    If node.SelectSingleNode("StopTime") IsNot Nothing Then pTask.StopTime = node.SelectSingleNode("StopTime").InnerText

                    If node.SelectSingleNode("RunTaskEvery") IsNot Nothing Then pTask.RunTaskEvery = CInt(node.SelectSingleNode("RunTaskEvery").InnerText)

                    If node.SelectSingleNode("RepeatRecur") IsNot Nothing Then pTask.RepeatRecur = CLng(node.SelectSingleNode("RepeatRecur").InnerText)

                    If node.SelectSingleNode("BeginTheTaskOn") IsNot Nothing Then pTask.BeginTheTaskOn = CInt(node.SelectSingleNode("BeginTheTaskOn").InnerText)

                    If node.SelectSingleNode("WeeklyRun") IsNot Nothing Then pTask.WeeklyRun = CBool(node.SelectSingleNode("WeeklyRun").InnerText)

                    ' "1.3." splits into "1", "3" and "", and the empty piece is skipped to give
                    ' days 1 and 3. A non-numeric piece makes CInt throw.
                    If node.SelectSingleNode("DaysOfTheWeek") IsNot Nothing Then
                        Dim pDays As String = node.SelectSingleNode("DaysOfTheWeek").InnerText
                        Dim days As String() = Split(pDays, ".")
                        Dim pDaysOfWeek As New List(Of DaysOfTheWeek)
                        For Each iter In days
                            If iter <> "" Then
                                pDaysOfWeek.Add(CInt(iter))
                            End If
                        Next
                        pTask.DaysOfTheWeek = pDaysOfWeek
                    End If

                    If node.SelectSingleNode("RunCompleted") IsNot Nothing Then pTask.RunCompleted = CBool(node.SelectSingleNode("RunCompleted").InnerText)

                    If node.SelectSingleNode("LastRunDateTime") IsNot Nothing Then pTask.LastRunDateTime = node.SelectSingleNode("LastRunDateTime").InnerText

                    If node.SelectSingleNode("LastRunStatus") IsNot Nothing Then pTask.LastRunStatus = node.SelectSingleNode("LastRunStatus").InnerText

                    ' Empty pieces are skipped and repeats are dropped, keeping first-seen order,
                    ' so "A.B.A." gives A,B. If the element is missing, Tables keeps its Task
                    ' default.
                    If node.SelectSingleNode("Tables") IsNot Nothing Then
                        Dim pTables As String = node.SelectSingleNode("Tables").InnerText
                        Dim tables As String() = Split(pTables, ".")
                        Dim pTableList As New List(Of String)
                        For Each iter In tables
                            If iter <> "" Then
                                If pTableList.Contains(iter) = False Then
                                    pTableList.Add(iter)
                                End If
                            End If
                        Next
                        pTask.Tables = pTableList
                    End If

                    ' Uses the same split and repeat removal as Tables. Unlike Tables, a missing
                    ' element sets an explicit empty list, so TablesNotRun is always a usable list
                    ' after Load.
                    If node.SelectSingleNode("TablesNotRun") IsNot Nothing Then
                        Dim pTables As String = node.SelectSingleNode("TablesNotRun").InnerText
                        Dim tables As String() = Split(pTables, ".")
                        Dim pTableList As New List(Of String)
                        For Each iter In tables
                            If iter <> "" And iter <> "." Then
                                If pTableList.Contains(iter) = False Then
                                    pTableList.Add(iter)
                                End If
                            End If
                        Next
                        pTask.TablesNotRun = pTableList
                    Else
                        pTask.TablesNotRun = New List(Of String)
                    End If

                    ' Tasks are added in file order, and only those that passed the name and
                    ' repeat checks.
                    tasks.Add(pTask)
                Next
            End If
            ' This is also reached when the file is missing, so an empty ErrorMssg alone does not
            ' show that anything was loaded.
            ErrorMssg = ""
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Load:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

End Class
