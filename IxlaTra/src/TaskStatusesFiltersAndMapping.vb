' Keeps task run-status records and named mapping filters in public lists, and saves each
' collection to its own XML file under appDataPath. The Mapping class only holds fields and is not
' saved here. Load replaces a class's list with the entries read from its file, and Save writes
' the current list back, so callers load, look up or change entries, then save. Both Save methods
' write an empty skeleton with XmlWriter, reload it as an XmlDocument, append one element per list
' item and save again. List-valued fields are flattened into one delimited text element and split
' again on load, and failures are logged through gLog rather than raised.
Imports System.Xml
Imports Enumerations

Public Class TaskStatuses

    ''' <summary>
    ''' ItemExists searches this list, UpdateTaskStatuses edits it and Save writes it in order. Load
    ''' swaps in a new list object, so a reference taken before Load does not see the loaded
    ''' entries.
    ''' </summary>
    Public taskStatus As List(Of TaskStatus) = New List(Of TaskStatus)


    ''' <summary>
    ''' Linear search that returns the first entry whose TaskName equals the argument. It returns
    ''' Nothing when no entry matches, or when the loop throws, in which case the error is logged
    ''' rather than raised.
    ''' </summary>
    Public Function ItemExists(ByVal _taskName As String) As TaskStatus

        Try
            For Each _taskStatus As TaskStatus In taskStatus
                If _taskStatus.TaskName = _taskName Then Return _taskStatus
            Next
            Return Nothing
        Catch ex As Exception
            gLog.LogEntry(gError, "ItemExists:" & ex.Message, "IxlaTraDLL", False)
            Return Nothing
        End Try
    End Function

 
    Public Sub UpdateTaskStatuses(ByVal _taskStatus As TaskStatus)

        Try

            ' cnt counts the entries before the match, so it ends as the match's index; for a list
            ' [A, B, C] and an update named B, it stops at 1.
            Dim cnt As Integer = 0
            Dim found As Boolean = False
            For Each item As TaskStatus In taskStatus
                If item.TaskName = _taskStatus.TaskName Then
                    found = True
                    Exit For
                End If
                cnt += 1
            Next

            If found Then
                ' Removing and inserting at the same index swaps in the new object while keeping
                ' its position, so Save writes entries in an unchanged order. With no match, the
                ' new status goes at the end.
                taskStatus.RemoveAt(cnt)
                taskStatus.Insert(cnt, _taskStatus)
            Else
                taskStatus.Add(_taskStatus)

            End If

        Catch ex As Exception
            gLog.LogEntry(gError, "UpdateTaskStatuses:" & ex.Message, "IxlaTraDLL", False)

        End Try

    End Sub

    ''' <summary>
    ''' Writes each entry, in list order, as a TaskStatus element with six child elements; the
    ''' in-memory list is not modified.
    ''' </summary>
    Public Sub Save()

        Try
            ' Load reads this same path; the temporary file sits beside it with ".tmp" appended.
            Dim _targetFileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop" & "\LSTaskStatuses.xml"
            Dim _fileName As String = _targetFileName & ".tmp"
            Dim writer_settings As XmlWriterSettings = New XmlWriterSettings()
            writer_settings.Indent = True

            If IO.Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop") = False Then
                IO.Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop")
            End If

            ' The new file is written under a temporary name and replaces the old one only when
            ' complete. If a step throws, the error is only logged and the earlier file remains.
            If IO.File.Exists(_fileName) Then IO.File.Delete(_fileName)

            ' Create the writer.
            Dim wrtr As XmlWriter = XmlWriter.Create(_fileName, writer_settings)

            ' Only the empty root and TaskStatuses container are written here. The file is then
            ' reopened as an XmlDocument so entries can be added as DOM nodes.
            wrtr.WriteStartDocument()

            ' Write the root node.
            wrtr.WriteStartElement("LSTaskStatuses")
            ' Write TaskStatuses node
            wrtr.WriteStartElement("TaskStatuses")

            wrtr.WriteEndElement()
            wrtr.WriteEndElement()

            wrtr.WriteEndDocument()
            wrtr.Close()

            Dim _xmlDoc As New XmlDocument

            If IO.File.Exists(_fileName) Then

                _xmlDoc.Load(_fileName)
                Dim nodeTaskStatuses As XmlNode
                ' Absolute XPath to the container written above; renaming either element in the
                ' writer calls means changing this path and the one in Load.
                nodeTaskStatuses = _xmlDoc.DocumentElement.SelectSingleNode("/LSTaskStatuses/TaskStatuses")

                For Each _taskStatus As TaskStatus In taskStatus
                    Dim nodeTaskStatus As XmlElement = _xmlDoc.CreateElement("TaskStatus")

                    Dim nodeTaskName As XmlElement = _xmlDoc.CreateElement("TaskName")
                    nodeTaskName.InnerText = _taskStatus.TaskName
                    Dim nodeLastRun As XmlElement = _xmlDoc.CreateElement("LastRun")
                    nodeLastRun.InnerText = _taskStatus.LastRun
                    Dim nodeLastRunStatus As XmlElement = _xmlDoc.CreateElement("LastRunStatus")
                    nodeLastRunStatus.InnerText = _taskStatus.LastRunStatus
                    Dim nodeNextRun As XmlElement = _xmlDoc.CreateElement("NextRun")
                    nodeNextRun.InnerText = _taskStatus.NextRun
                    Dim nodeRunCompleted As XmlElement = _xmlDoc.CreateElement("RunCompleted")
                    nodeRunCompleted.InnerText = _taskStatus.RunCompleted

                    ' Each table name is followed by ".", so {"T1","T2"} is stored as "T1.T2." and
                    ' an empty list as "". Load splits on "." and drops empty pieces, giving back
                    ' {"T1","T2"} or an empty list.
                    Dim _str As String = ""
                    For Each item As String In _taskStatus.TablesNotRun
                        _str = _str & item & "."
                    Next
                    Dim nodeTablesNotRun As XmlElement = _xmlDoc.CreateElement("TablesNotRun")
                    nodeTablesNotRun.InnerText = _str

                    nodeTaskStatus.AppendChild(nodeTaskName)
                    nodeTaskStatus.AppendChild(nodeLastRun)
                    nodeTaskStatus.AppendChild(nodeLastRunStatus)
                    nodeTaskStatus.AppendChild(nodeNextRun)
                    nodeTaskStatus.AppendChild(nodeRunCompleted)
                    nodeTaskStatus.AppendChild(nodeTablesNotRun)

                    nodeTaskStatuses.AppendChild(nodeTaskStatus)


                Next
                _xmlDoc.Save(_fileName)
                If IO.File.Exists(_targetFileName) Then
                    ' File.Replace with no backup name overwrites the existing target with the
                    ' temporary file. Move is used on the first save, when no target exists yet.
                    IO.File.Replace(_fileName, _targetFileName, Nothing)
                Else
                    IO.File.Move(_fileName, _targetFileName)
                End If

            End If
        Catch ex As Exception
            gLog.LogEntry(gError, "Save:" & ex.Message, "IxlaTraDLL", False)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the file written by Save; when the file does not exist, nothing
    ''' changes and the current entries stay.
    ''' </summary>
    Public Sub Load()

        Try
            Dim _fileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop" & "\LSTaskStatuses.xml"
            If IO.File.Exists(_fileName) Then

                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(_fileName)

                Dim nodeSelectedEntity As XmlNodeList
                nodeSelectedEntity = xmlDoc.DocumentElement.SelectNodes("/LSTaskStatuses/TaskStatuses/TaskStatus")

                ' The new list is created before the loop, so if a node throws partway, the list
                ' keeps only the entries read before it, and the error is logged.
                taskStatus = New List(Of TaskStatus)

                For Each node As XmlNode In nodeSelectedEntity

                    Dim _taskStatus As New TaskStatus
                    If (node.SelectSingleNode("TaskName") IsNot Nothing) Then _taskStatus.TaskName = node.SelectSingleNode("TaskName").InnerText
                    ' Entries with a missing or empty TaskName are skipped, since ItemExists and
                    ' UpdateTaskStatuses key on that name.
                    If _taskStatus.TaskName = "" Then Continue For
                    If (node.SelectSingleNode("LastRun") IsNot Nothing) Then _taskStatus.LastRun = node.SelectSingleNode("LastRun").InnerText
                    If (node.SelectSingleNode("LastRunStatus") IsNot Nothing) Then _taskStatus.LastRunStatus = node.SelectSingleNode("LastRunStatus").InnerText
                    If (node.SelectSingleNode("NextRun") IsNot Nothing) Then _taskStatus.NextRun = node.SelectSingleNode("NextRun").InnerText
                    If (node.SelectSingleNode("RunCompleted") IsNot Nothing) Then _taskStatus.RunCompleted = node.SelectSingleNode("RunCompleted").InnerText
                    If (node.SelectSingleNode("TablesNotRun") IsNot Nothing) Then
                        Dim _str As String = node.SelectSingleNode("TablesNotRun").InnerText

                        ' Reverses the joining in Save: "T1.T2." splits into "T1", "T2" and "",
                        ' and the empty piece is dropped.
                        Dim strArray() As String = Split(_str, ".")
                        Dim _lst As New List(Of String)
                        For Each item As String In strArray
                            If item <> "" And item <> "." Then _lst.Add(item)
                        Next
                        _taskStatus.TablesNotRun = _lst
                    Else

                        ' A missing TablesNotRun element still yields an empty list rather than
                        ' Nothing.
                        _taskStatus.TablesNotRun = New List(Of String)
                    End If
                    taskStatus.Add(_taskStatus)

                Next

            End If
        Catch ex As Exception
            gLog.LogEntry(gError, "Load:" & ex.Message, "IxlaTraDLL", False)

        End Try
    End Sub


End Class

''' <summary>
''' One named field-mapping filter. Column1 and Column2 are persisted as text with a tab after each item.
''' </summary>
Public Class Filter


    Public FilterName As String = ""
    Public FilterFunction As String = ""
    ''' <summary>
    ''' Defaults to True. Filters.Save stores it as "True" or "False" text, Load converts that back
    ''' to Boolean, and a Filter element lacking this node keeps True.
    ''' </summary>
    Public MatchWholeWordOnly As Boolean = True
    Public Column1Header As String = ""
    Public Column2Header As String = ""
    ''' <summary>
    ''' Both columns start as empty lists; Filters.Load replaces each one only when its element
    ''' exists.
    ''' </summary>
    Public Column1 As List(Of String) = New List(Of String)
    Public Column2 As List(Of String) = New List(Of String)

End Class

Public Class Filters
    ''' <summary>
    ''' Load replaces this list with a new object, and Save writes it in order.
    ''' </summary>
    Public mFilterList As List(Of Filter) = New List(Of Filter)

    ''' <summary>
    ''' Returns the first filter whose FilterName equals the argument, or Nothing. Unlike ItemExists
    ''' in TaskStatuses, it has no error handler.
    ''' </summary>
    Public Function ItemExits(ByVal _FilterName As String) As Filter

        For Each _filter As Filter In mFilterList
            If _filter.FilterName = _FilterName Then Return _filter
        Next
        Return Nothing


    End Function

    Public Sub Save()
        Try

            If IO.Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop") = False Then
                IO.Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop")
            End If
            If IO.Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop" & "\Mappings") = False Then
                IO.Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop" & "\Mappings")
            End If
            ' Written directly under its final name rather than through a temporary file, and the
            ' old file is deleted first.
            Dim _fileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop" & "\Mappings" & "\MappingFilters.xml"
            Dim writer_settings As XmlWriterSettings = New XmlWriterSettings()
            writer_settings.Indent = True

            If IO.File.Exists(_fileName) Then IO.File.Delete(_fileName)

            ' Create the writer.
            Dim wrtr As XmlWriter = XmlWriter.Create(_fileName, writer_settings)

            ' Same pattern as TaskStatuses.Save: write an empty MappingFilters/Filters skeleton,
            ' reload it as an XmlDocument, then append one Filter element per list item.
            wrtr.WriteStartDocument()

            ' Write the root node.
            wrtr.WriteStartElement("MappingFilters")

            ' Write Filters node
            wrtr.WriteStartElement("Filters")

            wrtr.WriteEndElement()
            wrtr.WriteEndElement()

            wrtr.WriteEndDocument()
            wrtr.Close()

            Dim _xmlDoc As New XmlDocument

            If IO.File.Exists(_fileName) Then

                _xmlDoc.Load(_fileName)
                Dim nodeFilters As XmlNode
                nodeFilters = _xmlDoc.DocumentElement.SelectSingleNode("/MappingFilters/Filters")

                For Each _filter As Filter In mFilterList
                    ' Create new filter node 
                    Dim nodeFilter As XmlElement = _xmlDoc.CreateElement("Filter")

                    Dim nodeFilterName As XmlElement = _xmlDoc.CreateElement("FilterName")
                    nodeFilterName.InnerText = _filter.FilterName
                    Dim nodeFilterFunction As XmlElement = _xmlDoc.CreateElement("FilterFunction")
                    nodeFilterFunction.InnerText = _filter.FilterFunction
                    Dim nodeMatchWholeWordOnly As XmlElement = _xmlDoc.CreateElement("MatchWholeWordOnly")
                    ' Assigning the Boolean to InnerText stores "True" or "False".
                    nodeMatchWholeWordOnly.InnerText = _filter.MatchWholeWordOnly
                    Dim nodeColumn1Header As XmlElement = _xmlDoc.CreateElement("Column1Header")
                    nodeColumn1Header.InnerText = _filter.Column1Header
                    Dim nodeColumn2Header As XmlElement = _xmlDoc.CreateElement("Column2Header")
                    nodeColumn2Header.InnerText = _filter.Column2Header
                    ' Each item is followed by a tab, so {"A","B"} becomes "A<tab>B<tab>" and a value
                    ' containing "." comes back whole. Load drops empty items.
                    Dim _str As String = ""
                    For Each item As String In _filter.Column1
                        _str = _str & item & vbTab
                    Next
                    Dim nodeColumn1 As XmlElement = _xmlDoc.CreateElement("Column1")
                    nodeColumn1.InnerText = _str

                    _str = ""
                    For Each item As String In _filter.Column2
                        _str = _str & item & vbTab
                    Next
                    Dim nodeColumn2 As XmlElement = _xmlDoc.CreateElement("Column2")
                    nodeColumn2.InnerText = _str


                    nodeFilter.AppendChild(nodeFilterName)
                    nodeFilter.AppendChild(nodeFilterFunction)
                    nodeFilter.AppendChild(nodeMatchWholeWordOnly)
                    nodeFilter.AppendChild(nodeColumn1Header)
                    nodeFilter.AppendChild(nodeColumn2Header)
                    nodeFilter.AppendChild(nodeColumn1)
                    nodeFilter.AppendChild(nodeColumn2)

                    nodeFilters.AppendChild(nodeFilter)


                Next
                _xmlDoc.Save(_fileName)

            End If

            ' Runs only after the main file is saved without error. Each successful save
            ' overwrites the backup, while an exception earlier skips this copy and leaves the
            ' previous backup in place.
            Dim backupfileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop" & "\Mappings" & "\MappingFilters_BackUp.xml"
            System.IO.File.Copy(_fileName, backupfileName, True)

        Catch ex As Exception
            gLog.LogEntry(gError, "SaveFilters: " & ex.Message, "IxlaTraDLL", False)

        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds mFilterList from MappingFilters.xml. On failure, ErrorMssg receives the exception
    ''' message; otherwise it stays as the caller passed it. A missing file is not an error and
    ''' keeps the current list.
    ''' </summary>
    Public Sub Load(Optional ByRef ErrorMssg As String = "")

        Try

            Dim _fileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop" & "\Mappings" & "\MappingFilters.xml"
            If IO.File.Exists(_fileName) Then

                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(_fileName)

                Dim nodeSelectedEntity As XmlNodeList
                nodeSelectedEntity = xmlDoc.DocumentElement.SelectNodes("/MappingFilters/Filters/Filter")

                ' As in TaskStatuses.Load, an exception partway leaves the new list holding only
                ' the filters read before the failing node.
                mFilterList = New List(Of Filter)

                For Each node As XmlNode In nodeSelectedEntity

                    Dim _filter As New Filter
                    ' Filters without a FilterName element, or with an empty name, are skipped.
                    If (node.SelectSingleNode("FilterName") IsNot Nothing) Then
                        _filter.FilterName = node.SelectSingleNode("FilterName").InnerText
                    Else
                        Continue For
                    End If
                    If _filter.FilterName = "" Then Continue For
                    If (node.SelectSingleNode("FilterFunction") IsNot Nothing) Then _filter.FilterFunction = node.SelectSingleNode("FilterFunction").InnerText
                    ' The text is converted to Boolean on assignment. Text that does not convert
                    ' throws, which ends the load with ErrorMssg set.
                    If (node.SelectSingleNode("MatchWholeWordOnly") IsNot Nothing) Then _filter.MatchWholeWordOnly = node.SelectSingleNode("MatchWholeWordOnly").InnerText
                    If (node.SelectSingleNode("Column1Header") IsNot Nothing) Then _filter.Column1Header = node.SelectSingleNode("Column1Header").InnerText
                    If (node.SelectSingleNode("Column2Header") IsNot Nothing) Then _filter.Column2Header = node.SelectSingleNode("Column2Header").InnerText
                    If (node.SelectSingleNode("Column1") IsNot Nothing) Then
                        Dim _str As String = node.SelectSingleNode("Column1").InnerText

                        ' Text containing a tab is split on tabs; text with none is split on "."
                        ' instead, so a list stored as "A.B." loads as {"A","B"}. Empty pieces,
                        ' such as the one after the trailing separator, are dropped, and an empty
                        ' element yields an empty list.
                        Dim strArray() As String = Split(_str, If(_str.Contains(vbTab), vbTab, "."))
                        Dim _lst As New List(Of String)
                        For Each item As String In strArray
                            If item = "" Then Continue For
                            _lst.Add(item)
                        Next
                        _filter.Column1 = _lst
                    End If
                    If (node.SelectSingleNode("Column2") IsNot Nothing) Then
                        Dim _str As String = node.SelectSingleNode("Column2").InnerText

                        ' Uses the same splitting rule as Column1.
                        Dim strArray() As String = Split(_str, If(_str.Contains(vbTab), vbTab, "."))
                        Dim _lst As New List(Of String)
                        For Each item As String In strArray
                            If item = "" Then Continue For
                            _lst.Add(item)
                        Next
                        _filter.Column2 = _lst
                    End If
                    mFilterList.Add(_filter)

                Next

            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "LoadFilters: " & ex.Message, "IxlaTraDLL", False)

        End Try
    End Sub

End Class

''' <summary>
''' Field lists for one import or export mapping. New instances start as an Import mapping with
''' qbTableName.None.
''' </summary>
Public Class Mapping
    Public MappingName As String = ""
    Public QuickBooksReferenceTable As Enumerations.qbTableName = qbTableName.None
    Public mMappingType As Enumerations.MappingType = MappingType.Import
    ''' <summary>
    ''' Every list starts empty rather than Nothing, so callers can add to any of them without
    ''' creating it first.
    ''' </summary>
    Public ImportMappingFieldRequiredList As List(Of String) = New List(Of String)
    Public ImportMappingFieldList As List(Of String) = New List(Of String)
    Public ImportMappedFieldByClientList As List(Of String) = New List(Of String)
    Public ImportMappedFieldFixedValueByClientList As List(Of String) = New List(Of String)
    Public ImportSetFilterCLientList As List(Of String) = New List(Of String)

    Public ExportMappingFieldList As List(Of String) = New List(Of String)
    Public ExportMappingFieldByClientList As List(Of String) = New List(Of String)

End Class
