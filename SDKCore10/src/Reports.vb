Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Enumerations
Imports IxlaTra
Imports SDKDB10
Imports LSEmailNotification


''' <summary>
''' Holds two lists of reports. reportFixedList is the catalogue of every report the user can pick,
''' built once in code. reportListToRun holds the reports the user has chosen, and it is the only
''' list that Save writes to and Load reads from ConfigReport.xml.
''' </summary>
Public Class Reports
    ''' <summary>
    ''' Besides naming the element that Save writes under ConfigReport, this value is the first
    ''' argument of every NewError call in the class, so errors raised by any of these methods are
    ''' reported under the same class name.
    ''' </summary>
    Public Const ClassName As String = "Reports"

    Public Event StatusEvent(ByVal _Status As String)
    Public Event CancelEvent()

    ''' <summary>
    ''' Public and replaced with a new list by Load whenever the config file exists. Code holding
    ''' the old reference keeps the old contents.
    ''' </summary>
    Public reportListToRun As New List(Of Report)

    ''' <summary>
    ''' Filled only by SetReportList, and only while it is empty, so it is built once per Reports
    ''' instance.
    ''' </summary>
    Dim reportFixedList As New List(Of Report)

    ''' <summary>
    ''' Builds the catalogue on the first call and then returns the same list instance every time,
    ''' so changes a caller makes to it are seen by every later caller.
    ''' </summary>
    Public Function GetReportList() As List(Of Report)
        ' SetReportList does nothing once the catalogue holds any entry, so calling it on every
        ' request costs only a Count check after the first call. Example: the first call adds up
        ' to 89 catalogue entries. A second call finds Count above zero and returns at once, and
        ' the same list object is handed back.
        SetReportList()
        Return reportFixedList
    End Function

    ''' <summary>
    ''' Copies titles, row and column counts, group, type, name, filter values and all Allows flags
    ''' from oldObj onto newObj. ReportDisplayName, DatabaseTableName, NumberOfDayInChunk,
    ''' AppendReportToExistingTables and DeleteExistingDataFirst are not copied, so newObj keeps its
    ''' own values for these.
    ''' </summary>
    Public Sub Clone(ByRef newObj As Report, oldObj As Report)
        Try
            ' oldObj must not be Nothing and must carry a ReportFilters object. Otherwise a read
            ' here or in the filter block throws, the Catch only logs it, and the caller gets no
            ' sign that newObj was copied only in part.
            newObj.ReportTitle = oldObj.ReportTitle
            newObj.ReportSubtitle = oldObj.ReportSubtitle
            newObj.ReportBasisRs = oldObj.ReportBasisRs
            newObj.NumRows = oldObj.NumRows
            newObj.NumColumns = oldObj.NumColumns
            newObj.NumColTitleRows = oldObj.NumColTitleRows

            newObj.ReportGroup = oldObj.ReportGroup
            newObj.ReportType = oldObj.ReportType
            ' ReportGroup, ReportType and ReportName are copied together, so newObj still points
            ' at the same catalogue entry. GetFixedReportByReportName called with
            ' newObj.ReportName therefore finds the same entry it would find for oldObj.
            newObj.ReportName = oldObj.ReportName

            ' Copy the report filters into a new filter object
            Dim newFilter As New ReportFilter
            ' Starting from a new ReportFilter means any filter field not assigned in this block
            ' takes the ReportFilter default, not newObj's earlier value. NumberOfDayInChunk,
            ' AppendReportToExistingTables and DeleteExistingDataFirst live on the filter (Save
            ' reads them from filt) and are not assigned here. After Clone they therefore hold
            ' whatever a new ReportFilter starts with.
            newFilter.FromReportDate = oldObj.ReportFilters.FromReportDate
            newFilter.ToReportDate = oldObj.ReportFilters.ToReportDate
            newFilter.AsOfToday = oldObj.ReportFilters.AsOfToday
            newFilter.ReportDateMacro = oldObj.ReportFilters.ReportDateMacro
            newFilter.RunPassedDays = oldObj.ReportFilters.RunPassedDays
            newFilter.UseStandardizeColumns = oldObj.ReportFilters.UseStandardizeColumns
            newFilter.AccountTypeFilter = oldObj.ReportFilters.AccountTypeFilter
            newFilter.AccountListIDList = oldObj.ReportFilters.AccountListIDList
            newFilter.AccountFullNameList = oldObj.ReportFilters.AccountFullNameList
            newFilter.AccountListIDWithChildren = oldObj.ReportFilters.AccountListIDWithChildren
            newFilter.AccountFullNameWithChildren = oldObj.ReportFilters.AccountFullNameWithChildren
            newFilter.EntityTypeFilter = oldObj.ReportFilters.EntityTypeFilter
            newFilter.EntityListIDList = oldObj.ReportFilters.EntityListIDList
            newFilter.EntityFullNameList = oldObj.ReportFilters.EntityFullNameList
            newFilter.EntityListIDWithChildren = oldObj.ReportFilters.EntityListIDWithChildren
            newFilter.EntityFullNameWithChildren = oldObj.ReportFilters.EntityFullNameWithChildren
            newFilter.ItemTypeFilter = oldObj.ReportFilters.ItemTypeFilter
            newFilter.ItemListIDList = oldObj.ReportFilters.ItemListIDList
            newFilter.ItemFullNameList = oldObj.ReportFilters.ItemFullNameList
            newFilter.ItemListIDWithChildren = oldObj.ReportFilters.ItemListIDWithChildren
            newFilter.ItemFullNameWithChildren = oldObj.ReportFilters.ItemFullNameWithChildren

            newFilter.ClassListIDList = oldObj.ReportFilters.ClassListIDList
            newFilter.ClassFullNameList = oldObj.ReportFilters.ClassFullNameList
            newFilter.ClassListIDWithChildren = oldObj.ReportFilters.ClassListIDWithChildren
            newFilter.ClassFullNameWithChildren = oldObj.ReportFilters.ClassFullNameWithChildren
            newFilter.TxnTypeFilterList = oldObj.ReportFilters.TxnTypeFilterList
            newFilter.FromReportModifiedDate = oldObj.ReportFilters.FromReportModifiedDate
            newFilter.ToReportModifiedDate = oldObj.ReportFilters.ToReportModifiedDate
            newFilter.ReportModifiedDateRangeMacro = oldObj.ReportFilters.ReportModifiedDateRangeMacro
            newFilter.FiscalYear = oldObj.ReportFilters.FiscalYear
            newFilter.BudgetCriterion = oldObj.ReportFilters.BudgetCriterion
            newFilter.SummarizeBudgetColumnsBy = oldObj.ReportFilters.SummarizeBudgetColumnsBy
            newFilter.SummarizeBudgetRowsBy = oldObj.ReportFilters.SummarizeBudgetRowsBy
            newFilter.ReportDetailLevelFilter = oldObj.ReportFilters.ReportDetailLevelFilter
            newFilter.ReportPostingStatusFilter = oldObj.ReportFilters.ReportPostingStatusFilter

            newFilter.IncludeColumn = oldObj.ReportFilters.IncludeColumn
            newFilter.IncludeAccounts = oldObj.ReportFilters.IncludeAccounts
            newFilter.IncludeSubcolumns = oldObj.ReportFilters.IncludeSubcolumns
            newFilter.ReportAsOf = oldObj.ReportFilters.ReportAsOf
            newFilter.SummarizeRowsBy = oldObj.ReportFilters.SummarizeRowsBy
            newFilter.SummarizeColumnsBy = oldObj.ReportFilters.SummarizeColumnsBy
            newFilter.ReturnRows = oldObj.ReportFilters.ReturnRows
            newFilter.ReturnColumns = oldObj.ReportFilters.ReturnColumns
            newFilter.ReportBasis = oldObj.ReportFilters.ReportBasis
            newFilter.ReportCalendar = oldObj.ReportFilters.ReportCalendar

            newFilter.RowCategoryNotToQueryList = oldObj.ReportFilters.RowCategoryNotToQueryList
            ' The new filter is attached only after every filter field has been read. If reading
            ' oldObj's filter throws part way, newObj keeps its previous filter object untouched
            ' and the Allows flags below are not copied either.
            newObj.ReportFilters = newFilter

            ' The flags are copied as stored on oldObj and are not recomputed from ReportType with
            ' SetAllowFilterbyReportType. A report loaded from the config file therefore passes
            ' its saved flags on unchanged, even if the catalogue rules for its type now give
            ' different ones.
            newObj.AllowsReportAccountFilter = oldObj.AllowsReportAccountFilter
            newObj.AllowsReportEntityFilter = oldObj.AllowsReportEntityFilter
            newObj.AllowsReportItemFilter = oldObj.AllowsReportItemFilter
            newObj.AllowsReportClassFilter = oldObj.AllowsReportClassFilter
            newObj.AllowsReportTxnTypeFilter = oldObj.AllowsReportTxnTypeFilter

            newObj.AllowsReportDetailLevelFilter = oldObj.AllowsReportDetailLevelFilter
            newObj.AllowsReportPostingStatusFilter = oldObj.AllowsReportPostingStatusFilter
            newObj.AllowsIncludeColumn = oldObj.AllowsIncludeColumn
            newObj.AllowsIncludeAccounts = oldObj.AllowsIncludeAccounts
            newObj.AllowsIncludeSubcolumns = oldObj.AllowsIncludeSubcolumns

            newObj.AllowsReportAsOf = oldObj.AllowsReportAsOf
            newObj.AllowsBudgetCriterion = oldObj.AllowsBudgetCriterion
            newObj.AllowsSummarizeBudgetColumnsBy = oldObj.AllowsSummarizeBudgetColumnsBy
            newObj.AllowsSummarizeBudgetRowsBy = oldObj.AllowsSummarizeBudgetRowsBy


            newObj.AllowsSummarizeRowsBy = oldObj.AllowsSummarizeRowsBy
            newObj.AllowsSummarizeColumnsBy = oldObj.AllowsSummarizeColumnsBy
            newObj.AllowsReportBasis = oldObj.AllowsReportBasis
            newObj.AllowsReportCalendar = oldObj.AllowsReportCalendar
            newObj.AllowsReturnRows = oldObj.AllowsReturnRows
            newObj.AllowsReturnColumns = oldObj.AllowsReturnColumns
        Catch ex As Exception
            ' On failure, only the fields assigned before the error are copied. newObj is left
            ' part filled and the error is only logged.
            glog.LogEntry(gError, "CloneReport: " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first report whose display name matches, or Nothing when none does. Load relies
    ''' on the Nothing result to tell a new report from a duplicate.
    ''' </summary>
    Public Function GetReportToRunByDisplayName(_reportDisplayName As String) As Report
        Try
            ' The search is linear in list order. When several reports share a display name, only
            ' the earliest one can ever be returned. The names are compared with the plain string
            ' = operator and nothing is trimmed, so "Sales" and "Sales " are different names here.
            For Each r In reportListToRun
                If r.ReportDisplayName = _reportDisplayName Then Return r
            Next

            Return Nothing
        Catch ex As Exception
            ' This is reached only if the enumeration itself fails, for example when
            ' reportListToRun is changed while the loop runs. The caller then gets Nothing, the
            ' same result as a name that is not in the list.
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "GetReportByReportName", ex.Message, "")

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches reportFixedList as it stands and does not build it, so it finds nothing until
    ''' GetReportList has run once. When no match is found, or on error, it returns a new empty
    ''' Report rather than Nothing.
    ''' </summary>
    Public Function GetFixedReportByReportName(_enumReportName As qbReportName) As Report
        Try
            ' The match is on ReportName alone. SetReportList uses each report name number once,
            ' so at most one entry can match. The object returned is the catalogue entry itself,
            ' so a caller that changes it changes what every later caller of GetReportList sees.
            For Each r In reportFixedList
                If r.ReportName = _enumReportName Then Return r
            Next

            ' A miss returns a Report holding only its constructor defaults. A caller that needs
            ' to tell a miss from a hit must compare the returned ReportName with the one it asked
            ' for, because the result is never Nothing.
            Return New Report
        Catch ex As Exception
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "GetReportByReportName", ex.Message, "")

            Return New Report
        End Try
    End Function

    ''' <summary>
    ''' Writes every report in reportListToRun in three stages. An XmlWriter builds an empty
    ''' ConfigReport/Reports skeleton in a .tmp file, and XmlDocument reloads it and adds one Report
    ''' element per report. The finished file is then copied over ConfigReport.xml. Each report must
    ''' have a ReportFilters object whose list properties are not Nothing, since their Count is read
    ''' unconditionally. One bad report aborts the whole save.
    ''' </summary>
    Public Sub Save()
        Dim doc As New XmlDocument
        Try
            ' Load reads the same path, so the two strings must stay identical.
            Dim configReportFile As String = appDataPath + "\IxlaTra\IxlaTraDesktop\ConfigReport.xml"

            ' Indent applies only to the skeleton written by this XmlWriter. The final file is
            ' written later by doc.Save, which formats the document in its own way.
            Dim xmlSettings As New XmlWriterSettings()
            xmlSettings.Indent = True

            ' The new document is built in a temporary file next to the config file, and the old
            ' file is replaced only once the whole document has been saved.
            Dim tempReportFile As String = configReportFile & ".tmp"
            ' A .tmp file left behind by an earlier save that failed after the skeleton stage is
            ' removed here, so each save starts its temporary file from nothing.
            If System.IO.File.Exists(tempReportFile) Then System.IO.File.Delete(tempReportFile)
            Dim writer As XmlWriter = XmlWriter.Create(tempReportFile, xmlSettings)

            ' The skeleton is just the XML declaration, a ConfigReport root and one empty Reports
            ' element. All report content is added later through the XmlDocument, not through this
            ' writer.
            writer.WriteStartDocument()
            writer.WriteStartElement("ConfigReport")
            ' The element is named from ClassName ("Reports"). Both the lookup below and Load's
            ' XPath "/ConfigReport/Reports/Report" depend on it, so changing ClassName changes the
            ' file format.
            writer.WriteStartElement(ClassName)

            ' Closing the Reports element with no children leaves the empty node that the
            ' SelectSingleNode lookup below must find. If no Reports element were written, that
            ' lookup would return Nothing and the first AppendChild on it would throw.
            writer.WriteEndElement()        'classname
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()

            ' The skeleton written by XmlWriter is read back so that XmlDocument can add the
            ' report nodes. writer.Close above must run first so the file is complete before it is
            ' loaded.
            If IO.File.Exists(tempReportFile) Then
                doc.Load(tempReportFile)

                ' This is the Reports element written just above. Each Report element is appended
                ' under it in reportListToRun order.
                Dim docReportGroup As XmlNode = doc.DocumentElement.SelectSingleNode("/ConfigReport/Reports")

                ' Reports are written in list order, and duplicates are not filtered here. If two
                ' reports share a display name, both are written, and Load later keeps only the
                ' first and sets its duplicate flag. An empty reportListToRun produces a file with
                ' an empty Reports element, which Load reads back as an empty list.
                For Each report As Report In reportListToRun

                    ' The child elements are all created first and attached to this element only
                    ' in the AppendChild sequence further down. The order of elements in the file
                    ' therefore follows that sequence, not the order in which the nodes are
                    ' created here.
                    Dim subNodeWholeReport As XmlElement = doc.CreateElement("Report")

                    Dim subNodeReportGroup As XmlElement = doc.CreateElement("ReportGroup")
                    ' Values are written through implicit string conversion, and Load converts the
                    ' text back the same way. Every property written here must therefore convert
                    ' to a string and back.
                    subNodeReportGroup.InnerText = report.ReportGroup

                    Dim subNodeReportType As XmlElement = doc.CreateElement("ReportType")
                    ' Booleans are written as "True" or "False". A value of an enum type such as
                    ' ReportType is written as its number, for example "5", not as a member name,
                    ' and that number is the form Load's conversion back accepts.
                    subNodeReportType.InnerText = report.ReportType

                    Dim subNodeReportName As XmlElement = doc.CreateElement("ReportName")
                    subNodeReportName.InnerText = report.ReportName

                    Dim subNodeReportDisplayName As XmlElement = doc.CreateElement("ReportDisplayName")
                    ' Load skips any Report whose ReportDisplayName text is empty. A report with
                    ' an empty display name is written here but is lost the next time the file is
                    ' loaded.
                    subNodeReportDisplayName.InnerText = report.ReportDisplayName

                    Dim subNodeDatabaseTableName As XmlElement = doc.CreateElement("DatabaseTableName")
                    ' DatabaseTableName is saved and read back by Load, but Clone does not copy
                    ' it. It survives a save and load, but not a Clone.
                    subNodeDatabaseTableName.InnerText = report.DatabaseTableName

                    Dim subNodeAllowsReportAccountFilter As XmlElement = doc.CreateElement("AllowsReportAccountFilter")
                    subNodeAllowsReportAccountFilter.InnerText = report.AllowsReportAccountFilter

                    Dim subNodeAllowsReportEntityFilter As XmlElement = doc.CreateElement("AllowsReportEntityFilter")
                    subNodeAllowsReportEntityFilter.InnerText = report.AllowsReportEntityFilter

                    Dim subNodeAllowsReportItemFilter As XmlElement = doc.CreateElement("AllowsReportItemFilter")
                    subNodeAllowsReportItemFilter.InnerText = report.AllowsReportItemFilter

                    Dim subNodeAllowsReportClassFilter As XmlElement = doc.CreateElement("AllowsReportClassFilter")
                    subNodeAllowsReportClassFilter.InnerText = report.AllowsReportClassFilter

                    Dim subNodeAllowsReportTxnTypeFilter As XmlElement = doc.CreateElement("AllowsReportTxnTypeFilter")
                    subNodeAllowsReportTxnTypeFilter.InnerText = report.AllowsReportTxnTypeFilter

                    Dim subNodeAllowsReportDetailLevelFilter As XmlElement = doc.CreateElement("AllowsReportDetailLevelFilter")
                    subNodeAllowsReportDetailLevelFilter.InnerText = report.AllowsReportDetailLevelFilter

                    Dim subNodeAllowsReportPostingStatusFilter As XmlElement = doc.CreateElement("AllowsReportPostingStatusFilter")
                    subNodeAllowsReportPostingStatusFilter.InnerText = report.AllowsReportPostingStatusFilter

                    Dim subNodeAllowsIncludeColumn As XmlElement = doc.CreateElement("AllowsIncludeColumn")
                    subNodeAllowsIncludeColumn.InnerText = report.AllowsIncludeColumn

                    Dim subNodeAllowsIncludeAccounts As XmlElement = doc.CreateElement("AllowsIncludeAccounts")
                    subNodeAllowsIncludeAccounts.InnerText = report.AllowsIncludeAccounts

                    Dim subNodeAllowsIncludeSubcolumns As XmlElement = doc.CreateElement("AllowsIncludeSubcolumns")
                    subNodeAllowsIncludeSubcolumns.InnerText = report.AllowsIncludeSubcolumns

                    Dim subNodeAllowsReportAsOf As XmlElement = doc.CreateElement("AllowsReportAsOf")
                    subNodeAllowsReportAsOf.InnerText = report.AllowsReportAsOf


                    Dim subNodeAllowsBudgetCriterion As XmlElement = doc.CreateElement("AllowsBudgetCriterion")
                    subNodeAllowsBudgetCriterion.InnerText = report.AllowsBudgetCriterion

                    Dim subNodeAllowsSummarizeBudgetColumnsBy As XmlElement = doc.CreateElement("AllowsSummarizeBudgetColumnsBy")
                    subNodeAllowsSummarizeBudgetColumnsBy.InnerText = report.AllowsSummarizeBudgetColumnsBy

                    Dim subNodeAllowsSummarizeBudgetRowsBy As XmlElement = doc.CreateElement("AllowsSummarizeBudgetRowsBy")
                    subNodeAllowsSummarizeBudgetRowsBy.InnerText = report.AllowsSummarizeBudgetRowsBy

                    Dim subNodeAllowsSummarizeRowsBy As XmlElement = doc.CreateElement("AllowsSummarizeRowsBy")
                    subNodeAllowsSummarizeRowsBy.InnerText = report.AllowsSummarizeRowsBy

                    Dim subNodeAllowsSummarizeColumnsBy As XmlElement = doc.CreateElement("AllowsSummarizeColumnsBy")
                    subNodeAllowsSummarizeColumnsBy.InnerText = report.AllowsSummarizeColumnsBy

                    Dim subNodeAllowsReportBasis As XmlElement = doc.CreateElement("AllowsReportBasis")
                    subNodeAllowsReportBasis.InnerText = report.AllowsReportBasis

                    Dim subNodeAllowsReportCalendar As XmlElement = doc.CreateElement("AllowsReportCalendar")
                    subNodeAllowsReportCalendar.InnerText = report.AllowsReportCalendar

                    Dim subNodeAllowsReturnRows As XmlElement = doc.CreateElement("AllowsReturnRows")
                    subNodeAllowsReturnRows.InnerText = report.AllowsReturnRows

                    Dim subNodeAllowsReturnColumns As XmlElement = doc.CreateElement("AllowsReturnColumns")
                    subNodeAllowsReturnColumns.InnerText = report.AllowsReturnColumns

                    'REPORT FILTER'
                    Dim filt As ReportFilter
                    ' filt refers to the report's own filter object, so everything below reads the
                    ' report's current filter values.
                    filt = report.ReportFilters

                    Dim subNodeFromReportDate As XmlElement = doc.CreateElement("FromReportDate")
                    subNodeFromReportDate.InnerText = filt.FromReportDate

                    Dim subNodeToReportDate As XmlElement = doc.CreateElement("ToReportDate")
                    subNodeToReportDate.InnerText = filt.ToReportDate

                    Dim subNodeAsOfToday As XmlElement = doc.CreateElement("AsOfToday")
                    subNodeAsOfToday.InnerText = filt.AsOfToday

                    Dim subNodeReportDateMacro As XmlElement = doc.CreateElement("ReportDateMacro")
                    subNodeReportDateMacro.InnerText = filt.ReportDateMacro

                    Dim subNodeRunPassedDays As XmlElement = doc.CreateElement("RunPassedDays")
                    subNodeRunPassedDays.InnerText = filt.RunPassedDays

                    Dim subNodeUseStandardizeColumns As XmlElement = doc.CreateElement("UseStandardizeColumns")
                    subNodeUseStandardizeColumns.InnerText = filt.UseStandardizeColumns

                    Dim subNodeNumberOfDayInChunk As XmlElement = doc.CreateElement("NumberOfDayInChunk")
                    ' These three filter values (NumberOfDayInChunk, AppendReportToExistingTables
                    ' and DeleteExistingDataFirst) survive a save and load through these elements.
                    ' Clone does not assign them, so a cloned report loses them unless they are
                    ' set again.
                    subNodeNumberOfDayInChunk.InnerText = filt.NumberOfDayInChunk

                    Dim subNodeAppendReportToExistingTables As XmlElement = doc.CreateElement("AppendReportToExistingTables")
                    subNodeAppendReportToExistingTables.InnerText = filt.AppendReportToExistingTables

                    Dim subNodeDeleteExistingDataFirst As XmlElement = doc.CreateElement("DeleteExistingDataFirst")
                    subNodeDeleteExistingDataFirst.InnerText = filt.DeleteExistingDataFirst

                    Dim subNodeAccountTypeFilter As XmlElement = doc.CreateElement("AccountTypeFilter")
                    ' Single-valued filters like this one are always written, even when they hold
                    ' their default. On Load they therefore always replace the ReportFilter
                    ' default with the saved value. Only the list filters can be missing from a
                    ' Report element.
                    subNodeAccountTypeFilter.InnerText = filt.AccountTypeFilter

                    ' List filters are written as one string with ";" after every entry, for
                    ' example {"A","B"} becomes "A;B;". An empty list writes no element at all, so
                    ' Load leaves that list at its ReportFilter default.
                    Dim subNodeAccountListIDList As XmlElement = Nothing
                    ' The str <> "" guard can never fail once Count > 0, because every entry
                    ' appends at least ";". The node is therefore created exactly when Count > 0,
                    ' which is the same test the later AppendChild relies on.
                    If filt.AccountListIDList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.AccountListIDList
                            ' An entry that is itself an empty string still adds a ";". Load drops
                            ' the empty piece this leaves, so empty entries do not survive a save
                            ' and load. Example: {"A", "", "B"} is written as "A;;B;" and comes
                            ' back as {"A", "B"}.
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeAccountListIDList = doc.CreateElement("AccountListIDList")
                            subNodeAccountListIDList.InnerText = str
                        End If
                    End If

                    Dim subNodeAccountFullNameList As XmlElement = Nothing
                    If filt.AccountFullNameList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.AccountFullNameList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeAccountFullNameList = doc.CreateElement("AccountFullNameList")
                            subNodeAccountFullNameList.InnerText = str
                        End If
                    End If

                    Dim subNodeAccountListIDWithChildren As XmlElement = doc.CreateElement("AccountListIDWithChildren")
                    subNodeAccountListIDWithChildren.InnerText = filt.AccountListIDWithChildren

                    Dim subNodeAccountFullNameWithChildren As XmlElement = doc.CreateElement("AccountFullNameWithChildren")
                    subNodeAccountFullNameWithChildren.InnerText = filt.AccountFullNameWithChildren

                    Dim subNodeEntityTypeFilter As XmlElement = doc.CreateElement("EntityTypeFilter")
                    subNodeEntityTypeFilter.InnerText = filt.EntityTypeFilter

                    Dim subNodeEntityListIDList As XmlElement = Nothing
                    If filt.EntityListIDList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.EntityListIDList
                            str = str & li & ";"
                        Next

                        ' Unlike its neighbours, this list has no str check before the node is
                        ' created. The outcome is the same, since str holds at least ";" whenever
                        ' Count > 0.
                        subNodeEntityListIDList = doc.CreateElement("EntityListIDList")
                        subNodeEntityListIDList.InnerText = str
                    End If

                    Dim subNodeEntityFullNameList As XmlElement = Nothing
                    If filt.EntityFullNameList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.EntityFullNameList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeEntityFullNameList = doc.CreateElement("EntityFullNameList")
                            subNodeEntityFullNameList.InnerText = str
                        End If
                    End If

                    Dim subNodeEntityListIDWithChildren As XmlElement = doc.CreateElement("EntityListIDWithChildren")
                    subNodeEntityListIDWithChildren.InnerText = filt.EntityListIDWithChildren

                    Dim subNodeEntityFullNameWithChildren As XmlElement = doc.CreateElement("EntityFullNameWithChildren")
                    subNodeEntityFullNameWithChildren.InnerText = filt.EntityFullNameWithChildren

                    Dim subNodeItemTypeFilter As XmlElement = doc.CreateElement("ItemTypeFilter")
                    subNodeItemTypeFilter.InnerText = filt.ItemTypeFilter

                    Dim subNodeItemListIDList As XmlElement = Nothing
                    If filt.ItemListIDList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.ItemListIDList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeItemListIDList = doc.CreateElement("ItemListIDList")
                            subNodeItemListIDList.InnerText = str
                        End If
                    End If

                    Dim subNodeItemFullNameList As XmlElement = Nothing
                    If filt.ItemFullNameList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.ItemFullNameList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeItemFullNameList = doc.CreateElement("ItemFullNameList")
                            subNodeItemFullNameList.InnerText = str
                        End If
                    End If

                    Dim subNodeItemListIDWithChildren As XmlElement = doc.CreateElement("ItemListIDWithChildren")
                    subNodeItemListIDWithChildren.InnerText = filt.ItemListIDWithChildren

                    Dim subNodeItemFullNameWithChildren As XmlElement = doc.CreateElement("ItemFullNameWithChildren")
                    subNodeItemFullNameWithChildren.InnerText = filt.ItemFullNameWithChildren


                    Dim subNodeClassListIDList As XmlElement = Nothing
                    If filt.ClassListIDList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.ClassListIDList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeClassListIDList = doc.CreateElement("ClassListIDList")
                            subNodeClassListIDList.InnerText = str
                        End If
                    End If

                    Dim subNodeClassFullNameList As XmlElement = Nothing
                    If filt.ClassFullNameList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.ClassFullNameList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeClassFullNameList = doc.CreateElement("ClassFullNameList")
                            subNodeClassFullNameList.InnerText = str
                        End If
                    End If

                    Dim subNodeClassListIDWithChildren As XmlElement = doc.CreateElement("ClassListIDWithChildren")
                    subNodeClassListIDWithChildren.InnerText = filt.ClassListIDWithChildren

                    Dim subNodeClassFullNameWithChildren As XmlElement = doc.CreateElement("ClassFullNameWithChildren")
                    subNodeClassFullNameWithChildren.InnerText = filt.ClassFullNameWithChildren


                    Dim subNodeTxnTypeFilterList As XmlElement = Nothing
                    ' The entries are qbTxnTypeFilter values, and & turns each one into its
                    ' number. The stored text is therefore numbers followed by ";". For example,
                    ' entries 3 and 7 give "3;7;", and Load converts each number back to the enum.
                    If filt.TxnTypeFilterList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.TxnTypeFilterList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeTxnTypeFilterList = doc.CreateElement("TxnTypeFilterList")
                            subNodeTxnTypeFilterList.InnerText = str
                        End If
                    End If

                    Dim subNodeFromReportModifiedDate As XmlElement = doc.CreateElement("FromReportModifiedDate")
                    subNodeFromReportModifiedDate.InnerText = filt.FromReportModifiedDate

                    Dim subNodeToReportModifiedDate As XmlElement = doc.CreateElement("ToReportModifiedDate")
                    subNodeToReportModifiedDate.InnerText = filt.ToReportModifiedDate

                    Dim subNodeReportModifiedDateRangeMacro As XmlElement = doc.CreateElement("ReportModifiedDateRangeMacro")
                    subNodeReportModifiedDateRangeMacro.InnerText = filt.ReportModifiedDateRangeMacro

                    Dim subNodeFiscalYear As XmlElement = doc.CreateElement("FiscalYear")
                    subNodeFiscalYear.InnerText = filt.FiscalYear

                    Dim subNodeBudgetCriterion As XmlElement = doc.CreateElement("BudgetCriterion")
                    subNodeBudgetCriterion.InnerText = filt.BudgetCriterion

                    Dim subNodeSummarizeBudgetColumnsBy As XmlElement = doc.CreateElement("SummarizeBudgetColumnsBy")
                    subNodeSummarizeBudgetColumnsBy.InnerText = filt.SummarizeBudgetColumnsBy

                    Dim subNodeSummarizeBudgetRowsBy As XmlElement = doc.CreateElement("SummarizeBudgetRowsBy")
                    subNodeSummarizeBudgetRowsBy.InnerText = filt.SummarizeBudgetRowsBy

                    Dim subNodeReportDetailLevelFilter As XmlElement = doc.CreateElement("ReportDetailLevelFilter")
                    subNodeReportDetailLevelFilter.InnerText = filt.ReportDetailLevelFilter

                    Dim subNodeReportPostingStatusFilter As XmlElement = doc.CreateElement("ReportPostingStatusFilter")
                    subNodeReportPostingStatusFilter.InnerText = filt.ReportPostingStatusFilter

                    Dim subNodeIncludeColumn As XmlElement = Nothing
                    ' This uses the same numeric encoding as the transaction type list, here for
                    ' qbIncludeColumn values. Load converts each number back, and a piece that
                    ' does not convert ends that load.
                    If filt.IncludeColumn.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.IncludeColumn
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeIncludeColumn = doc.CreateElement("IncludeColumn")
                            subNodeIncludeColumn.InnerText = str
                        End If
                    End If

                    Dim subNodeIncludeAccounts As XmlElement = doc.CreateElement("IncludeAccounts")
                    subNodeIncludeAccounts.InnerText = filt.IncludeAccounts

                    Dim subNodeIncludeSubcolumns As XmlElement = doc.CreateElement("IncludeSubcolumns")
                    subNodeIncludeSubcolumns.InnerText = filt.IncludeSubcolumns

                    Dim subNodeReportAsOf As XmlElement = doc.CreateElement("ReportAsOf")
                    subNodeReportAsOf.InnerText = filt.ReportAsOf

                    Dim subNodeSummarizeRowsBy As XmlElement = doc.CreateElement("SummarizeRowsBy")
                    subNodeSummarizeRowsBy.InnerText = filt.SummarizeRowsBy

                    Dim subNodeSummarizeColumnsBy As XmlElement = doc.CreateElement("SummarizeColumnsBy")
                    subNodeSummarizeColumnsBy.InnerText = filt.SummarizeColumnsBy

                    Dim subNodeReturnRows As XmlElement = doc.CreateElement("ReturnRows")
                    subNodeReturnRows.InnerText = filt.ReturnRows

                    Dim subNodeReturnColumns As XmlElement = doc.CreateElement("ReturnColumns")
                    subNodeReturnColumns.InnerText = filt.ReturnColumns

                    Dim subNodeReportBasis As XmlElement = doc.CreateElement("ReportBasis")
                    subNodeReportBasis.InnerText = filt.ReportBasis

                    Dim subNodeReportCalendar As XmlElement = doc.CreateElement("ReportCalendar")
                    subNodeReportCalendar.InnerText = filt.ReportCalendar


                    Dim subNodeRowCategoryNotToQueryList As XmlElement = Nothing
                    ' This node is built here but attached earlier in the AppendChild sequence,
                    ' among the Allows flags. It is attached under the same Count > 0 test, so a
                    ' Nothing node is never appended.
                    If filt.RowCategoryNotToQueryList.Count > 0 Then
                        Dim str As String = ""
                        For Each li In filt.RowCategoryNotToQueryList
                            str = str & li & ";"
                        Next

                        If str <> "" Then
                            subNodeRowCategoryNotToQueryList = doc.CreateElement("RowCategoryNotToQueryList")
                            subNodeRowCategoryNotToQueryList.InnerText = str
                        End If
                    End If

                    ' Every fixed element is appended unconditionally. Only the eleven list
                    ' elements (the account, entity, item and class ID and name lists, the
                    ' transaction types, IncludeColumn and the row categories) depend on their
                    ' Count > 0 tests.
                    subNodeWholeReport.AppendChild(subNodeReportGroup)
                    subNodeWholeReport.AppendChild(subNodeReportType)
                    subNodeWholeReport.AppendChild(subNodeReportName)
                    subNodeWholeReport.AppendChild(subNodeReportDisplayName)
                    subNodeWholeReport.AppendChild(subNodeDatabaseTableName)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportAccountFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportEntityFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportItemFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportClassFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportTxnTypeFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportDetailLevelFilter)

                    subNodeWholeReport.AppendChild(subNodeAllowsReportPostingStatusFilter)
                    subNodeWholeReport.AppendChild(subNodeAllowsIncludeColumn)
                    subNodeWholeReport.AppendChild(subNodeAllowsIncludeAccounts)
                    subNodeWholeReport.AppendChild(subNodeAllowsIncludeSubcolumns)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportAsOf)
                    subNodeWholeReport.AppendChild(subNodeAllowsBudgetCriterion)

                    subNodeWholeReport.AppendChild(subNodeAllowsSummarizeBudgetColumnsBy)
                    subNodeWholeReport.AppendChild(subNodeAllowsSummarizeBudgetRowsBy)
                    subNodeWholeReport.AppendChild(subNodeAllowsSummarizeRowsBy)
                    subNodeWholeReport.AppendChild(subNodeAllowsSummarizeColumnsBy)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportBasis)
                    subNodeWholeReport.AppendChild(subNodeAllowsReportCalendar)

                    ' Load finds every child by name with SelectSingleNode, so the order of
                    ' children inside Report does not matter. That is why this list node can sit
                    ' among the Allows flags.
                    If filt.RowCategoryNotToQueryList.Count > 0 Then
                        subNodeWholeReport.AppendChild(subNodeRowCategoryNotToQueryList)
                    End If

                    subNodeWholeReport.AppendChild(subNodeAllowsReturnRows)
                    subNodeWholeReport.AppendChild(subNodeAllowsReturnColumns)

                    ' Filter elements are written whether or not the report's matching Allows flag
                    ' is on. A filter value set on a report whose type does not allow it is
                    ' therefore still saved and reloaded.
                    subNodeWholeReport.AppendChild(subNodeFromReportDate)
                    subNodeWholeReport.AppendChild(subNodeToReportDate)
                    subNodeWholeReport.AppendChild(subNodeAsOfToday)
                    subNodeWholeReport.AppendChild(subNodeReportDateMacro)
                    subNodeWholeReport.AppendChild(subNodeRunPassedDays)

                    subNodeWholeReport.AppendChild(subNodeUseStandardizeColumns)
                    subNodeWholeReport.AppendChild(subNodeNumberOfDayInChunk)
                    subNodeWholeReport.AppendChild(subNodeAppendReportToExistingTables)
                    subNodeWholeReport.AppendChild(subNodeDeleteExistingDataFirst)
                    subNodeWholeReport.AppendChild(subNodeAccountTypeFilter)

                    ' These conditions must match the ones that created the optional list nodes,
                    ' since those nodes are left at Nothing when their list is empty. Appending a
                    ' Nothing node would throw and abort the save.
                    If filt.AccountListIDList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeAccountListIDList)
                    If filt.AccountFullNameList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeAccountFullNameList)

                    subNodeWholeReport.AppendChild(subNodeAccountListIDWithChildren)
                    subNodeWholeReport.AppendChild(subNodeAccountFullNameWithChildren)
                    subNodeWholeReport.AppendChild(subNodeEntityTypeFilter)

                    If filt.EntityListIDList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeEntityListIDList)
                    If filt.EntityFullNameList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeEntityFullNameList)

                    subNodeWholeReport.AppendChild(subNodeEntityListIDWithChildren)
                    subNodeWholeReport.AppendChild(subNodeEntityFullNameWithChildren)
                    subNodeWholeReport.AppendChild(subNodeItemTypeFilter)

                    If filt.ItemListIDList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeItemListIDList)
                    If filt.ItemFullNameList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeItemFullNameList)

                    subNodeWholeReport.AppendChild(subNodeItemListIDWithChildren)
                    subNodeWholeReport.AppendChild(subNodeItemFullNameWithChildren)

                    If filt.ClassListIDList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeClassListIDList)
                    If filt.ClassFullNameList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeClassFullNameList)

                    subNodeWholeReport.AppendChild(subNodeClassListIDWithChildren)
                    subNodeWholeReport.AppendChild(subNodeClassFullNameWithChildren)

                    If filt.TxnTypeFilterList.Count > 0 Then subNodeWholeReport.AppendChild(subNodeTxnTypeFilterList)

                    subNodeWholeReport.AppendChild(subNodeFromReportModifiedDate)
                    subNodeWholeReport.AppendChild(subNodeToReportModifiedDate)
                    subNodeWholeReport.AppendChild(subNodeReportModifiedDateRangeMacro)
                    subNodeWholeReport.AppendChild(subNodeFiscalYear)
                    subNodeWholeReport.AppendChild(subNodeBudgetCriterion)

                    subNodeWholeReport.AppendChild(subNodeSummarizeBudgetColumnsBy)
                    subNodeWholeReport.AppendChild(subNodeSummarizeBudgetRowsBy)
                    subNodeWholeReport.AppendChild(subNodeReportDetailLevelFilter)
                    subNodeWholeReport.AppendChild(subNodeReportPostingStatusFilter)

                    If filt.IncludeColumn.Count > 0 Then subNodeWholeReport.AppendChild(subNodeIncludeColumn)

                    subNodeWholeReport.AppendChild(subNodeIncludeAccounts)
                    subNodeWholeReport.AppendChild(subNodeIncludeSubcolumns)
                    subNodeWholeReport.AppendChild(subNodeReportAsOf)
                    subNodeWholeReport.AppendChild(subNodeSummarizeRowsBy)

                    subNodeWholeReport.AppendChild(subNodeSummarizeColumnsBy)
                    subNodeWholeReport.AppendChild(subNodeReturnRows)
                    subNodeWholeReport.AppendChild(subNodeReturnColumns)
                    subNodeWholeReport.AppendChild(subNodeReportBasis)
                    subNodeWholeReport.AppendChild(subNodeReportCalendar)

                    ' The Report element joins the document only after all its children are
                    ' attached. An exception in any report stops the loop before doc.Save runs, so
                    ' the config file is left as it was and no report from this call is saved.
                    docReportGroup.AppendChild(subNodeWholeReport)
                Next

                ' Overwrites the skeleton file with the full document, then puts it in place of
                ' the config file.
                doc.Save(tempReportFile)
                doc.Clone()
                ' Copy with overwrite replaces the config file in a single call. If the copy
                ' throws, the Catch runs, the previous config file stays in place, and the
                ' completed .tmp file remains until the next Save deletes it.
                System.IO.File.Copy(tempReportFile, configReportFile, True)
                System.IO.File.Delete(tempReportFile)
            End If
        Catch ex As Exception
            ' Errors are logged and reported, and the previous config file is left in place.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(ClassName, "Save", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Both parameters are outputs. _DuplicateReports is set True when an entry is skipped for a
    ''' repeated display name. ErrorMssg receives the exception message on failure and is left
    ''' untouched on success.
    ''' </summary>
    Public Sub Load(Optional ByRef _DuplicateReports As Boolean = False, Optional ByRef ErrorMssg As String = "")


        ' Reads ConfigReport.xml from the same path Save writes to and rebuilds reportListToRun
        ' with one new Report and one new ReportFilter per Report element. A missing file is not
        ' an error. The method then returns with the list unchanged, _DuplicateReports not set and
        ' ErrorMssg untouched.
        Try
            Dim configReportFile As String = appDataPath + "\IxlaTra\IxlaTraDesktop\ConfigReport.xml"

            If IO.File.Exists(configReportFile) Then

                ' The list is replaced only when the file exists; with no file, whatever is
                ' already in reportListToRun stays. If parsing fails part way, the reports read
                ' before the failure stay in the new list and the rest are lost.
                reportListToRun = New List(Of Report)

                Dim doc As New XmlDocument
                ' The list has already been reset at this point. A file that is not well-formed
                ' XML throws here, before any report is read, so reportListToRun ends up empty and
                ' ErrorMssg holds the parser message.
                doc.Load(configReportFile)

                ' The path is absolute. Report elements anywhere other than directly under
                ' ConfigReport/Reports are ignored, and a file whose root has another name yields
                ' no nodes, an empty list and no error.
                Dim xpathGroup As XmlNodeList = doc.DocumentElement.SelectNodes("/ConfigReport/Reports/Report")
                For Each node As XmlNode In xpathGroup

                    Dim report As New Report

                    ' ReportDisplayName is the key used for duplicate checks and lookups, so an
                    ' entry without it, or with it empty, is skipped entirely.
                    If node.SelectSingleNode("ReportDisplayName") IsNot Nothing Then
                        ' InnerText is used as it stands, without trimming. " Sales" and "Sales"
                        ' are therefore different display names for the empty check and the
                        ' duplicate check below.
                        report.ReportDisplayName = node.SelectSingleNode("ReportDisplayName").InnerText
                    Else
                        Continue For
                    End If

                    If report.ReportDisplayName = "" Then Continue For

                    'last chance to check duplicate report
                    If Not IsNothing(GetReportToRunByDisplayName(report.ReportDisplayName)) Then
                        'duplicate report name -- skip

                        _DuplicateReports = True

                        ' The list was reset at the start of this load, so only reports already
                        ' read from this same file count as duplicates. The first entry with a
                        ' given display name wins and later ones are dropped. The flag is only
                        ' ever set to True here and never back to False, so the caller must pass
                        ' it in as False.
                        Continue For
                    End If

                    ' A missing element leaves the property at its Report default, so a file that
                    ' lacks some elements still loads.
                    If node.SelectSingleNode("ReportGroup") IsNot Nothing Then
                        ' The text is converted to the property's type on assignment. The number
                        ' Save wrote, such as "2", converts back to the same group. Text that
                        ' cannot convert throws, and the Catch ends the load at this report,
                        ' keeping only the reports already added.
                        report.ReportGroup = node.SelectSingleNode("ReportGroup").InnerText
                    End If

                    If node.SelectSingleNode("ReportType") IsNot Nothing Then
                        report.ReportType = node.SelectSingleNode("ReportType").InnerText
                    End If

                    If node.SelectSingleNode("ReportName") IsNot Nothing Then
                        ' ReportName is not checked against the catalogue. A number that
                        ' SetReportList never adds still loads, and GetFixedReportByReportName
                        ' would then return a blank Report for it.
                        report.ReportName = node.SelectSingleNode("ReportName").InnerText
                    End If

                    If node.SelectSingleNode("DatabaseTableName") IsNot Nothing Then
                        report.DatabaseTableName = node.SelectSingleNode("DatabaseTableName").InnerText
                    End If

                    'get Allows....filter for report

                    If node.SelectSingleNode("AllowsReportAccountFilter") IsNot Nothing Then
                        ' The Allows flags come from the file and are not recomputed from
                        ' ReportType. Changes to SetAllowFilterbyReportType therefore reach only
                        ' the catalogue, not reports that are already saved.
                        report.AllowsReportAccountFilter = node.SelectSingleNode("AllowsReportAccountFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportEntityFilter") IsNot Nothing Then
                        report.AllowsReportEntityFilter = node.SelectSingleNode("AllowsReportEntityFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportItemFilter") IsNot Nothing Then
                        report.AllowsReportItemFilter = node.SelectSingleNode("AllowsReportItemFilter").InnerText
                    End If
                    If node.SelectSingleNode("AllowsReportClassFilter") IsNot Nothing Then
                        report.AllowsReportClassFilter = node.SelectSingleNode("AllowsReportClassFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportTxnTypeFilter") IsNot Nothing Then
                        report.AllowsReportTxnTypeFilter = node.SelectSingleNode("AllowsReportTxnTypeFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportDetailLevelFilter") IsNot Nothing Then
                        report.AllowsReportDetailLevelFilter = node.SelectSingleNode("AllowsReportDetailLevelFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportPostingStatusFilter") IsNot Nothing Then
                        report.AllowsReportPostingStatusFilter = node.SelectSingleNode("AllowsReportPostingStatusFilter").InnerText
                    End If

                    If node.SelectSingleNode("AllowsIncludeColumn") IsNot Nothing Then
                        report.AllowsIncludeColumn = node.SelectSingleNode("AllowsIncludeColumn").InnerText
                    End If
                    If node.SelectSingleNode("AllowsIncludeAccounts") IsNot Nothing Then
                        report.AllowsIncludeAccounts = node.SelectSingleNode("AllowsIncludeAccounts").InnerText
                    End If

                    If node.SelectSingleNode("AllowsIncludeSubcolumns") IsNot Nothing Then
                        report.AllowsIncludeSubcolumns = node.SelectSingleNode("AllowsIncludeSubcolumns").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportAsOf") IsNot Nothing Then
                        report.AllowsReportAsOf = node.SelectSingleNode("AllowsReportAsOf").InnerText
                    End If

                    If node.SelectSingleNode("AllowsBudgetCriterion") IsNot Nothing Then
                        report.AllowsBudgetCriterion = node.SelectSingleNode("AllowsBudgetCriterion").InnerText
                    End If

                    If node.SelectSingleNode("AllowsSummarizeBudgetColumnsBy") IsNot Nothing Then
                        report.AllowsSummarizeBudgetColumnsBy = node.SelectSingleNode("AllowsSummarizeBudgetColumnsBy").InnerText
                    End If
                    If node.SelectSingleNode("AllowsSummarizeBudgetRowsBy") IsNot Nothing Then
                        report.AllowsSummarizeBudgetRowsBy = node.SelectSingleNode("AllowsSummarizeBudgetRowsBy").InnerText
                    End If

                    If node.SelectSingleNode("AllowsSummarizeRowsBy") IsNot Nothing Then
                        report.AllowsSummarizeRowsBy = node.SelectSingleNode("AllowsSummarizeRowsBy").InnerText
                    End If

                    If node.SelectSingleNode("AllowsSummarizeColumnsBy") IsNot Nothing Then
                        report.AllowsSummarizeColumnsBy = node.SelectSingleNode("AllowsSummarizeColumnsBy").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportBasis") IsNot Nothing Then
                        report.AllowsReportBasis = node.SelectSingleNode("AllowsReportBasis").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReportCalendar") IsNot Nothing Then
                        report.AllowsReportCalendar = node.SelectSingleNode("AllowsReportCalendar").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReturnRows") IsNot Nothing Then
                        report.AllowsReturnRows = node.SelectSingleNode("AllowsReturnRows").InnerText
                    End If

                    If node.SelectSingleNode("AllowsReturnColumns") IsNot Nothing Then
                        report.AllowsReturnColumns = node.SelectSingleNode("AllowsReturnColumns").InnerText
                    End If

                    ' A new filter per report, so nothing from the previous entry carries over.
                    Dim reportFilt As New ReportFilter

                    If node.SelectSingleNode("FromReportDate") IsNot Nothing Then
                        reportFilt.FromReportDate = node.SelectSingleNode("FromReportDate").InnerText
                    End If

                    If node.SelectSingleNode("ToReportDate") IsNot Nothing Then
                        reportFilt.ToReportDate = node.SelectSingleNode("ToReportDate").InnerText
                    End If

                    If node.SelectSingleNode("AsOfToday") IsNot Nothing Then
                        reportFilt.AsOfToday = node.SelectSingleNode("AsOfToday").InnerText
                    End If

                    If node.SelectSingleNode("ReportDateMacro") IsNot Nothing Then
                        reportFilt.ReportDateMacro = node.SelectSingleNode("ReportDateMacro").InnerText
                    End If

                    If node.SelectSingleNode("RunPassedDays") IsNot Nothing Then
                        reportFilt.RunPassedDays = node.SelectSingleNode("RunPassedDays").InnerText
                    End If

                    If node.SelectSingleNode("UseStandardizeColumns") IsNot Nothing Then
                        reportFilt.UseStandardizeColumns = node.SelectSingleNode("UseStandardizeColumns").InnerText
                    Else
                        ' Unlike every other field, a missing UseStandardizeColumns is forced to
                        ' False instead of keeping the ReportFilter default.
                        reportFilt.UseStandardizeColumns = False
                    End If

                    If node.SelectSingleNode("NumberOfDayInChunk") IsNot Nothing Then
                        reportFilt.NumberOfDayInChunk = node.SelectSingleNode("NumberOfDayInChunk").InnerText
                    End If

                    If node.SelectSingleNode("AppendReportToExistingTables") IsNot Nothing Then
                        reportFilt.AppendReportToExistingTables = node.SelectSingleNode("AppendReportToExistingTables").InnerText
                    End If

                    If node.SelectSingleNode("DeleteExistingDataFirst") IsNot Nothing Then
                        reportFilt.DeleteExistingDataFirst = node.SelectSingleNode("DeleteExistingDataFirst").InnerText
                    End If


                    If node.SelectSingleNode("AccountTypeFilter") IsNot Nothing Then
                        reportFilt.AccountTypeFilter = node.SelectSingleNode("AccountTypeFilter").InnerText
                    End If

                    If node.SelectSingleNode("AccountListIDList") IsNot Nothing Then

                        Dim accListIDString As String = node.SelectSingleNode("AccountListIDList").InnerText

                        ' Save ends every entry with ";", so "A;B;" splits into "A", "B" and "",
                        ' and the empty piece is dropped below. An entry that itself contained ";"
                        ' comes back as several entries, so list values must not contain ";".
                        Dim accListIDList As String() = Split(accListIDString, ";", , CompareMethod.Binary)

                        ' An element that is present but empty gives an empty list, while a
                        ' missing element keeps the ReportFilter default. Example: text ";" splits
                        ' into "" and "", both are dropped, and the list comes back with Count 0.
                        ' Save never writes either form for an empty list; it omits the element.
                        Dim lstTemp As New List(Of String)

                        For Each id In accListIDList
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.AccountListIDList = lstTemp
                    End If

                    If node.SelectSingleNode("AccountFullNameList") IsNot Nothing Then

                        Dim accNameString As String = node.SelectSingleNode("AccountFullNameList").InnerText

                        Dim accNameFinalList As String() = Split(accNameString, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)

                        For Each id In accNameFinalList
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.AccountFullNameList = lstTemp
                    End If

                    If node.SelectSingleNode("AccountListIDWithChildren") IsNot Nothing Then
                        reportFilt.AccountListIDWithChildren = node.SelectSingleNode("AccountListIDWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("AccountFullNameWithChildren") IsNot Nothing Then
                        reportFilt.AccountFullNameWithChildren = node.SelectSingleNode("AccountFullNameWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("EntityTypeFilter") IsNot Nothing Then
                        reportFilt.EntityTypeFilter = node.SelectSingleNode("EntityTypeFilter").InnerText
                    End If

                    If node.SelectSingleNode("EntityListIDList") IsNot Nothing Then

                        Dim enListIDList As String = node.SelectSingleNode("EntityListIDList").InnerText

                        Dim entListIDArray As String() = Split(enListIDList, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)

                        For Each id In entListIDArray
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.EntityListIDList = lstTemp
                    End If

                    If node.SelectSingleNode("EntityFullNameList") IsNot Nothing Then

                        Dim enFullNameList As String = node.SelectSingleNode("EntityFullNameList").InnerText

                        Dim entFullNameArray As String() = Split(enFullNameList, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)

                        For Each id In entFullNameArray
                            If id <> "" Then lstTemp.Add(id)
                        Next


                        reportFilt.EntityFullNameList = lstTemp
                    End If

                    If node.SelectSingleNode("EntityListIDWithChildren") IsNot Nothing Then
                        reportFilt.EntityListIDWithChildren = node.SelectSingleNode("EntityListIDWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("EntityFullNameWithChildren") IsNot Nothing Then
                        reportFilt.EntityFullNameWithChildren = node.SelectSingleNode("EntityFullNameWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("ItemTypeFilter") IsNot Nothing Then
                        reportFilt.ItemTypeFilter = node.SelectSingleNode("ItemTypeFilter").InnerText
                    End If

                    If node.SelectSingleNode("ItemListIDList") IsNot Nothing Then

                        Dim itemListIDList As String = node.SelectSingleNode("ItemListIDList").InnerText

                        Dim itemListIDArr As String() = Split(itemListIDList, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)

                        For Each id In itemListIDArr
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.ItemListIDList = lstTemp
                    End If

                    If node.SelectSingleNode("ItemFullNameList") IsNot Nothing Then

                        Dim tmp As String = node.SelectSingleNode("ItemFullNameList").InnerText

                        Dim itemListArr As String() = Split(tmp, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)
                        For Each id In itemListArr
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.ItemFullNameList = lstTemp
                    End If

                    If node.SelectSingleNode("ItemListIDWithChildren") IsNot Nothing Then
                        reportFilt.ItemListIDWithChildren = node.SelectSingleNode("ItemListIDWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("ItemFullNameWithChildren") IsNot Nothing Then
                        reportFilt.ItemFullNameWithChildren = node.SelectSingleNode("ItemFullNameWithChildren").InnerText
                    End If


                    ' The class filter has no type element, unlike the account, entity and item
                    ' filters. It is made up only of the ID and name lists and the two
                    ' WithChildren values read below.
                    If node.SelectSingleNode("ClassListIDList") IsNot Nothing Then

                        Dim tmp As String = node.SelectSingleNode("ClassListIDList").InnerText

                        Dim itemListArr As String() = Split(tmp, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)
                        For Each id In itemListArr
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.ClassListIDList = lstTemp
                    End If

                    If node.SelectSingleNode("ClassFullNameList") IsNot Nothing Then

                        Dim tmp As String = node.SelectSingleNode("ClassFullNameList").InnerText

                        Dim itemListArr As String() = Split(tmp, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of String)
                        For Each id In itemListArr
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.ClassFullNameList = lstTemp
                    End If

                    If node.SelectSingleNode("ClassListIDWithChildren") IsNot Nothing Then
                        reportFilt.ClassListIDWithChildren = node.SelectSingleNode("ClassListIDWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("ClassFullNameWithChildren") IsNot Nothing Then
                        reportFilt.ClassFullNameWithChildren = node.SelectSingleNode("ClassFullNameWithChildren").InnerText
                    End If

                    If node.SelectSingleNode("TxnTypeFilterList") IsNot Nothing Then

                        Dim tmp As String = node.SelectSingleNode("TxnTypeFilterList").InnerText

                        Dim listTypeArr As String() = Split(tmp, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of qbTxnTypeFilter)
                        For Each txnTypeToken In listTypeArr
                            ' Each token is converted to qbTxnTypeFilter as it is added. A token
                            ' that does not convert throws, and the Catch then ends the whole
                            ' load, keeping only the reports added before this one.
                            If txnTypeToken <> "" Then lstTemp.Add(txnTypeToken)
                        Next

                        reportFilt.TxnTypeFilterList = lstTemp
                    End If

                    If node.SelectSingleNode("FromReportModifiedDate") IsNot Nothing Then
                        reportFilt.FromReportModifiedDate = node.SelectSingleNode("FromReportModifiedDate").InnerText
                    End If

                    If node.SelectSingleNode("ToReportModifiedDate") IsNot Nothing Then
                        reportFilt.ToReportModifiedDate = node.SelectSingleNode("ToReportModifiedDate").InnerText
                    End If

                    If node.SelectSingleNode("ReportModifiedDateRangeMacro") IsNot Nothing Then
                        reportFilt.ReportModifiedDateRangeMacro = node.SelectSingleNode("ReportModifiedDateRangeMacro").InnerText
                    End If

                    If node.SelectSingleNode("FiscalYear") IsNot Nothing Then
                        reportFilt.FiscalYear = node.SelectSingleNode("FiscalYear").InnerText
                    End If

                    If node.SelectSingleNode("BudgetCriterion") IsNot Nothing Then
                        reportFilt.BudgetCriterion = node.SelectSingleNode("BudgetCriterion").InnerText
                    End If

                    If node.SelectSingleNode("SummarizeBudgetColumnsBy") IsNot Nothing Then
                        reportFilt.SummarizeBudgetColumnsBy = node.SelectSingleNode("SummarizeBudgetColumnsBy").InnerText
                    End If

                    If node.SelectSingleNode("SummarizeBudgetRowsBy") IsNot Nothing Then
                        reportFilt.SummarizeBudgetRowsBy = node.SelectSingleNode("SummarizeBudgetRowsBy").InnerText
                    End If


                    If node.SelectSingleNode("ReportDetailLevelFilter") IsNot Nothing Then
                        reportFilt.ReportDetailLevelFilter = node.SelectSingleNode("ReportDetailLevelFilter").InnerText
                    End If

                    If node.SelectSingleNode("ReportPostingStatusFilter") IsNot Nothing Then
                        reportFilt.ReportPostingStatusFilter = node.SelectSingleNode("ReportPostingStatusFilter").InnerText
                    End If

                    If node.SelectSingleNode("IncludeColumn") IsNot Nothing Then

                        Dim IncludeColumnString As String = node.SelectSingleNode("IncludeColumn").InnerText

                        Dim IncludeColumnArray As String() = Split(IncludeColumnString, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of qbIncludeColumn)

                        For Each id In IncludeColumnArray
                            ' Same conversion as the transaction type list, here to
                            ' qbIncludeColumn. A token that does not convert ends the whole load.
                            If id <> "" Then lstTemp.Add(id)
                        Next

                        reportFilt.IncludeColumn = lstTemp
                    End If

                    If node.SelectSingleNode("IncludeAccounts") IsNot Nothing Then
                        reportFilt.IncludeAccounts = node.SelectSingleNode("IncludeAccounts").InnerText
                    End If

                    If node.SelectSingleNode("IncludeSubcolumns") IsNot Nothing Then
                        reportFilt.IncludeSubcolumns = node.SelectSingleNode("IncludeSubcolumns").InnerText
                    End If

                    If node.SelectSingleNode("ReportAsOf") IsNot Nothing Then
                        reportFilt.ReportAsOf = node.SelectSingleNode("ReportAsOf").InnerText
                    End If

                    If node.SelectSingleNode("SummarizeRowsBy") IsNot Nothing Then
                        reportFilt.SummarizeRowsBy = node.SelectSingleNode("SummarizeRowsBy").InnerText
                    End If

                    If node.SelectSingleNode("SummarizeColumnsBy") IsNot Nothing Then
                        reportFilt.SummarizeColumnsBy = node.SelectSingleNode("SummarizeColumnsBy").InnerText
                    End If

                    If node.SelectSingleNode("ReturnRows") IsNot Nothing Then
                        reportFilt.ReturnRows = node.SelectSingleNode("ReturnRows").InnerText
                    End If

                    If node.SelectSingleNode("ReturnColumns") IsNot Nothing Then
                        reportFilt.ReturnColumns = node.SelectSingleNode("ReturnColumns").InnerText
                    End If


                    If node.SelectSingleNode("ReportBasis") IsNot Nothing Then
                        reportFilt.ReportBasis = node.SelectSingleNode("ReportBasis").InnerText
                    End If

                    If node.SelectSingleNode("ReportCalendar") IsNot Nothing Then
                        reportFilt.ReportCalendar = node.SelectSingleNode("ReportCalendar").InnerText
                    End If

                    'Row categories excluded from the query
                    If node.SelectSingleNode("RowCategoryNotToQueryList") IsNot Nothing Then

                        Dim tmp As String = node.SelectSingleNode("RowCategoryNotToQueryList").InnerText

                        Dim rowcategoryArr As String() = Split(tmp, ";", , CompareMethod.Binary)

                        Dim lstTemp As New List(Of qbRowCategory)
                        For Each rowCategoryToken In rowcategoryArr
                            ' Same conversion, here to qbRowCategory. A token that does not
                            ' convert ends the whole load.
                            If rowCategoryToken <> "" Then lstTemp.Add(rowCategoryToken)
                        Next

                        reportFilt.RowCategoryNotToQueryList = lstTemp

                    End If

                    ' Each report gets its own ReportFilter, created fresh above for this entry.
                    report.ReportFilters = reportFilt

                    ' The report is added only after every field has been read, so an entry whose
                    ' parsing throws is never added in part.
                    reportListToRun.Add(report)
                Next
            End If

        Catch ex As Exception
            ' The load is not retried. reportListToRun keeps whatever was added before the
            ' failure.
            ErrorMssg = ex.Message
            ' Only a log entry is written here. Unlike Save, no NewError is raised, so the caller
            ' learns of the failure only through ErrorMssg or by inspecting the list.
            glog.LogEntry(gError, ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the catalogue. The first argument of each AddReport is the group, the second the
    ''' report type that decides which filters are allowed, and the third the report name. The call
    ''' order is the order of the returned list.
    ''' </summary>
    Private Sub SetReportList()

        ' There are 89 calls in all, across twelve groups numbered 1 to 12 in the order of the
        ' blocks below. Each report name number is passed once, which is why a lookup by
        ' ReportName in the catalogue can match at most one entry.
        Try
            ' Runs only while the list is empty. AddReport catches its own errors, so a failed
            ' entry is simply left out and is not retried on later calls.
            If reportFixedList.Count = 0 Then
                'Vendor group'
                AddReport(1, 5, 15)
                AddReport(1, 5, 20)
                AddReport(1, 5, 22)
                AddReport(1, 5, 34)
                AddReport(1, 6, 48)
                AddReport(1, 6, 49)
                AddReport(1, 6, 50)
                AddReport(1, 6, 52)
                AddReport(1, 6, 53)
                AddReport(1, 6, 61)
                AddReport(1, 6, 62)
                AddReport(1, 6, 63)
                AddReport(1, 6, 64)
                AddReport(1, 6, 65)

                'Customer group'
                AddReport(2, 5, 17)
                AddReport(2, 5, 28)
                AddReport(2, 5, 41)
                AddReport(2, 1, 3)
                AddReport(2, 1, 4)
                AddReport(2, 1, 5)
                AddReport(2, 6, 51)

                'Board group'
                AddReport(3, 5, 33)
                AddReport(3, 5, 37)
                AddReport(3, 5, 38)
                AddReport(3, 5, 39)
                AddReport(3, 6, 68)
                AddReport(3, 6, 69)
                AddReport(3, 6, 70)
                ' These last two Board entries are type 5 and come after the type 6 ones. Entries
                ' within a group are therefore not sorted by type or name, and the returned list
                ' keeps exactly this call order.
                AddReport(3, 5, 31)
                AddReport(3, 5, 32)

                'Time Tracking group'
                AddReport(4, 5, 19)
                AddReport(4, 5, 25)
                AddReport(4, 5, 45)
                AddReport(4, 7, 78)
                AddReport(4, 7, 79)
                AddReport(4, 7, 80)
                AddReport(4, 7, 93)
                AddReport(4, 7, 76)
                AddReport(4, 7, 77)

                ' Type 10 is used only in this group. Its Case turns the account, detail level and
                ' posting status filters off while keeping the entity, item and class filters.
                AddReport(4, 10, 89)
                AddReport(4, 10, 90)
                AddReport(4, 10, 91)
                AddReport(4, 10, 92)

                'Custommers and Receivables'
                AddReport(5, 5, 13)
                AddReport(5, 5, 43)
                AddReport(5, 5, 44)
                AddReport(5, 5, 46)
                AddReport(5, 1, 1)
                AddReport(5, 1, 2)
                AddReport(5, 6, 71)
                AddReport(5, 6, 72)
                AddReport(5, 6, 75)

                'Vendors and Payables'
                AddReport(6, 5, 29)
                AddReport(6, 5, 30)
                AddReport(6, 5, 35)
                AddReport(6, 5, 36)
                AddReport(6, 6, 66)
                AddReport(6, 6, 67)

                'Employees and Payroll'
                AddReport(7, 5, 24)
                AddReport(7, 6, 54)
                AddReport(7, 6, 55)
                AddReport(7, 6, 57)
                AddReport(7, 6, 60)

                'Banking group'
                AddReport(8, 8, 81)
                AddReport(8, 8, 82)
                AddReport(8, 8, 83)
                AddReport(8, 8, 84)
                AddReport(8, 8, 85)
                ' Types 8 and 9 appear only in this group. Both have the transaction type filter
                ' and ReportBasis switched off in SetAllowFilterbyReportType.
                AddReport(8, 9, 86)
                AddReport(8, 9, 87)
                AddReport(8, 9, 88)

                'Company&Financial group'
                AddReport(9, 5, 16)
                AddReport(9, 5, 18)
                AddReport(9, 5, 27)

                'Platinum group'
                AddReport(10, 5, 14)
                AddReport(10, 5, 21)
                AddReport(10, 5, 23)
                AddReport(10, 5, 26)
                AddReport(10, 5, 40)
                AddReport(10, 5, 42)
                AddReport(10, 6, 56)
                AddReport(10, 6, 74)

                'Account group'
                AddReport(11, 2, 6)
                ' Type 2 is used only in this group, for all five of its entries.
                AddReport(11, 2, 7)
                AddReport(11, 2, 8)
                AddReport(11, 2, 9)
                AddReport(11, 2, 10)

                'Audit Trail'
                AddReport(12, 3, 11)
                ' Types 3 and 4 have one catalogue entry each, and both are in this final group.
                AddReport(12, 4, 12)

            End If
        Catch ex As Exception
            ' The catalogue may be left partly filled, and since it is no longer empty it is not
            ' rebuilt on later calls.
            glog.LogEntry(gError, "Error setting Report Names. Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "GetReportList", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' The integer literals passed from SetReportList convert to these enum types. Each report's
    ''' Allows flags are taken from its type before it is added.
    ''' </summary>
    Private Sub AddReport(_reportGroup As qbReportByGroup, _reportType As qbReportType, _reportName As qbReportName)
        ' The Add is the last step, so an exception while building or classifying the entry means
        ' it is never added. The error is logged and swallowed, so the remaining calls in
        ' SetReportList still run.
        Try
            Dim tempReport As New Report
            With tempReport
                ' Example: AddReport(2, 1, 3) gives ReportGroup 2, ReportType 1 and ReportName 3.
                ' The flags are then set by whichever Case matches type 1.
                .ReportGroup = _reportGroup
                .ReportType = _reportType
                .ReportName = _reportName
            End With
            ' Must run after ReportType is set, since the flags are chosen only from the type.
            SetAllowFilterbyReportType(tempReport)

            reportFixedList.Add(tempReport)
        Catch ex As Exception
            glog.LogEntry(gError, "AddReport: Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "AddReport", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets every Allows flag from ReportType. A type outside 1 to 11 matches no Case, and the
    ''' report keeps the Allows defaults of Report. Types 1, 3, 5 and 8 allow ReportAsOf and
    ''' IncludeColumn but not IncludeSubcolumns. Types 4, 6, 7, 9 and 10 allow IncludeSubcolumns and
    ''' SummarizeColumnsBy instead.
    ''' </summary>
    Private Sub SetAllowFilterbyReportType(ByRef _tempReport As Report)
        Try
            ' Every Case assigns all 20 Allows flags, so the result does not depend on a flag's
            ' earlier value. Only a type matched by no Case leaves them untouched. Clone, Save and
            ' Load each handle the same 20 flags, so a new flag must be added to all four methods.
            ' A Case with a bare number matches when ReportType's underlying value equals that
            ' number.
            Select Case _tempReport.ReportType
                Case qbReportType.AgingReport
                    ' All five list filters, the detail level and posting status filters,
                    ' IncludeColumn, IncludeAccounts and ReportAsOf are on. Every summarize,
                    ' basis, calendar and return option is off.
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False


                        .AllowsReportAsOf = True
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' The only type with the budget options (BudgetCriterion and the budget row and
                ' column summaries), and the only type whose sole list filter is the class filter.
                Case qbReportType.BudgetSummaryReport
                    ' Every other flag in this Case is off, including ReportAsOf, the detail level
                    ' and posting status filters, and every non-budget summarize, basis, calendar
                    ' and return option.
                    With _tempReport
                        'Only class filter allows
                        .AllowsReportAccountFilter = False
                        .AllowsReportEntityFilter = False
                        .AllowsReportItemFilter = False
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False

                        .AllowsReportDetailLevelFilter = False
                        .AllowsReportPostingStatusFilter = False
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = False

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = True
                        .AllowsSummarizeBudgetRowsBy = True
                        .AllowsBudgetCriterion = True

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' These flags differ from the AgingReport case only in turning SummarizeRowsBy and
                ' ReportBasis on.
                Case 3
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False

                        .AllowsReportAsOf = True

                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Every flag is on except IncludeColumn, IncludeAccounts, ReportAsOf and the three
                ' budget flags. That makes this Case the one with the most options allowed.
                Case 4
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' This Case sets exactly the same 20 flags as Case 3.
                Case qbReportType.GeneralDetailReport
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False


                        .AllowsReportAsOf = True

                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' These flags are the same as in Case 4, except that SummarizeRowsBy is off.
                Case qbReportType.GeneralSummaryReport
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Compared with GeneralSummaryReport, ReportBasis, ReportCalendar, ReturnRows and
                ' ReturnColumns are also off here. That leaves IncludeSubcolumns and
                ' SummarizeColumnsBy as the only layout options.
                Case 7
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' Same flags as type 5 except that the transaction type filter, ReportBasis and
                ' SummarizeRowsBy choices differ: TxnType and ReportBasis are off here.
                Case 8
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False

                        .AllowsReportAsOf = True
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        ' SummarizeRowsBy stays on here, as it is in the GeneralDetailReport case.
                        ' Between the two, only the transaction type filter and ReportBasis
                        ' differ.
                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = False
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
                ' These flags are the same as GeneralSummaryReport's, except that the transaction
                ' type filter and ReportBasis are off.
                Case 9
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' The account, detail level and posting status filters are off. It is the only
                ' type that allows both IncludeColumn and IncludeSubcolumns.
                Case 10
                    ' Apart from the flags named above, every value here matches Case 9.
                    With _tempReport
                        .AllowsReportAccountFilter = False
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = False

                        .AllowsReportDetailLevelFilter = False
                        .AllowsReportPostingStatusFilter = False
                        .AllowsIncludeColumn = True
                        .AllowsIncludeAccounts = False
                        .AllowsIncludeSubcolumns = True

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False

                        .AllowsSummarizeRowsBy = False
                        .AllowsSummarizeColumnsBy = True
                        .AllowsReportBasis = False
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = True
                        .AllowsReturnColumns = True
                    End With
                ' Allows IncludeAccounts and the calendar without ReportAsOf, and returns no row
                ' or column options.
                Case 11
                    ' Compared with Case 3, this Case turns IncludeColumn and ReportAsOf off and
                    ' ReportCalendar on. All other flags match.
                    With _tempReport
                        .AllowsReportAccountFilter = True
                        .AllowsReportEntityFilter = True
                        .AllowsReportItemFilter = True
                        .AllowsReportClassFilter = True
                        .AllowsReportTxnTypeFilter = True

                        .AllowsReportDetailLevelFilter = True
                        .AllowsReportPostingStatusFilter = True
                        .AllowsIncludeColumn = False
                        .AllowsIncludeAccounts = True
                        .AllowsIncludeSubcolumns = False

                        .AllowsReportAsOf = False
                        .AllowsSummarizeBudgetColumnsBy = False
                        .AllowsBudgetCriterion = False
                        .AllowsSummarizeBudgetRowsBy = False


                        .AllowsSummarizeRowsBy = True
                        .AllowsSummarizeColumnsBy = False
                        .AllowsReportBasis = True
                        .AllowsReportCalendar = True
                        .AllowsReturnRows = False
                        .AllowsReturnColumns = False
                    End With
            End Select

        Catch ex As Exception
            ' The error is logged and swallowed. AddReport then still adds the report, with
            ' whatever flags were set before the failure and the Report defaults for the rest.
            glog.LogEntry(gError, "SetAllowFilterbyReportType: Reports class. " & ex.Message, gMyName, False)
            NewError(ClassName, "SetAllowFilterbyReportType", ex.Message, "")
        End Try
    End Sub

End Class
