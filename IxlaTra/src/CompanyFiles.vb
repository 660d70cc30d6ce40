''' <summary>
''' One QuickBooks company file of the config.
''' </summary>
Public Class CompanyFile
    Public CompanyPath As String = ""
    ' True when the file sits on a mapped (remote) location rather than on this computer.
    Public MappedLocation As Boolean = False
End Class

''' <summary>
''' The company files of the config, kept under /ConfigFile/CompanyFiles/CompanyFile and keyed by
''' CompanyPath.
''' </summary>
Public Class CompanyFiles
    Public companyFiles As List(Of CompanyFile)

    Public Sub New()
        companyFiles = New List(Of CompanyFile)
    End Sub

    ''' <summary>
    ''' Returns the entry with this path, or Nothing when there is none.
    ''' </summary>
    Public Function ItemExistsByCompanyPath(ByVal _companyPath As String) As CompanyFile
        For Each item As CompanyFile In companyFiles
            If item.CompanyPath = _companyPath Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    Public Sub Save(ByVal configFilePath As String, Optional ByRef ErrorMssg As String = "")
        Try
            Dim xmlDoc As New System.Xml.XmlDocument()
            If IO.File.Exists(configFilePath) Then
                xmlDoc.Load(configFilePath)
                Dim parentNode As System.Xml.XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/ConfigFile/CompanyFiles")
                For Each item As CompanyFile In companyFiles
                    Dim pElem As System.Xml.XmlElement = xmlDoc.CreateElement("CompanyFile")
                    Dim CompanyPathElem As System.Xml.XmlElement = xmlDoc.CreateElement("CompanyPath")
                    CompanyPathElem.InnerText = item.CompanyPath
                    Dim MappedLocationElem As System.Xml.XmlElement = xmlDoc.CreateElement("MappedLocation")
                    MappedLocationElem.InnerText = item.MappedLocation
                    pElem.AppendChild(CompanyPathElem)
                    pElem.AppendChild(MappedLocationElem)
                    parentNode.AppendChild(pElem)
                Next
                xmlDoc.Save(configFilePath)
                ErrorMssg = ""
            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Save:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the list with the file's entries. Entries without a path are skipped; a path met
    ''' again is dropped and reported through _DuplicateRecords.
    ''' </summary>
    Public Sub Load(ByVal configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False, Optional ByRef ErrorMssg As String = "")
        Try
            If IO.File.Exists(configFilePath) Then
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.Load(configFilePath)
                Dim nodes As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/ConfigFile/CompanyFiles/CompanyFile")
                companyFiles = New List(Of CompanyFile)
                For Each node As System.Xml.XmlNode In nodes
                    Dim item As New CompanyFile
                    If node.SelectSingleNode("CompanyPath") IsNot Nothing Then item.CompanyPath = node.SelectSingleNode("CompanyPath").InnerText
                    If item.CompanyPath = "" Then Continue For
                    If ItemExistsByCompanyPath(item.CompanyPath) IsNot Nothing Then
                        _DuplicateRecords = True
                        Continue For
                    End If
                    If node.SelectSingleNode("MappedLocation") IsNot Nothing Then item.MappedLocation = CBool(node.SelectSingleNode("MappedLocation").InnerText)
                    companyFiles.Add(item)
                Next
            End If
            ErrorMssg = ""
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Load:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
End Class
