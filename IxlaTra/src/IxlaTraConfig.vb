' Holds the program's configuration in memory and persists all of it to a single XML file. The
' configuration is a set of setting fields, a shortcut list, and three collections: company files,
' databases and tasks. Save first writes a skeleton with a ConfigFile root and four empty section
' elements and closes it; then SaveSettings and each collection's own Save reopen that file in
' turn to fill their section. Load reads the same path in the same order, settings first. Failures
' are logged through gLog and reported through ByRef message strings instead of being thrown.
Imports System.IO
Imports System.Xml
Imports System.Threading
Imports IxlaTra.DBObject
Imports IxlaTra.CompanyFileObjects
Imports IxlaTra.TaskObject
''' <summary>
''' Every field starts at the value given below. LoadSettings only overwrites a field whose element
''' is present in the file, so a file written before a setting existed leaves that setting at its
''' default. The fields are public and other code reads or changes them directly; Save must be
''' called for a change to reach the file.
''' </summary>
Public Class IxlaTraConfig
    ' List of IxlaTraConfig Objects
    '--------------------------------
    Public companyFiles As New CompanyFiles
    ''' <summary>
    ''' Each collection owns one section of the same file. Save hands each one the file path and an
    ''' error string, and Load also passes the duplicate flag. The calls here always run in the
    ''' order company files, databases, tasks.
    ''' </summary>
    Public tasks As New Tasks
    Public databases As New Databases

    '--------------------------------
    ' This block of codes all belong to the Settings Group.
    '--------------------------------
    Public DontUpdateHistoryTable As Boolean = True
    ''' <summary>
    ''' Saved as the integer's text and read back with CInt, so the file must hold digits here; text
    ''' that won't convert aborts the rest of LoadSettings.
    ''' </summary>
    Public LSConsoleTimeout As Integer = 60
    Public LSConsoleNumberoftry As Integer = 1
    Public SetConfigFilePathForLSConsole As Boolean = False
    Public ForceUpdateToQuickBooks As Boolean = False
    Public SortRecordsBySeqNum As Boolean = True
    Public CreateTablesFromScratch As Boolean = True
    Public PrintCustomFieldName As Boolean = False
    Public KillQuickBooksBeforeRunTask As Boolean = False
    Public CreateSDKCoreLogFileOnEachTaskRun As Boolean = True
    Public PopulateMultiThreading As Boolean = True
    Public WelcomeWindows As Boolean = True
    Public DoNotCheckForUpdate As Boolean = True
    Public SupportUserDataField As Boolean = False
    Public SaveXmlRsRefreshTask As Boolean = False
    Public SaveXmlRsUpdateTask As Boolean = False
    Public SaveXmlRsQuickBooksReport As Boolean = False
    Public SaveXmlRsPopulateTask As Boolean = False
    ''' <summary>
    ''' LoadSettings reads this back without CInt, relying on VB's implicit String to Integer
    ''' conversion, which accepts the same numeric text as the other integer settings.
    ''' </summary>
    Public QuantityOfRecordsToRqPerQuery As Integer = 100
    Public AppendXmlResponseOnFile As Boolean = True
    Public SetOperationFieldToNULL As Boolean = True
    Public SetOperationFieldToResult As Boolean = True
    Public SetLSDataQBAddedQBUpdated As Boolean = True
    Public RunningOnTerminalServer As Boolean = False
    Public SetWaitingToConnectToQuickBooksThread As Boolean = False
    Public SendDeletedRecordsToDatabase As Boolean = False
    Public HandlesDeletedTxnFromQB As Boolean = True
    Public IncludeItemsAndLinkedTxns As Boolean = True
    Public DeleteDeletedRecordsFromDatabase As Boolean = True
    Public AddExtraLoggingToSDKCore As Boolean = False
    Public KillQuickBooksTask As Boolean = False
    Public KillQuickBooksTaskTimeout As Integer = 5 ' 5 minutes

    ''' <summary>
    ''' Indexes 0 to 7 stand for the names ShortCut 1 to ShortCut 8 in GetShortCutButtonByName.
    ''' SaveSettings writes the entries in list order, and LoadSettings rebuilds the list in the
    ''' order they appear in the file. So an entry's position, not its text, decides which name
    ''' finds it.
    ''' </summary>
    Public ShortCutList As New List(Of ShortCut)

    '--------------------------------
    ' End of Settings Group.
    '--------------------------------
    Public Function GetShortCutButtonByName(_name As String) As ShortCut
        ' Maps a name to a fixed list position: "ShortCut 3" returns Item(2) and "ShortCut 8"
        ' returns Item(7). A name outside the eight returns Nothing without logging. A known name
        ' whose position is past the end of the list, for example "ShortCut 8" when only six
        ' entries loaded, makes Item throw ArgumentOutOfRangeException; that is logged and also
        ' gives Nothing. Callers must handle Nothing either way.
        Try
            Select Case _name
                Case "ShortCut 1"
                    Return ShortCutList.Item(0)
                Case "ShortCut 2"
                    Return ShortCutList.Item(1)
                Case "ShortCut 3"
                    Return ShortCutList.Item(2)
                Case "ShortCut 4"
                    Return ShortCutList.Item(3)
                Case "ShortCut 5"
                    Return ShortCutList.Item(4)
                Case "ShortCut 6"
                    Return ShortCutList.Item(5)
                Case "ShortCut 7"
                    Return ShortCutList.Item(6)
                Case "ShortCut 8"
                    Return ShortCutList.Item(7)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            gLog.LogEntry(gError, "GetShortCutButtonByName:" + ex.Message, "IxlaTraDLL", False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the whole configuration to disk and returns nothing to the caller. Every failure is
    ''' caught and logged, and the per-section messages below stay local, deciding only whether the
    ''' backup is refreshed. The parameter is ByRef but never assigned here.
    ''' </summary>
    Public Sub Save(Optional ByRef _ConfigFilePathForLSConsole As String = "")
        ' Each section's message starts empty and is set by its saver only on failure.
        ' SaveSettings also leaves its message empty when the file is missing, since it then does
        ' nothing at all.
        Dim settingsErrorMessage = ""
        Dim companyFilesErrorMessage = ""
        Dim databasesErrorMessage = ""
        Dim tasksErrorMessage = ""

        Try
            ' The desktop's file and the backup sit in the same folder, which is created below if
            ' it is missing.
            Dim configFilePath As String = appDataPath + "\IxlaTra\IxlaTraDesktop\ConfigFile.xml"
            Dim configFilePath_BackUp As String = appDataPath + "\IxlaTra\IxlaTraDesktop\ConfigFile_BackUp.xml"
            ' A console path saves to that file instead, the one Load reads with the same path.
            If _ConfigFilePathForLSConsole <> "" Then configFilePath = _ConfigFilePathForLSConsole
            ' Indentation only affects how this skeleton is written; the Settings section is added
            ' later through XmlDocument.Save, which formats it on its own.
            Dim settingsXML As XmlWriterSettings = New XmlWriterSettings
            settingsXML.Indent = True


            'If the folder does not exist create it
            If Not (Directory.Exists(appDataPath + "\IxlaTra\IxlaTraDesktop")) Then
                Directory.CreateDirectory(appDataPath + "\IxlaTra\IxlaTraDesktop")
            End If

            'If the file exists delete it
            If File.Exists(configFilePath) Then
                ' The file is rebuilt from scratch on every save. SaveSettings appends its
                ' elements to the empty Settings element written below rather than replacing
                ' existing ones, so starting from the previous file would leave two copies of each
                ' setting. Once the old file is deleted, an exception before the sections are
                ' written leaves a partial file while the backup stays as it was.
                System.IO.File.Delete(configFilePath)
            End If

            ' The writer creates the file at configFilePath and holds it open until Close.
            Dim writer As XmlWriter = XmlWriter.Create(configFilePath, settingsXML)
            writer.WriteStartDocument()
            ' SaveSettings and LoadSettings find their section with the absolute path
            ' /ConfigFile/Settings, so renaming this root or the Settings element below breaks
            ' both.
            writer.WriteStartElement("ConfigFile")


            'o    Company.xml
            '--------------------------------
            writer.WriteStartElement("Settings")
            ' The section elements are written empty as placeholders that the matching savers fill
            ' after Close; SaveSettings looks its one up through /ConfigFile/Settings. Without the
            ' Settings placeholder, SaveSettings fails rather than creating it.
            writer.WriteEndElement()
            writer.WriteStartElement("CompanyFiles")
            writer.WriteEndElement()

            'o	dataBase.xml
            '--------------------------------
            writer.WriteStartElement("Databases")
            writer.WriteEndElement()


            'o    Task.xml
            '--------------------------------
            writer.WriteStartElement("Tasks")
            writer.WriteEndElement()

            ' Closes ConfigFile, leaving a complete document made of a root with four empty
            ' children.
            writer.WriteEndElement()
            writer.WriteEndDocument()

            ' Close must come before SaveSettings. It flushes the writer and releases the file, so
            ' XmlDocument.Load in SaveSettings sees the finished skeleton rather than a locked or
            ' truncated file.
            writer.Close()
            '--------------------------------
            SaveSettings(configFilePath, settingsErrorMessage)

            '--------------------------------
            companyFiles.Save(configFilePath, companyFilesErrorMessage)

            '--------------------------------
            databases.Save(configFilePath, databasesErrorMessage)

            '--------------------------------
            tasks.Save(configFilePath, tasksErrorMessage)

            ' The backup is refreshed only when all four sections report an empty error message,
            ' and only from the desktop's own file. An exception anywhere above skips this line, so
            ' the backup is never overwritten by a failed save.
            If settingsErrorMessage = "" And companyFilesErrorMessage = "" And databasesErrorMessage = "" And tasksErrorMessage = "" And _ConfigFilePathForLSConsole = "" Then
                ' The overwrite flag lets each good save replace the previous backup.
                System.IO.File.Copy(configFilePath, configFilePath_BackUp, True)
            End If
        Catch ex As Exception
            ' Logged and swallowed; the caller cannot tell a failed save from a good one except
            ' through the log.
            gLog.LogEntry(gError, "SaveConfig:" + ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
    ''' <summary>
    ''' Fills this object from the file at the console path, or from the desktop ConfigFile.xml when
    ''' that path is empty, running the sections in the same order Save writes them. ErrorMssg is
    ''' not cleared first, and the same ByRef string goes to every section. After the call it holds
    ''' whatever the last section to write it left there; LoadSettings writes it only on failure.
    ''' _DuplicateRecords is passed on to the three collections without being read here.
    ''' </summary>
    Public Sub Load(Optional ByRef _DuplicateRecords As Boolean = False, Optional ByRef ErrorMssg As String = "", Optional ByRef _ConfigFilePathForLSConsole As String = "")
        Try
            Dim configFilePath As String = ""
            ' The path choice mirrors Save, so a save and a load given the same console path use
            ' the same file.
            If _ConfigFilePathForLSConsole <> "" Then
                configFilePath = _ConfigFilePathForLSConsole
            Else
                configFilePath = appDataPath + "\IxlaTra\IxlaTraDesktop\ConfigFile.xml"
            End If

            '--------------------------------
            LoadSettings(configFilePath, ErrorMssg)

            '--------------------------------
            companyFiles.Load(configFilePath, _DuplicateRecords, ErrorMssg)

            '--------------------------------
            databases.Load(configFilePath, _DuplicateRecords, ErrorMssg)

            '--------------------------------
            tasks.Load(configFilePath, _DuplicateRecords, ErrorMssg)

        Catch ex As Exception
            ' Only exceptions that escape the section loads reach here; their message then
            ' replaces whatever a section had written.
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "LoadConfig:" + ex.Message, "IxlaTraDLL", False)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the Settings element of the skeleton that Save has just written and saves the document
    ''' back to the same path. With no file at the path it does nothing and leaves ErrorMssg as it
    ''' was. Each value becomes text through VB's implicit conversion: a Boolean True is written as
    ''' "True" and an Integer 60 as "60", forms that LoadSettings converts back.
    ''' </summary>
    Private Sub SaveSettings(ByVal configFilePath As String, Optional ByRef ErrorMssg As String = "")
        Try
            Dim sessionXMLDocument = New XmlDocument
            'If File Exist, load the file
            If File.Exists(configFilePath) Then
                sessionXMLDocument.Load(configFilePath)

                ' Create nodes
                Dim settingsNode As XmlNode = sessionXMLDocument.DocumentElement.SelectSingleNode("/ConfigFile/Settings")
                ' settingsNode is Nothing when the file has no /ConfigFile/Settings element. The
                ' new elements are still built, but the first AppendChild then throws
                ' NullReferenceException, so the Catch sets ErrorMssg and the file is never saved.
                Dim DontUpdateHistoryTableElement As XmlElement = sessionXMLDocument.CreateElement("DontUpdateHistoryTable")
                DontUpdateHistoryTableElement.InnerText = Me.DontUpdateHistoryTable
                Dim LSConsoleTimeoutElement As XmlElement = sessionXMLDocument.CreateElement("LSConsoleTimeout")
                LSConsoleTimeoutElement.InnerText = Me.LSConsoleTimeout
                Dim LSConsoleNumberoftryElement As XmlElement = sessionXMLDocument.CreateElement("LSConsoleNumberoftry")
                LSConsoleNumberoftryElement.InnerText = Me.LSConsoleNumberoftry
                Dim SetConfigFilePathForLSConsoleElement As XmlElement = sessionXMLDocument.CreateElement("SetConfigFilePathForLSConsole")
                SetConfigFilePathForLSConsoleElement.InnerText = Me.SetConfigFilePathForLSConsole
                Dim ForceUpdateToQuickBooksElement As XmlElement = sessionXMLDocument.CreateElement("ForceUpdateToQuickBooks")
                ForceUpdateToQuickBooksElement.InnerText = Me.ForceUpdateToQuickBooks
                Dim SortRecordsBySeqNumElement As XmlElement = sessionXMLDocument.CreateElement("SortRecordsBySeqNum")
                SortRecordsBySeqNumElement.InnerText = Me.SortRecordsBySeqNum
                Dim CreateTablesFromScratchElement As XmlElement = sessionXMLDocument.CreateElement("CreateTablesFromScratch")
                CreateTablesFromScratchElement.InnerText = Me.CreateTablesFromScratch
                Dim PrintCustomFieldNameElement As XmlElement = sessionXMLDocument.CreateElement("PrintCustomFieldName")
                PrintCustomFieldNameElement.InnerText = Me.PrintCustomFieldName
                Dim KillQuickBooksBeforeRunTaskElement As XmlElement = sessionXMLDocument.CreateElement("KillQuickBooksBeforeRunTask")
                KillQuickBooksBeforeRunTaskElement.InnerText = Me.KillQuickBooksBeforeRunTask
                Dim CreateSDKCoreLogFileOnEachTaskRunElement As XmlElement = sessionXMLDocument.CreateElement("CreateSDKCoreLogFileOnEachTaskRun")
                CreateSDKCoreLogFileOnEachTaskRunElement.InnerText = Me.CreateSDKCoreLogFileOnEachTaskRun
                Dim PopulateMultiThreadingElement As XmlElement = sessionXMLDocument.CreateElement("PopulateMultiThreading")
                PopulateMultiThreadingElement.InnerText = Me.PopulateMultiThreading
                Dim WelcomeWindowsElement As XmlElement = sessionXMLDocument.CreateElement("WelcomeWindows")
                WelcomeWindowsElement.InnerText = Me.WelcomeWindows
                Dim DoNotCheckForUpdateElement As XmlElement = sessionXMLDocument.CreateElement("DoNotCheckForUpdate")
                DoNotCheckForUpdateElement.InnerText = Me.DoNotCheckForUpdate
                Dim SupportUserDataFieldElement As XmlElement = sessionXMLDocument.CreateElement("SupportUserDataField")
                SupportUserDataFieldElement.InnerText = Me.SupportUserDataField
                Dim SaveXmlRsRefreshTaskElement As XmlElement = sessionXMLDocument.CreateElement("SaveXmlRsRefreshTask")
                SaveXmlRsRefreshTaskElement.InnerText = Me.SaveXmlRsRefreshTask
                Dim SaveXmlRsUpdateTaskElement As XmlElement = sessionXMLDocument.CreateElement("SaveXmlRsUpdateTask")
                SaveXmlRsUpdateTaskElement.InnerText = Me.SaveXmlRsUpdateTask
                Dim SaveXmlRsQuickBooksReportElement As XmlElement = sessionXMLDocument.CreateElement("SaveXmlRsQuickBooksReport")
                SaveXmlRsQuickBooksReportElement.InnerText = Me.SaveXmlRsQuickBooksReport
                Dim SaveXmlRsPopulateTaskElement As XmlElement = sessionXMLDocument.CreateElement("SaveXmlRsPopulateTask")
                SaveXmlRsPopulateTaskElement.InnerText = Me.SaveXmlRsPopulateTask
                Dim QuantityOfRecordsToRqPerQueryElement As XmlElement = sessionXMLDocument.CreateElement("QuantityOfRecordsToRqPerQuery")
                QuantityOfRecordsToRqPerQueryElement.InnerText = Me.QuantityOfRecordsToRqPerQuery
                Dim AppendXmlResponseOnFileElement As XmlElement = sessionXMLDocument.CreateElement("AppendXmlResponseOnFile")
                AppendXmlResponseOnFileElement.InnerText = Me.AppendXmlResponseOnFile
                Dim SetOperationFieldToNULLElement As XmlElement = sessionXMLDocument.CreateElement("SetOperationFieldToNULL")
                SetOperationFieldToNULLElement.InnerText = Me.SetOperationFieldToNULL
                Dim SetOperationFieldToResultElement As XmlElement = sessionXMLDocument.CreateElement("SetOperationFieldToResult")
                SetOperationFieldToResultElement.InnerText = Me.SetOperationFieldToResult
                Dim SetLSDataQBAddedQBUpdatedElement As XmlElement = sessionXMLDocument.CreateElement("SetLSDataQBAddedQBUpdated")
                SetLSDataQBAddedQBUpdatedElement.InnerText = Me.SetLSDataQBAddedQBUpdated
                Dim RunningOnTerminalServerElement As XmlElement = sessionXMLDocument.CreateElement("RunningOnTerminalServer")
                RunningOnTerminalServerElement.InnerText = Me.RunningOnTerminalServer
                Dim SetWaitingToConnectToQuickBooksThreadElement As XmlElement = sessionXMLDocument.CreateElement("SetWaitingToConnectToQuickBooksThread")
                SetWaitingToConnectToQuickBooksThreadElement.InnerText = Me.SetWaitingToConnectToQuickBooksThread
                Dim SendDeletedRecordsToDatabaseElement As XmlElement = sessionXMLDocument.CreateElement("SendDeletedRecordsToDatabase")
                SendDeletedRecordsToDatabaseElement.InnerText = Me.SendDeletedRecordsToDatabase
                Dim HandlesDeletedTxnFromQBElement As XmlElement = sessionXMLDocument.CreateElement("HandlesDeletedTxnFromQB")
                HandlesDeletedTxnFromQBElement.InnerText = Me.HandlesDeletedTxnFromQB
                Dim IncludeItemsAndLinkedTxnsElement As XmlElement = sessionXMLDocument.CreateElement("IncludeItemsAndLinkedTxns")
                IncludeItemsAndLinkedTxnsElement.InnerText = Me.IncludeItemsAndLinkedTxns
                Dim DeleteDeletedRecordsFromDatabaseElement As XmlElement = sessionXMLDocument.CreateElement("DeleteDeletedRecordsFromDatabase")
                DeleteDeletedRecordsFromDatabaseElement.InnerText = Me.DeleteDeletedRecordsFromDatabase
                Dim AddExtraLoggingToSDKCoreElement As XmlElement = sessionXMLDocument.CreateElement("AddExtraLoggingToSDKCore")
                AddExtraLoggingToSDKCoreElement.InnerText = Me.AddExtraLoggingToSDKCore
                Dim KillQuickBooksTaskElement As XmlElement = sessionXMLDocument.CreateElement("KillQuickBooksTask")
                KillQuickBooksTaskElement.InnerText = Me.KillQuickBooksTask
                Dim KillQuickBooksTaskTimeoutElement As XmlElement = sessionXMLDocument.CreateElement("KillQuickBooksTaskTimeout")
                KillQuickBooksTaskTimeoutElement.InnerText = Me.KillQuickBooksTaskTimeout

                ' The entries are joined with a "-" after each one, so entries "A" and "B" give
                ' "A-B-" and an empty list gives an empty string. LoadSettings splits on "-", so
                ' an entry's text must not itself contain "-".
                Dim ShortCutListString = ""
                For Each item In ShortCutList
                    ' SetShortCutBound runs before ShortCutBound is read on the next line, so the
                    ' value written is whatever that call has just set on the item.
                    item.SetShortCutBound()
                    ShortCutListString += item.ShortCutBound + "-"
                Next
                Dim ShortCutsElement As XmlElement = sessionXMLDocument.CreateElement("ShortCuts")
                ' An empty string here becomes an empty element, which LoadSettings replaces with
                ' the eight default shortcuts.
                ShortCutsElement.InnerText = ShortCutListString


                'Append all done
                settingsNode.AppendChild(DontUpdateHistoryTableElement)
                settingsNode.AppendChild(LSConsoleTimeoutElement)
                settingsNode.AppendChild(LSConsoleNumberoftryElement)
                settingsNode.AppendChild(SetConfigFilePathForLSConsoleElement)
                settingsNode.AppendChild(ForceUpdateToQuickBooksElement)
                settingsNode.AppendChild(SortRecordsBySeqNumElement)
                settingsNode.AppendChild(CreateTablesFromScratchElement)
                settingsNode.AppendChild(PrintCustomFieldNameElement)
                settingsNode.AppendChild(KillQuickBooksBeforeRunTaskElement)
                settingsNode.AppendChild(CreateSDKCoreLogFileOnEachTaskRunElement)
                settingsNode.AppendChild(PopulateMultiThreadingElement)
                settingsNode.AppendChild(WelcomeWindowsElement)
                settingsNode.AppendChild(DoNotCheckForUpdateElement)
                settingsNode.AppendChild(SupportUserDataFieldElement)
                settingsNode.AppendChild(SaveXmlRsRefreshTaskElement)
                settingsNode.AppendChild(SaveXmlRsUpdateTaskElement)
                settingsNode.AppendChild(SaveXmlRsQuickBooksReportElement)
                settingsNode.AppendChild(SaveXmlRsPopulateTaskElement)
                settingsNode.AppendChild(QuantityOfRecordsToRqPerQueryElement)
                settingsNode.AppendChild(AppendXmlResponseOnFileElement)
                settingsNode.AppendChild(SetOperationFieldToNULLElement)
                settingsNode.AppendChild(SetOperationFieldToResultElement)
                settingsNode.AppendChild(SetLSDataQBAddedQBUpdatedElement)
                settingsNode.AppendChild(RunningOnTerminalServerElement)
                settingsNode.AppendChild(SetWaitingToConnectToQuickBooksThreadElement)
                settingsNode.AppendChild(SendDeletedRecordsToDatabaseElement)
                settingsNode.AppendChild(HandlesDeletedTxnFromQBElement)
                settingsNode.AppendChild(IncludeItemsAndLinkedTxnsElement)
                settingsNode.AppendChild(DeleteDeletedRecordsFromDatabaseElement)
                settingsNode.AppendChild(AddExtraLoggingToSDKCoreElement)
                settingsNode.AppendChild(KillQuickBooksTaskElement)
                settingsNode.AppendChild(KillQuickBooksTaskTimeoutElement)
                ' Elements land in the file in the order appended, ending with ShortCuts.
                ' LoadSettings finds each one by name, so this order does not matter for reading.
                settingsNode.AppendChild(ShortCutsElement)
                'Save file
                sessionXMLDocument.Save(configFilePath)

                ' Reached only after the document is saved, so a message the caller passed in is
                ' cleared on success.
                ErrorMssg = ""
            End If
        Catch ex As Exception
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "SaveSettings:" + ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the first Settings element of the file into the fields. A missing file changes nothing
    ''' and sets no message. With no Settings element, Item(0) is Nothing and the first line throws,
    ''' so the Catch sets ErrorMssg and neither the fields nor ShortCutList change.
    ''' </summary>
    Private Sub LoadSettings(ByVal configFilePath As String, Optional ByRef ErrorMssg As String = "")
        Try
            If File.Exists(configFilePath) Then
                Dim configXMLDoc = New XmlDocument
                configXMLDoc.Load(configFilePath)
                ' Only Item(0) is ever used, so if the file held several Settings elements the
                ' later ones would be ignored.
                Dim settingsNode As XmlNodeList = configXMLDoc.DocumentElement.SelectNodes("/ConfigFile/Settings")

                ' Each setting is read only when its element exists; otherwise the field keeps its
                ' current value. Boolean fields take the text through VB's implicit conversion, so
                ' "True" and "False" from SaveSettings convert back. Text that won't convert
                ' throws into the outer Catch, which skips all later lines, so the settings after
                ' it and the shortcut list keep their old values.
                If settingsNode.Item(0).SelectSingleNode("DontUpdateHistoryTable") IsNot Nothing Then DontUpdateHistoryTable = settingsNode.Item(0).SelectSingleNode("DontUpdateHistoryTable").InnerText
                ' CInt turns "60" into 60; non-numeric text throws into the outer Catch as
                ' described above.
                If settingsNode.Item(0).SelectSingleNode("LSConsoleTimeout") IsNot Nothing Then LSConsoleTimeout = CInt(settingsNode.Item(0).SelectSingleNode("LSConsoleTimeout").InnerText)
                If settingsNode.Item(0).SelectSingleNode("LSConsoleNumberoftry") IsNot Nothing Then LSConsoleNumberoftry = CInt(settingsNode.Item(0).SelectSingleNode("LSConsoleNumberoftry").InnerText)
                If settingsNode.Item(0).SelectSingleNode("SetConfigFilePathForLSConsole") IsNot Nothing Then SetConfigFilePathForLSConsole = settingsNode.Item(0).SelectSingleNode("SetConfigFilePathForLSConsole").InnerText
                If settingsNode.Item(0).SelectSingleNode("ForceUpdateToQuickBooks") IsNot Nothing Then ForceUpdateToQuickBooks = settingsNode.Item(0).SelectSingleNode("ForceUpdateToQuickBooks").InnerText
                If settingsNode.Item(0).SelectSingleNode("SortRecordsBySeqNum") IsNot Nothing Then SortRecordsBySeqNum = settingsNode.Item(0).SelectSingleNode("SortRecordsBySeqNum").InnerText
                If settingsNode.Item(0).SelectSingleNode("CreateTablesFromScratch") IsNot Nothing Then CreateTablesFromScratch = settingsNode.Item(0).SelectSingleNode("CreateTablesFromScratch").InnerText
                If settingsNode.Item(0).SelectSingleNode("PrintCustomFieldName") IsNot Nothing Then PrintCustomFieldName = settingsNode.Item(0).SelectSingleNode("PrintCustomFieldName").InnerText
                If settingsNode.Item(0).SelectSingleNode("KillQuickBooksBeforeRunTask") IsNot Nothing Then KillQuickBooksBeforeRunTask = settingsNode.Item(0).SelectSingleNode("KillQuickBooksBeforeRunTask").InnerText
                If settingsNode.Item(0).SelectSingleNode("CreateSDKCoreLogFileOnEachTaskRun") IsNot Nothing Then CreateSDKCoreLogFileOnEachTaskRun = settingsNode.Item(0).SelectSingleNode("CreateSDKCoreLogFileOnEachTaskRun").InnerText
                If settingsNode.Item(0).SelectSingleNode("PopulateMultiThreading") IsNot Nothing Then PopulateMultiThreading = settingsNode.Item(0).SelectSingleNode("PopulateMultiThreading").InnerText
                If settingsNode.Item(0).SelectSingleNode("WelcomeWindows") IsNot Nothing Then WelcomeWindows = settingsNode.Item(0).SelectSingleNode("WelcomeWindows").InnerText
                If settingsNode.Item(0).SelectSingleNode("DoNotCheckForUpdate") IsNot Nothing Then DoNotCheckForUpdate = settingsNode.Item(0).SelectSingleNode("DoNotCheckForUpdate").InnerText
                If settingsNode.Item(0).SelectSingleNode("SupportUserDataField") IsNot Nothing Then SupportUserDataField = settingsNode.Item(0).SelectSingleNode("SupportUserDataField").InnerText
                If settingsNode.Item(0).SelectSingleNode("SaveXmlRsRefreshTask") IsNot Nothing Then SaveXmlRsRefreshTask = settingsNode.Item(0).SelectSingleNode("SaveXmlRsRefreshTask").InnerText
                If settingsNode.Item(0).SelectSingleNode("SaveXmlRsUpdateTask") IsNot Nothing Then SaveXmlRsUpdateTask = settingsNode.Item(0).SelectSingleNode("SaveXmlRsUpdateTask").InnerText
                If settingsNode.Item(0).SelectSingleNode("SaveXmlRsQuickBooksReport") IsNot Nothing Then SaveXmlRsQuickBooksReport = settingsNode.Item(0).SelectSingleNode("SaveXmlRsQuickBooksReport").InnerText
                If settingsNode.Item(0).SelectSingleNode("SaveXmlRsPopulateTask") IsNot Nothing Then SaveXmlRsPopulateTask = settingsNode.Item(0).SelectSingleNode("SaveXmlRsPopulateTask").InnerText
                ' Assigned without CInt; the implicit conversion gives the same result for numeric
                ' text.
                If settingsNode.Item(0).SelectSingleNode("QuantityOfRecordsToRqPerQuery") IsNot Nothing Then QuantityOfRecordsToRqPerQuery = settingsNode.Item(0).SelectSingleNode("QuantityOfRecordsToRqPerQuery").InnerText
                If settingsNode.Item(0).SelectSingleNode("AppendXmlResponseOnFile") IsNot Nothing Then AppendXmlResponseOnFile = settingsNode.Item(0).SelectSingleNode("AppendXmlResponseOnFile").InnerText
                If settingsNode.Item(0).SelectSingleNode("SetOperationFieldToNULL") IsNot Nothing Then SetOperationFieldToNULL = settingsNode.Item(0).SelectSingleNode("SetOperationFieldToNULL").InnerText
                If settingsNode.Item(0).SelectSingleNode("SetOperationFieldToResult") IsNot Nothing Then SetOperationFieldToResult = settingsNode.Item(0).SelectSingleNode("SetOperationFieldToResult").InnerText
                If settingsNode.Item(0).SelectSingleNode("SetLSDataQBAddedQBUpdated") IsNot Nothing Then SetLSDataQBAddedQBUpdated = settingsNode.Item(0).SelectSingleNode("SetLSDataQBAddedQBUpdated").InnerText
                If settingsNode.Item(0).SelectSingleNode("RunningOnTerminalServer") IsNot Nothing Then RunningOnTerminalServer = settingsNode.Item(0).SelectSingleNode("RunningOnTerminalServer").InnerText
                If settingsNode.Item(0).SelectSingleNode("SetWaitingToConnectToQuickBooksThread") IsNot Nothing Then SetWaitingToConnectToQuickBooksThread = settingsNode.Item(0).SelectSingleNode("SetWaitingToConnectToQuickBooksThread").InnerText
                If settingsNode.Item(0).SelectSingleNode("SendDeletedRecordsToDatabase") IsNot Nothing Then SendDeletedRecordsToDatabase = settingsNode.Item(0).SelectSingleNode("SendDeletedRecordsToDatabase").InnerText
                If settingsNode.Item(0).SelectSingleNode("HandlesDeletedTxnFromQB") IsNot Nothing Then HandlesDeletedTxnFromQB = settingsNode.Item(0).SelectSingleNode("HandlesDeletedTxnFromQB").InnerText
                If settingsNode.Item(0).SelectSingleNode("IncludeItemsAndLinkedTxns") IsNot Nothing Then IncludeItemsAndLinkedTxns = settingsNode.Item(0).SelectSingleNode("IncludeItemsAndLinkedTxns").InnerText
                If settingsNode.Item(0).SelectSingleNode("DeleteDeletedRecordsFromDatabase") IsNot Nothing Then DeleteDeletedRecordsFromDatabase = settingsNode.Item(0).SelectSingleNode("DeleteDeletedRecordsFromDatabase").InnerText
                If settingsNode.Item(0).SelectSingleNode("AddExtraLoggingToSDKCore") IsNot Nothing Then AddExtraLoggingToSDKCore = settingsNode.Item(0).SelectSingleNode("AddExtraLoggingToSDKCore").InnerText
                If settingsNode.Item(0).SelectSingleNode("KillQuickBooksTask") IsNot Nothing Then KillQuickBooksTask = settingsNode.Item(0).SelectSingleNode("KillQuickBooksTask").InnerText
                ' The last setting read before the shortcuts, so the list below is rebuilt only
                ' when every setting above converted.
                If settingsNode.Item(0).SelectSingleNode("KillQuickBooksTaskTimeout") IsNot Nothing Then KillQuickBooksTaskTimeout = settingsNode.Item(0).SelectSingleNode("KillQuickBooksTaskTimeout").InnerText


                ' A fresh list replaces the old one, so repeated loads do not pile entries onto
                ' the previous list.
                ShortCutList = New List(Of ShortCut)
                Dim ShortCutListString = ""
                Dim shortCutValuesArray() As String
                ' The inner Try makes any failure reading the ShortCuts element fall back to the
                ' defaults instead of aborting the load.
                Try
                    If settingsNode.Item(0).SelectSingleNode("ShortCuts") IsNot Nothing Then ShortCutListString = settingsNode.Item(0).SelectSingleNode("ShortCuts").InnerText
                    ' A missing or empty ShortCuts element gets the default list. It has eight
                    ' entries named ShortCut 1 to ShortCut 8 in that order, each of four
                    ' colon-separated parts and each ended by "-", the same shape SaveSettings
                    ' writes.
                    If ShortCutListString = "" Then ShortCutListString = "ShortCut 1:Light Blue:Open Help File:None-ShortCut 2:Orange:Activate License:None-ShortCut 3:Green:Add Company File:None-ShortCut 4:Orange:Add Database:None-ShortCut 5:Dark Blue:Add Task:None-ShortCut 6:None:None:None-ShortCut 7:Black:Open Log Files:None-ShortCut 8:Black:Settings:None-"
                Catch ex As Exception
                    ' This is the same default text as above; the two literals must be changed
                    ' together or the two fallback paths would load different lists.
                    ShortCutListString = "ShortCut 1:Light Blue:Open Help File:None-ShortCut 2:Orange:Activate License:None-ShortCut 3:Green:Add Company File:None-ShortCut 4:Orange:Add Database:None-ShortCut 5:Dark Blue:Add Task:None-ShortCut 6:None:None:None-ShortCut 7:Black:Open Log Files:None-ShortCut 8:Black:Settings:None-"
                End Try

                ' Split keeps the empty piece after the trailing "-": "A-B-" gives "A", "B" and
                ' "", and the empty one is skipped on the next line.
                shortCutValuesArray = Split(ShortCutListString, "-")
                For Each str As String In shortCutValuesArray
                    If str = "" Then Continue For
                    ' Each entry has its own Try, so an entry for which ShortCutSplitter throws is
                    ' dropped silently and the rest still load. The list then has fewer entries
                    ' and every later one moves down a position, so GetShortCutButtonByName finds
                    ' it under the previous name.
                    Try
                        Dim ShortCutItem As New ShortCut()
                        ShortCutItem.ShortCutSplitter(str)
                        ShortCutList.Add(ShortCutItem)
                    Catch ex As Exception
                    End Try

                Next
            End If
        Catch ex As Exception
            ' Reached by a missing Settings element or a setting whose text won't convert; fields
            ' read before the failure keep their new values.
            ErrorMssg = ex.Message
            gLog.LogEntry(gError, "LoadSettings:" + ex.Message, "IxlaTraDLL", False)
        End Try
    End Sub
End Class
