''' <summary>
''' Keeps an ordered, in-memory list of Database entries keyed by Name, and persists it to the
''' Databases section of an XML config file. Load replaces the list with the entries it reads.
''' Callers may then add, reorder or replace entries by name, and Save writes them back. ItemExists
''' is the shared name lookup that the move and load paths rely on. DbPassword and
''' OverwriteConnectionString have each character code shifted up by EncryptionFactor on save and
''' back down on load, so the two methods must use the same factor. Failures are logged through gLog
''' rather than thrown.
''' </summary>
Public Class Databases
    ''' <summary>
    ''' Public and reassigned by UpdateDatabase and Load, so a reference to this list taken earlier
    ''' can end up pointing at a list that is no longer in use.
    ''' </summary>
    Public databases As List(Of Database)
    Public Sub New()
        databases = New List(Of Database)()
    End Sub
    ''' <summary>
    ''' Appends without checking the name, so two entries can share a Name here even though Load
    ''' refuses such repeats.
    ''' </summary>
    Public Sub Add(_name As String)
        Dim newDatabase As New Database
        newDatabase.Name = _name
        databases.Add(newDatabase)
    End Sub
    ''' <summary>
    ''' Despite the name, returns the first entry whose Name equals _name, or Nothing when none
    ''' matches, so callers test the result with Is Nothing.
    ''' </summary>
    Public Function ItemExists(ByVal _name As String) As Database
        Try
            For Each item As Database In databases
                If item.Name = _name Then
                    Return item
                End If
            Next
            Return Nothing
        Catch ex As Exception
            gLog.LogEntry(gError, "ItemExists:" & ex.Message, "IxlaTraDLL", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The target index applies to the list after removal. For [A,B,C], moving A to 2 removes it to
    ''' give [B,C] and then inserts at 2 to give [B,C,A]. An unknown name does nothing. An index
    ''' outside 0..Count after removal raises an exception, which is caught and logged.
    ''' </summary>
    Public Sub MoveDatabasePosition(ByVal _DatabaseName As String, ByVal _ToPosition As Integer)
        Try
            Dim objDatabaseMoved As Database
            objDatabaseMoved = ItemExists(_DatabaseName)
            If objDatabaseMoved Is Nothing Then Exit Sub
            databases.Remove(objDatabaseMoved)
            databases.Insert(_ToPosition, objDatabaseMoved)
        Catch ex As Exception
            gLog.LogEntry(gError, "MoveDatabasePosition:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new list instead of editing the one being enumerated, which For Each does not
    ''' allow. Each entry whose Name matches is swapped for _database and order is kept. If no name
    ''' matches, the contents stay the same.
    ''' </summary>
    Public Sub UpdateDatabase(ByVal _database As Database)
        Try
            Dim newList As New List(Of Database)
            For Each databaseInList As Database In databases
                If databaseInList.Name <> _database.Name Then
                    newList.Add(databaseInList)
                Else
                    newList.Add(_database)
                End If
            Next
            databases = newList


        Catch ex As Exception
            gLog.LogEntry(gError, "UpdateDatabase:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when the file is missing, and in that case ErrorMssg is left as passed in. On
    ''' success it is set to an empty string; on failure it receives the exception message.
    ''' </summary>
    Public Sub Save(ByVal configFilePath As String, Optional ByRef ErrorMssg As String = "")
        Try


            'Save Database to config file
            Dim xmlDoc As New System.Xml.XmlDocument()
            Dim parentNode As System.Xml.XmlNode

            If IO.File.Exists(configFilePath) Then
                ' The existing file is loaded, and new Database elements are appended to its
                ' current /ConfigFile/Databases node. Elements already under that node are not
                ' removed here.
                xmlDoc.Load(configFilePath)
                ' If the file has no such node, parentNode is Nothing and the first AppendChild
                ' throws, so ErrorMssg reports the failure.
                parentNode = xmlDoc.DocumentElement.SelectSingleNode("/ConfigFile/Databases")
                For Each Database As Database In databases


                    Dim pElem As System.Xml.XmlElement = xmlDoc.CreateElement("Database")
                    Dim NameElem As System.Xml.XmlElement = xmlDoc.CreateElement("Name")
                    NameElem.InnerText = Database.Name

                    Dim DbNameElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbName")
                    DbNameElem.InnerText = Database.DbName

                    Dim NameAccessDBElem As System.Xml.XmlElement = xmlDoc.CreateElement("NameAccessDB")
                    NameAccessDBElem.InnerText = Database.NameAccessDB

                    Dim DbServerElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbServer")
                    DbServerElem.InnerText = Database.DbServer

                    Dim DbFormatElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbFormat")
                    DbFormatElem.InnerText = Database.DbFormat

                    Dim DbUserElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbUser")
                    DbUserElem.InnerText = Database.DbUser

                    'Add 32 to ASCII character from Database Password
                    Dim newDbPassword As String = ""
                    ' Each character's code is raised by EncryptionFactor. For example, "A" (code
                    ' 65) is written as Chr(65 + EncryptionFactor). Load subtracts the same amount
                    ' to restore the text.
                    For Each Chara As String In Database.DbPassword
                        newDbPassword = newDbPassword & Chr(Asc(Chara) + EncryptionFactor)
                    Next
                    Dim DbPasswordElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbPassword")
                    DbPasswordElem.InnerText = newDbPassword

                    Dim DbPortElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbPort")
                    DbPortElem.InnerText = Database.DbPort

                    Dim UseSSLElem As System.Xml.XmlElement = xmlDoc.CreateElement("UseSSL")
                    UseSSLElem.InnerText = Database.UseSSL

                    Dim IntegratedSecurityElem As System.Xml.XmlElement = xmlDoc.CreateElement("IntegratedSecurity")
                    IntegratedSecurityElem.InnerText = Database.IntegratedSecurity

                    Dim OracleSIDElem As System.Xml.XmlElement = xmlDoc.CreateElement("OracleSID")
                    OracleSIDElem.InnerText = Database.OracleSID

                    Dim DBTimeoutElem As System.Xml.XmlElement = xmlDoc.CreateElement("DBTimeout")
                    DBTimeoutElem.InnerText = Database.DBTimeout

                    Dim newOverwriteConnectionString As String = ""
                    ' Uses the same per-character shift as the password, so Load reverses it with
                    ' the same subtraction.
                    For Each Chara As String In Database.OverwriteConnectionString
                        newOverwriteConnectionString = newOverwriteConnectionString & Chr(Asc(Chara) + EncryptionFactor)
                    Next
                    Dim OverwriteConnectionStringElem As System.Xml.XmlElement = xmlDoc.CreateElement("OverwriteConnectionString")
                    OverwriteConnectionStringElem.InnerText = newOverwriteConnectionString

                    Dim OverwriteElem As System.Xml.XmlElement = xmlDoc.CreateElement("Overwrite")
                    OverwriteElem.InnerText = Database.Overwrite

                    Dim SDKDBVerElem As System.Xml.XmlElement = xmlDoc.CreateElement("SDKDBVer")
                    SDKDBVerElem.InnerText = Database.SDKDBVer

                    Dim DbTypeElem As System.Xml.XmlElement = xmlDoc.CreateElement("DbType")
                    DbTypeElem.InnerText = Database.DbType


                    ' This child order fixes the element order in the file. Load finds children by
                    ' name, so it does not depend on this order.
                    pElem.AppendChild(NameElem)
                    pElem.AppendChild(DbNameElem)
                    pElem.AppendChild(NameAccessDBElem)
                    pElem.AppendChild(DbServerElem)
                    pElem.AppendChild(DbFormatElem)
                    pElem.AppendChild(DbUserElem)
                    pElem.AppendChild(DbPasswordElem)
                    pElem.AppendChild(DbPortElem)
                    pElem.AppendChild(UseSSLElem)
                    pElem.AppendChild(IntegratedSecurityElem)
                    pElem.AppendChild(OracleSIDElem)
                    pElem.AppendChild(DBTimeoutElem)
                    pElem.AppendChild(OverwriteConnectionStringElem)
                    pElem.AppendChild(OverwriteElem)
                    pElem.AppendChild(SDKDBVerElem)
                    pElem.AppendChild(DbTypeElem)
                    parentNode.AppendChild(pElem)
                Next
                ' Writes back over the same path that was loaded, so everything else in the file
                ' is kept as read.
                xmlDoc.Save(configFilePath)
                ErrorMssg = ""
            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Save:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the whole list with the entries found under /ConfigFile/Databases.
    ''' _DuplicateRecords is set to True only when a repeated name is dropped; it is never reset to
    ''' False here. A missing file leaves the current list untouched.
    ''' </summary>
    Public Sub Load(ByVal configFilePath As String, Optional ByRef _DuplicateRecords As Boolean = False, Optional ByRef ErrorMssg As String = "")
        Try
            If IO.File.Exists(configFilePath) Then
                'Load Databases From Config File
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.Load(configFilePath)
                Dim databaseNodes As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/ConfigFile/Databases/Database")
                ' Cleared before reading, so ItemExists below only sees entries from this file. An
                ' exception partway through leaves just the entries read so far.
                Me.databases = New List(Of IxlaTra.Database)

                Dim node As System.Xml.XmlNode
                For Each node In databaseNodes
                    Dim mDatabase As IxlaTra.Database = New Database
                    ' A Database element without a Name child is skipped entirely.
                    If node.SelectSingleNode("Name") IsNot Nothing Then
                        mDatabase.Name = node.SelectSingleNode("Name").InnerText
                    Else
                        Continue For
                    End If


                    ' An empty Name is skipped silently and does not count as a duplicate.
                    If mDatabase.Name = "" Then
                    Else
                        ' Only the first element with a given name is kept. Later elements with
                        ' that name are dropped and only raise the flag.
                        If IsNothing(Me.ItemExists(mDatabase.Name)) = False Then
                            _DuplicateRecords = True
                        Else
                            ' Each child is optional, so a missing element leaves that property at
                            ' whatever value a new Database starts with.
                            If node.SelectSingleNode("DbName") IsNot Nothing Then
                                mDatabase.DbName = node.SelectSingleNode("DbName").InnerText
                            End If
                            If node.SelectSingleNode("NameAccessDB") IsNot Nothing Then
                                mDatabase.NameAccessDB = node.SelectSingleNode("NameAccessDB").InnerText
                            End If

                            If node.SelectSingleNode("DbServer") IsNot Nothing Then
                                mDatabase.DbServer = node.SelectSingleNode("DbServer").InnerText
                            End If

                            If node.SelectSingleNode("DbFormat") IsNot Nothing Then
                                mDatabase.DbFormat = node.SelectSingleNode("DbFormat").InnerText
                            End If

                            If node.SelectSingleNode("DbUser") IsNot Nothing Then
                                mDatabase.DbUser = node.SelectSingleNode("DbUser").InnerText
                            End If

                            'Remove 32 from Database ASCII Password when read
                            If node.SelectSingleNode("DbPassword") IsNot Nothing Then
                                Dim newDatabasePassword As String = ""
                                Dim oldDatabasePassword As String = node.SelectSingleNode("DbPassword").InnerText
                                For Each Chara2 As String In oldDatabasePassword
                                    ' Reverses the shift from Save. Chr(65 + EncryptionFactor)
                                    ' read back becomes code 65, which is "A".
                                    newDatabasePassword = newDatabasePassword & Chr(Asc(Chara2) - EncryptionFactor)
                                Next
                                mDatabase.DbPassword = newDatabasePassword
                            End If

                            If node.SelectSingleNode("DbPort") IsNot Nothing Then
                                mDatabase.DbPort = node.SelectSingleNode("DbPort").InnerText
                            End If

                            If node.SelectSingleNode("UseSSL") IsNot Nothing Then
                                mDatabase.UseSSL = node.SelectSingleNode("UseSSL").InnerText
                            End If

                            If node.SelectSingleNode("IntegratedSecurity") IsNot Nothing Then
                                mDatabase.IntegratedSecurity = node.SelectSingleNode("IntegratedSecurity").InnerText
                            End If

                            If node.SelectSingleNode("OracleSID") IsNot Nothing Then
                                mDatabase.OracleSID = node.SelectSingleNode("OracleSID").InnerText
                            End If

                            If node.SelectSingleNode("DBTimeout") IsNot Nothing Then
                                mDatabase.DBTimeout = node.SelectSingleNode("DBTimeout").InnerText
                            End If

                            If node.SelectSingleNode("Overwrite") IsNot Nothing Then
                                mDatabase.Overwrite = node.SelectSingleNode("Overwrite").InnerText
                            End If

                            If node.SelectSingleNode("SDKDBVer") IsNot Nothing Then
                                mDatabase.SDKDBVer = node.SelectSingleNode("SDKDBVer").InnerText
                            End If

                            If node.SelectSingleNode("DbType") IsNot Nothing Then
                                mDatabase.DbType = node.SelectSingleNode("DbType").InnerText
                            End If
                            'Remove 32 from Database ASCII Overwrite ConnectionString when read
                            If node.SelectSingleNode("OverwriteConnectionString") IsNot Nothing Then
                                Dim newOverwriteConnectionString As String = ""
                                Dim oldOverwriteConnectionString As String = node.SelectSingleNode("OverwriteConnectionString").InnerText
                                For Each Chara2 As String In oldOverwriteConnectionString
                                    ' The same reversal as for the password, matching the forward
                                    ' shift Save applies to this field.
                                    newOverwriteConnectionString = newOverwriteConnectionString & Chr(Asc(Chara2) - EncryptionFactor)
                                Next
                                mDatabase.OverwriteConnectionString = newOverwriteConnectionString
                            End If


                            ' Added only after every field is filled, so an entry that fails while
                            ' being read never reaches the list.
                            Me.databases.Add(mDatabase)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "Load:" & ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
End Class
