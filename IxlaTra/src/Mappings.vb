' Holds the import mappings in memory and stores them as ImportMappings.xml under the local
' application data folder. Save rebuilds the file from scratch: it writes an empty skeleton,
' reloads it as an XmlDocument, appends one Mapping element per list entry, saves it and then
' copies it to a backup file. Each list on a Mapping is stored as one string with every item
' followed by a tab, and Load splits these strings back into lists. ItemExits, UpdateMapping and
' UpdateMappingsList work only on the in-memory list, so changes reach disk only when Save is
' called. Both Save and Load log their failures through gLog instead of throwing.
Imports System.Xml

Public Class Mappings


    ''' <summary>
    ''' The in-memory list used by all members; Load and UpdateMappingsList replace it with a new
    ''' list object.
    ''' </summary>
    Public mMappings As List(Of Mapping)
    Public Sub New()

        mMappings = New List(Of Mapping)
    End Sub

    ''' <summary>
    ''' Linear search that returns the first mapping whose name equals _MappingName, or Nothing when
    ''' there is none.
    ''' </summary>
    Public Function ItemExits(_MappingName As String) As Mapping
        For Each itm As Mapping In mMappings
            If itm.MappingName = _MappingName Then
                Return itm
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Replaces the first mapping with the same name at that same position, so order is kept; when
    ''' no name matches, nothing is added and the list is unchanged.
    ''' </summary>
    Public Sub UpdateMapping(_mapping As Mapping)
        Try
            Dim ind As Integer = 0
            Dim exist As Boolean = False

            'find existing record
            For Each itm As Mapping In mMappings
                If itm.MappingName = _mapping.MappingName Then
                    exist = True
                    ' Leaving before the increment keeps ind equal to the match's index: a match
                    ' at the third item gives ind = 2.
                    Exit For
                End If

                ind = ind + 1
            Next

            If exist Then
                'delete item
                mMappings.RemoveAt(ind)
                'insert new item updated in location
                mMappings.Insert(ind, _mapping)

            End If


        Catch ex As Exception
            gLog.LogEntry(gError, "UpdateMapping: " & ex.Message, gMyName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the caller's list reference itself, so later changes the caller makes to that list
    ''' show up here too.
    ''' </summary>
    Public Sub UpdateMappingsList(_newList As List(Of Mapping))
        mMappings = _newList
    End Sub
    Public Sub Save()

        Try
            'Check existence of IxlaTra directory within Application Data hidden folder
            If Not IO.Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop") Then
                IO.Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop")
            End If

            'Then mappings directory
            If Not IO.Directory.Exists(appDataPath & "\IxlaTra\IxlaTraDesktop\Mappings") Then
                IO.Directory.CreateDirectory(appDataPath & "\IxlaTra\IxlaTraDesktop\Mappings")
            End If

            'IxlaTra directory created
            'Create mappings file prior to writing
            Dim _XmlFileName As String = IxlaTra.appDataPath & "\IxlaTra\IxlaTraDesktop\Mappings\ImportMappings.xml"
            Dim _XmlWriterSettings = New System.Xml.XmlWriterSettings()

            _XmlWriterSettings.Indent = True

            ' The old file is removed before writing, so if a later step throws,
            ' ImportMappings.xml can be left missing or incomplete while the backup from the last
            ' successful save remains.
            If IO.File.Exists(_XmlFileName) Then
                IO.File.Delete(_XmlFileName)
            End If

            'proceed and create file
            Dim _XmlWriter As XmlWriter = XmlWriter.Create(_XmlFileName, _XmlWriterSettings)
            _XmlWriter.WriteStartDocument()
            _XmlWriter.WriteStartElement("ImportMappings")
            _XmlWriter.WriteStartElement("Mappings")
            _XmlWriter.WriteEndElement()
            _XmlWriter.WriteEndElement()
            _XmlWriter.WriteEndDocument()
            _XmlWriter.Close()

            Dim doc As New XmlDocument()
            If IO.File.Exists(_XmlFileName) Then

                'Now write the actual file to disk
                doc.Load(_XmlFileName)
                ''''''''''MAPPING SNIPPET'''''''''''''''''

                Dim mNode As XmlNode = doc.DocumentElement.SelectSingleNode("/ImportMappings/Mappings")
                For Each map As Mapping In mMappings

                    ' Child element names must match the names Load looks up; Load finds them by
                    ' name, so their order within Mapping does not matter to it.
                    Dim mappingElem As XmlElement = doc.CreateElement("Mapping")
                    Dim mappingNameElem As XmlElement = doc.CreateElement("MappingName")
                    mappingNameElem.InnerText = map.MappingName
                    Dim referenceTableElem As XmlElement = doc.CreateElement("QuickBooksReferenceTable")
                    referenceTableElem.InnerText = map.QuickBooksReferenceTable
                    Dim mappingTypeElem As XmlElement = doc.CreateElement("mMappingType")
                    mappingTypeElem.InnerText = map.mMappingType


                    'Write list
                    Dim RequiredFields As String = ""
                    For Each itm As String In map.ImportMappingFieldRequiredList
                        RequiredFields = RequiredFields & itm & vbTab
                    Next

                    Dim requiredListElem As XmlElement = doc.CreateElement("ImportMappingFieldRequiredList")
                    requiredListElem.InnerText = RequiredFields

                    Dim QBTargetFields As String = ""
                    For Each itm As String In map.ImportMappingFieldList
                        QBTargetFields = QBTargetFields & itm & vbTab
                    Next

                    Dim fieldListElem As XmlElement = doc.CreateElement("ImportMappingFieldList")
                    fieldListElem.InnerText = QBTargetFields

                    Dim ClientSheetFields As String = ""
                    For Each itm As String In map.ImportMappedFieldByClientList
                        ClientSheetFields = ClientSheetFields & itm & vbTab
                    Next

                    Dim clientListElem As XmlElement = doc.CreateElement("ImportMappedFieldByClientList")
                    clientListElem.InnerText = ClientSheetFields

                    Dim FixedValue As String = ""
                    For Each itm As String In map.ImportMappedFieldFixedValueByClientList
                        FixedValue = FixedValue & itm & vbTab
                    Next

                    Dim fixedValueListElem As XmlElement = doc.CreateElement("ImportMappedFieldFixedValueByClientList")
                    fixedValueListElem.InnerText = FixedValue


                    Dim FieldFilter As String = ""
                    For Each itm As String In map.ImportSetFilterCLientList
                        FieldFilter = FieldFilter & itm & vbTab
                    Next

                    Dim filterListElem As XmlElement = doc.CreateElement("ImportSetFilterCLientList")
                    filterListElem.InnerText = FieldFilter


                    mappingElem.AppendChild(mappingNameElem)
                    mappingElem.AppendChild(referenceTableElem)
                    mappingElem.AppendChild(mappingTypeElem)
                    mappingElem.AppendChild(requiredListElem)
                    mappingElem.AppendChild(fieldListElem)
                    mappingElem.AppendChild(clientListElem)
                    mappingElem.AppendChild(fixedValueListElem)
                    mappingElem.AppendChild(filterListElem)
                    mNode.AppendChild(mappingElem)
                Next

                doc.Save(_XmlFileName)
            End If

            Dim _XmlFileNameBU As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Mappings\ImportMappings_BackUp.xml"
            ' The backup is overwritten only after the main file has been saved, so it always
            ' holds the last fully written file.
            IO.File.Copy(_XmlFileName, _XmlFileNameBU, True)
        Catch ex As Exception
            gLog.LogEntry(gError, "SaveMappings: " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' ErrorMssg is set only when an exception occurs and is otherwise left as the caller passed
    ''' it; if the file does not exist, the current list is kept unchanged.
    ''' </summary>
    Public Sub Load(Optional ByRef ErrorMssg As String = "")

        Try

            Dim _XmlFileName As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Mappings\ImportMappings.xml"

            If IO.File.Exists(_XmlFileName) Then
                'Retrieve mappings from Xml file
                Dim doc As New XmlDocument()
                doc.Load(_XmlFileName)

                Dim results As XmlNodeList = doc.DocumentElement.SelectNodes("/ImportMappings/Mappings/Mapping")

                ' The list is replaced only after the file has parsed, so a parse error keeps the
                ' previous mappings; an error later in the loop leaves only the entries read so
                ' far.
                mMappings = New List(Of Mapping)

                For Each r As XmlNode In results

                    Dim _mapping As New Mapping

                    ' Entries with no MappingName element, or an empty one, are skipped entirely.
                    If r.SelectSingleNode("MappingName") IsNot Nothing Then
                        _mapping.MappingName = r.SelectSingleNode("MappingName").InnerText
                    Else
                        Continue For
                    End If

                    If _mapping.MappingName = "" Then Continue For

                    ' Missing elements leave the Mapping's default values in place instead of
                    ' failing.
                    If r.SelectSingleNode("QuickBooksReferenceTable") IsNot Nothing Then _mapping.QuickBooksReferenceTable = r.SelectSingleNode("QuickBooksReferenceTable").InnerText
                    If r.SelectSingleNode("mMappingType") IsNot Nothing Then _mapping.mMappingType = r.SelectSingleNode("mMappingType").InnerText


                    If r.SelectSingleNode("ImportMappingFieldRequiredList") IsNot Nothing Then
                        Dim list As String = r.SelectSingleNode("ImportMappingFieldRequiredList").InnerText
                        ' Save ends each item with a tab; a list saved before that ends each one
                        ' with ".". Splitting "Name<tab>Amount<tab>" gives a trailing empty piece,
                        ' which the loop below skips.
                        Dim listSplit() = Split(list, If(list.Contains(vbTab), vbTab, "."))
                        Dim fnlist As New List(Of String)

                        For Each act As String In listSplit
                            If act = "" Then Continue For
                            fnlist.Add(act)
                        Next
                        _mapping.ImportMappingFieldRequiredList = fnlist
                    End If

                    ' Parsed the same way as the required list above.
                    If r.SelectSingleNode("ImportMappingFieldList") IsNot Nothing Then
                        Dim list As String = r.SelectSingleNode("ImportMappingFieldList").InnerText
                        Dim listSplit() = Split(list, If(list.Contains(vbTab), vbTab, "."))
                        Dim fnlist As New List(Of String)

                        For Each act As String In listSplit
                            If act = "" Then Continue For
                            fnlist.Add(act)
                        Next
                        _mapping.ImportMappingFieldList = fnlist
                    End If


                    If r.SelectSingleNode("ImportMappedFieldByClientList") IsNot Nothing Then
                        Dim list As String = r.SelectSingleNode("ImportMappedFieldByClientList").InnerText
                        Dim listSplit() = Split(list, If(list.Contains(vbTab), vbTab, "."))
                        Dim fnlist As New List(Of String)

                        For Each act As String In listSplit
                            If act = "" Then Continue For
                            fnlist.Add(act)
                        Next
                        _mapping.ImportMappedFieldByClientList = fnlist
                    End If

                    ' Empty pieces are dropped, so a fixed value saved as an empty string comes
                    ' back as a shorter list, with later values moving up one place.
                    If r.SelectSingleNode("ImportMappedFieldFixedValueByClientList") IsNot Nothing Then
                        Dim list As String = r.SelectSingleNode("ImportMappedFieldFixedValueByClientList").InnerText
                        Dim listSplit() = Split(list, If(list.Contains(vbTab), vbTab, "."))
                        Dim fnlist As New List(Of String)

                        For Each act As String In listSplit
                            If act = "" Then Continue For
                            fnlist.Add(act)
                        Next
                        _mapping.ImportMappedFieldFixedValueByClientList = fnlist
                    End If

                    ' Same tab-or-dot split as the other lists; a mapping is added only after all
                    ' of its present elements have been read.
                    If r.SelectSingleNode("ImportSetFilterCLientList") IsNot Nothing Then
                        Dim list As String = r.SelectSingleNode("ImportSetFilterCLientList").InnerText
                        Dim listSplit() = Split(list, If(list.Contains(vbTab), vbTab, "."))
                        Dim fnlist As New List(Of String)

                        For Each act As String In listSplit
                            If act = "" Then Continue For
                            fnlist.Add(act)
                        Next
                        _mapping.ImportSetFilterCLientList = fnlist
                    End If

                    mMappings.Add(_mapping)
                Next
            End If

        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "LoadMappings: " & ex.Message, gMyName, False)
        End Try

    End Sub
End Class
