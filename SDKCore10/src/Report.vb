' Queries a QB report through an XML request, parses the reply into column descriptions and rows,
' and writes those rows into a table on Access, SQL Server or Azure, MySQL or Oracle. Populate, or
' PopulateBlock when the filter asks for day-sized chunks, builds the request with
' SendReportRqToQB and BuildXml_RqReport. It parses the reply with WalkReportQueryRs and
' WalkReportRet into columnDescList and reportData, creates the table, then hands the rows to the
' insert routine for the database type. The steps share instance fields and g-prefixed values such
' as gResponse, gStatusCode, gCancel, the column-name lists and the open connections, so the order
' send, parse, create table, insert must be kept. Progress and cancellation go out through
' StatusEvent, RecordEvent and CancelEvent, and the public methods log failures and return False
' or Nothing.
Imports System.Collections.Generic
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.Common
Imports System.Data.SqlClient

Partial Public Class Report

#Region "Public definitions"

    Public Const TableNameQB As String = "Report"

    ''' <summary>
    ''' Set from the reply's ReportTitle element by WalkReportRet. Populate searches this title for
    ''' "Payroll" to decide whether data rows get the service-item and rate fill-in before
    ''' insertion.
    ''' </summary>
    Public ReportTitle As String = ""
    Public ReportSubtitle As String = ""
    ''' <summary>
    ''' Basis as reported back in the reply, as opposed to ReportFilters.ReportBasis, which is what
    ''' the request asked for. It keeps its previous value when the reply has no ReportBasis
    ''' element.
    ''' </summary>
    Public ReportBasisRs As qbReportBasis
    ''' <summary>
    ''' Counts read from the reply; each keeps its previous value when its element is absent.
    ''' NumColumns also sets the IDs of the three extra columns WalkReportRet appends, so it is read
    ''' before they are built.
    ''' </summary>
    Public NumRows As Integer
    Public NumColumns As Integer
    Public NumColTitleRows As Integer

    ''' <summary>
    ''' ReportType supplies the XML tag T used for both the request root (TQueryRq) and the reply
    ''' element (TQueryRs), and it selects several request defaults. ReportName picks the report
    ''' within that type.
    ''' </summary>
    Public ReportGroup As qbReportByGroup
    Public ReportType As qbReportType
    Public ReportName As qbReportName
    ''' <summary>
    ''' Options for both the request and the database load. Populate and PopulateBlock write
    ''' computed dates back into this object, so a filter object reused for a later run carries
    ''' those dates with it.
    ''' </summary>
    Public ReportFilters As New ReportFilter

    ''' <summary>
    ''' Target table for every INSERT and for DeleteRecordFromDB. It is concatenated into the SQL
    ''' text as it stands, while ReportDisplayName above only appears in logs and status texts.
    ''' </summary>
    Public ReportDisplayName As String = ""
    Public DatabaseTableName As String = ""

    ''' <summary>
    ''' Each Allows flag gates one block in BuildXml_RqReport. When a flag is False, the matching
    ''' filter value is not written to the request, even if ReportFilters holds one.
    ''' </summary>
    Public AllowsReportAccountFilter As Boolean
    Public AllowsReportEntityFilter As Boolean
    Public AllowsReportItemFilter As Boolean
    Public AllowsReportClassFilter As Boolean
    Public AllowsReportTxnTypeFilter As Boolean
    Public AllowsReportDetailLevelFilter As Boolean
    Public AllowsReportPostingStatusFilter As Boolean


    ''' <summary>
    ''' When set, every entry in ReportFilters.IncludeColumn becomes its own IncludeColumn element.
    ''' </summary>
    Public AllowsIncludeColumn As Boolean

    Public AllowsIncludeAccounts As Boolean

    Public AllowsIncludeSubcolumns As Boolean
    ''' <summary>
    ''' The element name used for the as-of value depends on ReportType; BuildXml_RqReport chooses
    ''' it.
    ''' </summary>
    Public AllowsReportAsOf As Boolean
    Public AllowsBudgetCriterion As Boolean

    Public AllowsSummarizeBudgetColumnsBy As Boolean
    Public AllowsSummarizeBudgetRowsBy As Boolean

    ''' <summary>
    ''' With AllowsSummarizeRowsBy set and no choice in the filter, a GeneralDetailReport is sent
    ''' with TotalOnly.
    ''' </summary>
    Public AllowsSummarizeRowsBy As Boolean
    Public AllowsSummarizeColumnsBy As Boolean

    Public AllowsReportBasis As Boolean
    Public AllowsReportCalendar As Boolean

    Public AllowsReturnRows As Boolean
    Public AllowsReturnColumns As Boolean

    ''' <summary>
    ''' Raised with a plain progress text at each stage of Populate and PopulateBlock.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised once per row just before that row's INSERT is built, with the running gRecordSent and
    ''' gtotalRecord. Rows later skipped through RowCategoryNotToQueryList are counted as well.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised wherever a gCancel check stops the work; the method then returns without an error
    ''' log.
    ''' </summary>
    Public Event CancelEvent()
#End Region

#Region "Report"
    ''' <summary>
    ''' Holds one entry per ColDesc of the last walked ReportRet, followed by the extra RowCategory,
    ''' RowDataType and RowDataValue columns. Cells find their description at index colID - 1, so
    ''' the list order must follow the reply's 1-based colIDs.
    ''' </summary>
    Public columnDescList As New List(Of ReportColumn)
    ''' <summary>
    ''' Rows of the last walked ReportRet. Each WalkReportRet call, and each PopulateBlock chunk,
    ''' replaces this object rather than appending to it.
    ''' </summary>
    Public reportData As New ReportData
    ''' <summary>
    ''' Largest cell count of any stored row. WalkReportRet only ever raises it, so after several
    ''' parses it holds the maximum over all of them.
    ''' </summary>
    Public mColDataCount As Integer = 0

    ''' <summary>
    ''' Set by PopulateBlock after its first chunk, so the table is created and the standardized
    ''' name list is copied only once. Later chunks insert into that same table.
    ''' </summary>
    Dim tempCreateTable As Boolean = False

    ''' <summary>
    ''' Runs a profit and loss query and parses it into columnDescList and reportData, then returns
    ''' this instance for the caller to read; nothing is written to a database. Returns Nothing on
    ''' cancel, on an empty reply or on an exception. It does not test gStatusCode, so a non-zero
    ''' status still returns Me with whatever WalkReportQueryRs parsed.
    ''' </summary>
    Public Function GetProfitAndLossStandard(_ReportFilters As ReportFilter) As Report
        Try
            ReportGroup = qbReportByGroup.CompanyAndFinancial
            ReportType = qbReportType.GeneralSummaryReport
            ' An exact "All Classes" entry switches the report to ProfitAndLossByClass. The class
            ' list is still sent as a class filter if AllowsReportClassFilter is set.
            If _ReportFilters.ClassFullNameList.Contains("All Classes") Then
                ReportName = qbReportName.ProfitAndLossByClass
            Else
                ReportName = qbReportName.ProfitAndLossStandard
            End If
            ReportFilters = _ReportFilters
            If gCancel Then
                RaiseEvent CancelEvent()
                Return Nothing
            End If
            ' Dates are taken from the filter as they stand. The AsOfToday and RunPassedDays
            ' adjustments that Populate makes are not applied on this path.
            Dim ReportDateMacro As qbReportDateMacro = ReportFilters.ReportDateMacro
            Dim FromReportDate As String = ReportFilters.FromReportDate
            Dim ToReportDate As String = ReportFilters.ToReportDate
            SendReportRqToQB(ReportDateMacro, FromReportDate, ToReportDate)
            ' The ReportType tag is passed to GetAttributes; it is the same tag that
            ' WalkReportQueryRs uses to find the TQueryRs element.
            Dim rootName As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
            ' SendReportRqToQB leaves gResponse empty when sending fails. The request XML and
            ' gResponseQBError are then saved for tracing before the method gives up.
            If gResponse = "" Then
                TraceErrorSave(ReportDisplayName, "Rq: " & gXmlBuilder.GetXmlRequest & ". Rs: " & gResponseQBError)
                glog.LogEntry(gError, ReportDisplayName & ": " & gResponseQBError, gMyName, False)
                Return Nothing
            End If
            GetAttributes(rootName)
            If gCancel Then
                RaiseEvent CancelEvent()
                Return Nothing
            End If
            ' Fills ReportTitle, the counts, columnDescList and reportData from gResponse.
            WalkReportQueryRs()
            Return Me
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetProfitAndLossStandard " & ReportDisplayName & "  Report. " & ex.Message, gMyName, False)
            NewError(ReportDisplayName, "GetProfitAndLossStandard", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole load: query, parse, create the table, insert. Returns True when the status
    ''' code is "0" and the rows were handed to the insert routine. A positive NumberOfDayInChunk
    ''' hands the run to PopulateBlock before this method deletes anything, and PopulateBlock then
    ''' does its own delete.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " & ReportDisplayName & " Report.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & ReportDisplayName & " Report.")
            ' Both counters feed RecordEvent. gtotalRecord has to start at zero here because
            ' PopulateBlock adds each chunk's row count to it instead of resetting it.
            gRecordSent = 0
            gtotalRecord = 0
            ' A fresh name list, so names from an earlier run do not affect how CorrectFieldName
            ' numbers repeated names in this one.
            gColDBNameList = New List(Of String)
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is checked between stages. Each check raises CancelEvent and returns False
            ' without logging an error.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If ReportFilters.NumberOfDayInChunk > 0 Then
                Return PopulateBlock()
            End If
            ' DeleteRecordFromDB runs before the query. Whatever it removes stays removed even if
            ' the query then fails, returns a non-zero status or is cancelled.
            If ReportFilters.DeleteExistingDataFirst Then
                DeleteRecordFromDB(DatabaseTableName, False)
            End If

            Dim ReportDateMacro As qbReportDateMacro = ReportFilters.ReportDateMacro
            ' With a custom range and AsOfToday set, the end date becomes today and is written
            ' back into ReportFilters.
            If ReportDateMacro = qbReportDateMacro.Custom Then
                If ReportFilters.AsOfToday Then
                    ReportFilters.ToReportDate = gXmlBuilder.QBFormatDate(Date.Now.ToString)
                End If
            End If
            Dim runPassedDays As Boolean = False
            ' A positive RunPassedDays overrides both dates and the macro. With RunPassedDays = 7,
            ' the range runs from seven days before now up to now and is sent as a custom period.
            ' runPassedDays tells BuildXml_RqReport to send only ToReportDate for some report
            ' names.
            If ReportFilters.RunPassedDays > 0 Then
                ReportFilters.FromReportDate = gXmlBuilder.QBFormatDate(Date.Now.AddDays(-ReportFilters.RunPassedDays).ToString)
                ReportFilters.ToReportDate = gXmlBuilder.QBFormatDate(Date.Now.ToString)
                runPassedDays = True
                ReportDateMacro = qbReportDateMacro.Custom
            End If
            Dim FromReportDate As String = ReportFilters.FromReportDate
            Dim ToReportDate As String = ReportFilters.ToReportDate

            SendReportRqToQB(ReportDateMacro, FromReportDate, ToReportDate, runPassedDays)
            Dim rootName As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
            If gResponse = "" Then
                TraceErrorSave(ReportDisplayName, "Rq: " & gXmlBuilder.GetXmlRequest & ". Rs: " & gResponseQBError)
                glog.LogEntry(gError, ReportDisplayName & ": " & gResponseQBError, gMyName, False)
                Return False
            End If
            GetAttributes(rootName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Checked again after GetAttributes and the cancel check. An empty reply at this point
            ' returns False with a log entry but no saved trace.
            If gResponse = "" Then
                glog.LogEntry(gError, ReportDisplayName & ": " & gResponseQBError, gMyName, False)
                Return False
            End If
            ' Only status "0" goes on to parsing and insertion. Any other code ends in the warning
            ' or error branch below, and the table is neither created nor filled.
            If gStatusCode = "0" Then
                TraceQuickBooksRefreshSave(ReportDisplayName, "")

                WalkReportQueryRs()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Table creation reads the parsed columnDescList, so it has to follow
                ' WalkReportQueryRs. Its errors are logged inside and the insert still runs.
                CreateReportTable()

                RaiseEvent StatusEvent("Sending records to database")
                ' Total shown by RecordEvent. It includes rows that the insert routine later skips
                ' by category.
                gtotalRecord = reportData.rows.Count
                ' Takes a copy of gColDBNameList as it stands after CreateReportTable. The insert
                ' routines use this copy's Count to number the standardized RowCategory,
                ' RowDataType and RowDataValue columns, while they rebuild gColDBNameList for
                ' every row.
                gColDBNameUseStandardizeColumnsList = New List(Of String)
                For Each colname As String In gColDBNameList
                    gColDBNameUseStandardizeColumnsList.Add(colname)
                Next
                ' Emptied so the insert routines start from a clean per-row list.
                gColDBNameList = New List(Of String)
                ' For reports whose title contains "Payroll", data rows without an ItemService
                ' cell receive the most recent ItemService and RateHour cells seen, so such a row
                ' is stored with the service item of an earlier row. Rows are visited in
                ' reportData order, which makes that order matter.
                If ReportTitle.Contains("Payroll") Then
                    Dim newData As New ReportData
                    Dim colitem As New ReportColumn
                    Dim Hoursitem As New ReportColumn
                    Dim tempName As String = ""
                    For Each Row As ReportRow In reportData.rows
                        If Row.coldata.Count > 0 Then
                            Dim lastitem As Boolean = False
                            Dim addSpecial As Boolean = False
                            For Each col As ReportColumn In Row.coldata
                                If col.colType = qbReportColType.EmployeeName Then
                                    If col.colValue <> tempName Then
                                        lastitem = True
                                    Else
                                        lastitem = False
                                    End If
                                End If
                                ' Remembers this row's service-item cell. colitem keeps its value
                                ' across rows, so it becomes the fill-in for the following rows
                                ' that lack one.
                                If col.colType = qbReportColType.ItemService Then
                                    addSpecial = True
                                    colitem = col
                                End If
                                ' Hoursitem likewise carries the most recent RateHour cell, which
                                ' may belong to the current row itself.
                                If col.colType = qbReportColType.RateHour Then
                                    Hoursitem = col
                                End If
                            Next
                            ' Only DataRow rows are filled in; subtotal and total rows keep their
                            ' cells as parsed. Before any row has an ItemService cell, colitem and
                            ' Hoursitem are still the blank ReportColumn objects created above.
                            If Row.rowCategory = qbRowCategory.DataRow Then
                                If Not addSpecial Then
                                    Row.coldata.Add(colitem)
                                    Row.coldata.Add(Hoursitem)
                                End If
                            End If
                        End If
                    Next
                End If
                ' Insert errors are logged inside the routine and not passed back. True therefore
                ' means the rows were handed over, not that every one was stored.
                SendReportDataToDatabase()

                Return True
            Else
                ' An exact match on this status message is treated as an empty or unsupported
                ' report and logged as a warning. Any other non-zero status is logged as an error,
                ' and both cases return False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, ReportDisplayName & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Populating report " & ReportDisplayName & " Table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating " & ReportDisplayName & "  Report. " & ex.Message, gMyName, False)
            NewError(ReportDisplayName, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the report as consecutive date chunks of NumberOfDayInChunk days, sending one request
    ''' per chunk and inserting its rows before asking for the next. It expects the counters and
    ''' gColDBNameList to be reset, as Populate does before calling it. The Payroll fill-in that
    ''' Populate applies is not done here. A cancel, an empty reply or a non-zero status on any
    ''' chunk returns False, and the rows of earlier chunks stay inserted.
    ''' </summary>
    Public Function PopulateBlock() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Block" & ReportDisplayName & " Report.", gMyName, False)
            RaiseEvent StatusEvent("Populating Block" & ReportDisplayName & " Report.")
            gRecordSent = 0
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            Dim endday As String = ""
            ' Chunk length in days. Populate only calls this method when the value is above zero.
            Dim numberOfDay As Long = ReportFilters.NumberOfDayInChunk
            Dim ReportDateMacro As qbReportDateMacro = ReportFilters.ReportDateMacro
            If ReportDateMacro = qbReportDateMacro.Custom Then
                If ReportFilters.AsOfToday Then
                    ReportFilters.ToReportDate = gXmlBuilder.QBFormatDate(Date.Now.ToString)
                End If
            End If
            If ReportFilters.RunPassedDays > 0 Then
                ReportFilters.FromReportDate = gXmlBuilder.QBFormatDate(Date.Now.AddDays(-ReportFilters.RunPassedDays).ToString)
                ReportFilters.ToReportDate = gXmlBuilder.QBFormatDate(Date.Now.ToString)
                ReportDateMacro = qbReportDateMacro.Custom
            End If
            Dim FromReportDate As String = ReportFilters.FromReportDate
            Dim ToReportDate As String = ReportFilters.ToReportDate
            If ReportFilters.DeleteExistingDataFirst Then
                DeleteRecordFromDB(DatabaseTableName, False)
            End If
            ' For a named macro, FromDataMacroToDateRange receives the macro and both date
            ' strings. The loop below parses those strings with Date.Parse and sends every chunk
            ' as a custom period.
            If Not ReportDateMacro = qbReportDateMacro.Custom Then
                FromDataMacroToDateRange(ReportDateMacro, FromReportDate, ToReportDate)
            End If
            Do While True
                ' The chunk ends numberOfDay days after its start. With a chunk of 30 starting on
                ' day 1, endday is day 31, and the next chunk starts on day 32, so consecutive
                ' chunks neither overlap nor leave a gap.
                endday = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, numberOfDay, Date.Parse(FromReportDate)).ToString)
                ' The last chunk is cut off at ToReportDate, and the same comparison ends the loop
                ' further down.
                If Date.Parse(endday) >= Date.Parse(ToReportDate) Then
                    endday = ToReportDate
                End If
                RaiseEvent StatusEvent("Querying QuickBooks")
                ' Every chunk is sent as a custom period without the passed-days flag. Both dates
                ' are therefore written, even for report names that the passed-days path in
                ' BuildXml_RqReport limits to ToReportDate.
                SendReportRqToQB(qbReportDateMacro.Custom, FromReportDate, endday)
                Dim rootName As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
                If gResponse = "" Then
                    TraceErrorSave(ReportDisplayName, "Rq: " & gXmlBuilder.GetXmlRequest & ". Rs: " & gResponseQBError)
                    glog.LogEntry(gError, ReportDisplayName & ": " & gResponseQBError, gMyName, False)
                    Return False
                End If
                GetAttributes(rootName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, ReportDisplayName & ": " & gResponseQBError, gMyName, False)
                    Return False
                End If
                ' A non-zero status leaves the loop and falls through to the warning or error
                ' logging after it. Rows from earlier chunks stay in the table.
                If gStatusCode <> "0" Then
                    Exit Do
                End If
                TraceQuickBooksRefreshSave(ReportDisplayName, "")
                ' Cleared for each chunk; WalkReportRet replaces both again for every ReportRet it
                ' walks.
                columnDescList = New List(Of ReportColumn)
                reportData = New ReportData
                WalkReportQueryRs()
                ' Cleared once it has been parsed; the next chunk's SendReportRqToQB fills it
                ' again.
                gResponse = ""
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Only the first chunk creates the table and copies the column names. Later chunks
                ' reuse that table and that copy, so their columns need to line up with the first
                ' chunk's.
                If Not tempCreateTable Then
                    CreateReportTable()
                    tempCreateTable = True
                    gColDBNameUseStandardizeColumnsList = New List(Of String)
                    For Each colname As String In gColDBNameList
                        gColDBNameUseStandardizeColumnsList.Add(colname)
                    Next
                    gColDBNameList = New List(Of String)
                End If
                RaiseEvent StatusEvent("Sending records to database")
                ' Adds up over chunks, so RecordEvent shows the total known so far rather than the
                ' total for the whole range.
                gtotalRecord = gtotalRecord + reportData.rows.Count
                SendReportDataToDatabase()
                ' The chunk that reached ToReportDate ends the run. Otherwise the next chunk
                ' starts the day after endday.
                If Date.Parse(endday) >= Date.Parse(ToReportDate) Then
                    Return True
                Else
                    FromReportDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(endday)).ToString)
                End If
            Loop
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, ReportDisplayName & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating report " & ReportDisplayName & " Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating " & ReportDisplayName & "  Report. " & ex.Message, gMyName, False)
            NewError(ReportDisplayName, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Derives each column's database name: a ROWDATA column from its title, any other from its
    ''' type description with the title passed as the third argument. The insert routines repeat
    ''' this rule, so both must change together. Each name is added to gColDBNameList, so a repeated
    ''' name gets the same numbered suffix the insert routines give it.
    ''' </summary>
    Private Sub CreateColDBName()
        Try
            For Each col As ReportColumn In columnDescList
                ' The extra columns added by WalkReportRet are typed RowData, so they are named
                ' from their titles RowCategory, RowDataType and RowDataValue.
                If col.colType = qbReportColType.RowData Then
                    col.colDBName = CorrectFieldName(col.colValue, False, "")
                Else
                    col.colDBName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(col.colType), False, col.colValue)
                End If
                gColDBNameList.Add(col.colDBName)
            Next
        Catch ex As Exception
            ' A failure is logged and swallowed. Columns after the failing one keep their earlier
            ' colDBName and are missing from gColDBNameList.
            glog.LogEntry(gError, "CreateColDBName " & ReportDisplayName & "  Report. " & ex.Message, gMyName, False)
            NewError(ReportDisplayName, "CreateColDBName", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of eight table builders by database type and UseStandardizeColumns, with SQL
    ''' Server and Azure sharing a builder. A database type not listed creates nothing. Errors are
    ''' logged without being passed on, so the caller still goes on to insert.
    ''' </summary>
    Private Sub CreateReportTable()
        Try
            glog.LogEntry(gInfo, "Creating database table for report: " & ReportDisplayName & ". On database: " & gTask.DatabaseName, gMyName, False)
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    If ReportFilters.UseStandardizeColumns Then
                        CreateReportTableStandardizeColumnsAccess()
                    Else
                        CreateReportTableAccess()
                    End If
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    If ReportFilters.UseStandardizeColumns Then
                        CreateReportTableStandardizeColumnsSqlServer()
                    Else
                        CreateReportTableSqlServer()
                    End If
                Case DatabaseType.MySQL
                    If ReportFilters.UseStandardizeColumns Then
                        CreateReportTableStandardizeColumnsMySQLServer()
                    Else
                        CreateReportTableMySQLServer()
                    End If
                Case DatabaseType.Oracle
                    If ReportFilters.UseStandardizeColumns Then
                        CreateReportTableStandardizeColumnsOracle()
                    Else
                        CreateReportTableOracle()
                    End If
            End Select
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: CreateReportTable. " & ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "CreateReportTable", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches the insert by database type only; each routine reads UseStandardizeColumns
    ''' itself. A database type not listed inserts nothing.
    ''' </summary>
    Private Sub SendReportDataToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SendReportDataToDatabaseAccess()
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SendReportDataToDatabaseSqlServer()
                Case DatabaseType.MySQL
                    SendReportDataToDatabaseMySQLServer()
                Case DatabaseType.Oracle
                    SendReportDataToDatabaseOracle()
            End Select
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendReportDataToDatabase. " & ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabase", ex.Message, "")
        End Try
    End Sub

#Region "SendReportDataToDatabaseSqlServer"

    ''' <summary>
    ''' Inserts each row of reportData with its own parameterized INSERT through oConnSQL. Column
    ''' names come from the column titles and types, or, with UseStandardizeColumns, are colN where
    ''' N is the cell's colID. Each row also writes its category, type and value into three extra
    ''' columns. Any exception ends the whole loop, leaving earlier rows inserted and later ones
    ''' unsent.
    ''' </summary>
    Private Sub SendReportDataToDatabaseSqlServer()
        Dim SQLInsert As String = ""
        Dim FieldNameList As String = ""
        Dim sParaList As String = ""
        Dim FieldName As String = ""
        Dim comma As String = ""

        Dim addRecord As Boolean = False
        Try
            For Each Row As ReportRow In reportData.rows
                ' Cancel is checked before every row, so rows already inserted stay in the table.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the category skip below, so skipped rows still advance the
                ' progress count.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                FieldNameList = ""
                sParaList = ""
                SQLInsert = "INSERT INTO " & DatabaseTableName & " ( "
                ' A new command for every row, disposed at NextRow, so no parameters carry over
                ' from one row to the next.
                commandSQL = New SqlCommand
                commandSQL.Parameters.Clear()
                ' A text row has no cells, so only its category and text are written. With
                ' standardized columns, the names come from the copied list's Count N: colN-2 and
                ' colN. For a four-column report whose copied list holds one name per
                ' columnDescList entry, N = 7, giving col5 and col7, the IDs of the extra
                ' RowCategory and RowDataValue columns.
                If Row.rowCategory = qbRowCategory.TextRow Then
                    With commandSQL
                        If ReportFilters.UseStandardizeColumns Then
                            Dim DBname1 As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                            .Parameters.AddWithValue("@" & DBname1, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & DBname1
                            sParaList = sParaList & "@" & DBname1
                            Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                            .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                            FieldNameList = FieldNameList & "," & DBname2
                            sParaList = sParaList & ",@" & DBname2
                        Else
                            .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & "RowCategory"
                            sParaList = sParaList & "@RowCategory"
                            .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                            FieldNameList = FieldNameList & ",RowDataValue"
                            sParaList = sParaList & ",@RowDataValue"
                        End If
                    End With
                Else
                    FieldNameList = ""
                    sParaList = ""
                    Dim colID As Integer = 0
                    ' Rebuilt for every row, so CorrectFieldName sees only this row's earlier
                    ' names when it numbers a repeated name. This reproduces the numbering
                    ' CreateColDBName gave the table columns.
                    gColDBNameList = New List(Of String)
                    ' Only the columns this row has cells for are listed in the INSERT; table
                    ' columns without a cell receive no value from this statement.
                    For Each col As ReportColumn In Row.coldata
                        ' colID is 1-based and indexes columnDescList. A colID of 0 or one beyond
                        ' the list throws, and the outer handler then stops all remaining rows.
                        If columnDescList(col.colID - 1).colType = qbReportColType.RowData Then
                            FieldName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False, "")
                        Else
                            FieldName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False, columnDescList(col.colID - 1).colValue)
                        End If
                        gColDBNameList.Add(FieldName)
                        If ReportFilters.UseStandardizeColumns Then
                            ' Standardized names use the cell's colID, so the cell with colID 3
                            ' goes to col3. colID is set back to 0 after each cell.
                            colID = col.colID
                        End If
                        With commandSQL
                            If ReportFilters.UseStandardizeColumns Then
                                FieldName = "col" & colID
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & comma & FieldName
                                sParaList = sParaList & comma & "@" & FieldName
                            Else
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & comma & FieldName
                                sParaList = sParaList & comma & "@" & FieldName
                            End If
                            ' comma is empty for the first cell and "," after it, which gives
                            ' lists such as "a,b,c" with no leading comma. It is reset at NextRow.
                            addRecord = True
                            If addRecord Then
                                comma = ","
                            End If
                        End With
                        colID = 0
                    Next
                    With commandSQL
                        ' Contains is a substring test on the joined list. In plain mode, a cell
                        ' column whose name includes RowCategory suppresses the extra value.
                        ' Standardized names have the form colN and never match, so in that mode
                        ' the extra values are added every time.
                        If Not FieldNameList.Contains("RowCategory") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                                .Parameters.AddWithValue("@" & DBname, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & comma & DBname
                                sParaList = sParaList & comma & "@" & DBname
                            Else
                                .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & comma & "RowCategory"
                                sParaList = sParaList & comma & "@RowCategory"
                            End If
                        End If
                        ' A fixed "," is safe here: by this point either a cell or RowCategory is
                        ' already in the list, because RowCategory is added whenever the list is
                        ' still empty. In standardized mode RowDataType goes to colN-1, e.g. col6
                        ' when N = 7.
                        If Not FieldNameList.Contains("RowDataType") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname1 As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 1)
                                .Parameters.AddWithValue("@" & DBname1, gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & "," & DBname1
                                sParaList = sParaList & ",@" & DBname1
                            Else
                                .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & ",RowDataType"
                                sParaList = sParaList & ",@RowDataType"
                            End If
                        End If
                        If Not FieldNameList.Contains("RowDataValue") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                                .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                                FieldNameList = FieldNameList & "," & DBname2
                                sParaList = sParaList & ",@" & DBname2
                            Else
                                .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                                FieldNameList = FieldNameList & ",RowDataValue"
                                sParaList = sParaList & ",@RowDataValue"
                            End If
                        End If
                    End With
                End If
                ' The statement is complete here. For a plain text row it reads INSERT INTO table
                ' ( RowCategory,RowDataValue ) VALUES ( @RowCategory,@RowDataValue ).
                SQLInsert = SQLInsert & FieldNameList & " ) VALUES ( " & sParaList & " )"
                ' Rows whose category description matches one in RowCategoryNotToQueryList are
                ' built but not executed. The jump still reaches the Dispose call and the resets
                ' at NextRow.
                For Each skippedCategory As qbRowCategory In ReportFilters.RowCategoryNotToQueryList
                    Dim skippedCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(skippedCategory)
                    Dim rowCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)
                    If skippedCategoryName = rowCategoryName Then GoTo NextRow
                Next
                With commandSQL
                    ' The connection is shared, and this routine neither opens nor closes it.
                    ' ExecuteNonQuery needs it open.
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLInsert
                    .ExecuteNonQuery()
                End With

NextRow:
                commandSQL.Dispose()
                comma = ""
                addRecord = False
            Next
        Catch ex As System.Exception
            ' The failing statement text is logged, but its parameter values are not.
            glog.LogEntry(gError, ex.Message & ". Method: SendReportDataToDatabaseSqlServer. Query: " & SQLInsert, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseSqlServer", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "SendReportDataToDatabaseAccess"

    ''' <summary>
    ''' Same row-by-row logic as the SQL Server routine, but with OleDbCommand on oConnAccess. OleDb
    ''' binds parameters by position, and here the parameters are added in the same order as their
    ''' placeholders appear in the statement. Keep that order when editing.
    ''' </summary>
    Private Sub SendReportDataToDatabaseAccess()
        Dim SQLInsert As String = ""
        Dim FieldNameList As String = ""
        Dim sParaList As String = ""
        Dim FieldName As String = ""
        Dim comma As String = ""

        Dim addRecord As Boolean = False
        Try
            For Each Row As ReportRow In reportData.rows
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                FieldNameList = ""
                sParaList = ""
                SQLInsert = "INSERT INTO " & DatabaseTableName & " ( "
                commandAccess = New OleDbCommand
                commandAccess.Parameters.Clear()
                ' Text rows write only category and text, named as in the SQL Server routine.
                If Row.rowCategory = qbRowCategory.TextRow Then
                    With commandAccess
                        If ReportFilters.UseStandardizeColumns Then
                            Dim DBname1 As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                            .Parameters.AddWithValue("@" & DBname1, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & DBname1
                            sParaList = sParaList & "@" & DBname1
                            Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                            .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                            FieldNameList = FieldNameList & "," & DBname2
                            sParaList = sParaList & ",@" & DBname2
                        Else
                            .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & "RowCategory"
                            sParaList = sParaList & "@RowCategory"
                            .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                            FieldNameList = FieldNameList & ",RowDataValue"
                            sParaList = sParaList & ",@RowDataValue"
                        End If
                    End With
                Else
                    FieldNameList = ""
                    sParaList = ""
                    Dim colID As Integer = 0
                    ' Rebuilt for each row, for the same duplicate-name numbering that
                    ' CreateColDBName used when the table was made.
                    gColDBNameList = New List(Of String)
                    For Each col As ReportColumn In Row.coldata
                        If columnDescList(col.colID - 1).colType = qbReportColType.RowData Then
                            FieldName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False, "")
                        Else
                            FieldName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False, columnDescList(col.colID - 1).colValue)
                        End If
                        gColDBNameList.Add(FieldName)
                        If ReportFilters.UseStandardizeColumns Then
                            colID = col.colID
                        End If
                        With commandAccess
                            If ReportFilters.UseStandardizeColumns Then
                                FieldName = "col" & colID
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & comma & FieldName
                                sParaList = sParaList & comma & "@" & FieldName
                            Else
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & comma & FieldName
                                sParaList = sParaList & comma & "@" & FieldName
                            End If
                            addRecord = True
                            If addRecord = True Then
                                comma = ","
                            End If
                        End With
                        colID = 0
                    Next
                    With commandAccess
                        If Not FieldNameList.Contains("RowCategory") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                                .Parameters.AddWithValue("@" & DBname, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & comma & DBname
                                sParaList = sParaList & comma & "@" & DBname
                            Else
                                .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & comma & "RowCategory"
                                sParaList = sParaList & comma & "@RowCategory"
                            End If
                        End If
                        If Not FieldNameList.Contains("RowDataType") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname1 As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 1)
                                .Parameters.AddWithValue("@" & DBname1, gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & "," & DBname1
                                sParaList = sParaList & ",@" & DBname1
                            Else
                                .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & ",RowDataType"
                                sParaList = sParaList & ",@RowDataType"
                            End If
                        End If
                        If Not FieldNameList.Contains("RowDataValue") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                                .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                                FieldNameList = FieldNameList & "," & DBname2
                                sParaList = sParaList & ",@" & DBname2
                            Else
                                .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                                FieldNameList = FieldNameList & ",RowDataValue"
                                sParaList = sParaList & ",@RowDataValue"
                            End If
                        End If
                    End With
                End If
                SQLInsert = SQLInsert & FieldNameList & " ) VALUES ( " & sParaList & " )"
                ' Skipped categories are compared by their description text, not by enum value.
                For Each skippedCategory As qbRowCategory In ReportFilters.RowCategoryNotToQueryList
                    Dim skippedCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(skippedCategory)
                    Dim rowCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)
                    If skippedCategoryName = rowCategoryName Then GoTo NextRow
                Next
                With commandAccess
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = SQLInsert
                    .ExecuteNonQuery()
                End With

NextRow:
                commandAccess.Dispose()
                comma = ""
                addRecord = False
            Next
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendReportDataToDatabaseAccess. Query: " & SQLInsert, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseAccess", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "SendReportDataToDatabaseMySQLServer"

    Private Sub SendReportDataToDatabaseMySQLServer()
        Dim SQLInsert As String = ""
        Dim FieldNameList As String = ""
        Dim sParaList As String = ""
        Dim FieldName As String = ""
        Dim Comma As String = ""

        Dim addRecord As Boolean = False
        Try
            For Each Row As ReportRow In reportData.rows
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                FieldNameList = ""
                sParaList = ""
                SQLInsert = "INSERT INTO " & DatabaseTableName & " ( "
                commandMySQL = New MySqlCommand
                commandMySQL.Parameters.Clear()
                If Row.rowCategory = qbRowCategory.TextRow Then
                    With commandMySQL
                        If ReportFilters.UseStandardizeColumns Then
                            Dim DBname1 As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                            .Parameters.AddWithValue("@" & DBname1, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & DBname1
                            sParaList = sParaList & "@" & DBname1
                            Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                            .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                            FieldNameList = FieldNameList & "," & DBname2
                            sParaList = sParaList & ",@" & DBname2
                        Else
                            .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                            FieldNameList = FieldNameList & "RowCategory"
                            sParaList = sParaList & "@RowCategory"
                            .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                            FieldNameList = FieldNameList & ",RowDataValue"
                            sParaList = sParaList & ",@RowDataValue"
                        End If
                    End With
                Else
                    FieldNameList = ""
                    sParaList = ""
                    Dim colID As Integer = 0
                    gColDBNameList = New List(Of String)
                    For Each col As ReportColumn In Row.coldata
                        If columnDescList(col.colID - 1).colType = qbReportColType.RowData Then
                            FieldName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False, "")
                        Else
                            FieldName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False, columnDescList(col.colID - 1).colValue)
                        End If
                        gColDBNameList.Add(FieldName)
                        If ReportFilters.UseStandardizeColumns Then
                            colID = col.colID
                        End If
                        With commandMySQL
                            If ReportFilters.UseStandardizeColumns Then
                                FieldName = "col" & colID
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & Comma & FieldName
                                sParaList = sParaList & Comma & "@" & FieldName
                            Else
                                .Parameters.AddWithValue("@" & FieldName, col.colValue)
                                FieldNameList = FieldNameList & Comma & FieldName
                                sParaList = sParaList & Comma & "@" & FieldName
                            End If
                            addRecord = True
                            If addRecord Then
                                Comma = ","
                            End If
                        End With
                        colID = 0
                    Next
                    ' The three extra values follow the same naming and substring rules as in the
                    ' SQL Server routine.
                    With commandMySQL
                        If Not FieldNameList.Contains("RowCategory") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 2)
                                .Parameters.AddWithValue("@" & DBname, gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & Comma & DBname
                                sParaList = sParaList & Comma & "@" & DBname
                            Else
                                .Parameters.AddWithValue("@RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory))
                                FieldNameList = FieldNameList & Comma & "RowCategory"
                                sParaList = sParaList & Comma & "@RowCategory"
                            End If
                        End If
                        If Not FieldNameList.Contains("RowDataType") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname As String = "col" & (gColDBNameUseStandardizeColumnsList.Count - 1)
                                .Parameters.AddWithValue("@" & DBname, gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & "," & DBname
                                sParaList = sParaList & ",@" & DBname
                            Else
                                .Parameters.AddWithValue("@RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType))
                                FieldNameList = FieldNameList & ",RowDataType"
                                sParaList = sParaList & ",@RowDataType"
                            End If
                        End If
                        If Not FieldNameList.Contains("RowDataValue") Then
                            If ReportFilters.UseStandardizeColumns Then
                                Dim DBname2 As String = "col" & gColDBNameUseStandardizeColumnsList.Count
                                .Parameters.AddWithValue("@" & DBname2, Row.rowValue)
                                FieldNameList = FieldNameList & "," & DBname2
                                sParaList = sParaList & ",@" & DBname2
                            Else
                                .Parameters.AddWithValue("@RowDataValue", Row.rowValue)
                                FieldNameList = FieldNameList & ",RowDataValue"
                                sParaList = sParaList & ",@RowDataValue"
                            End If
                        End If
                    End With
                End If
                SQLInsert = SQLInsert & FieldNameList & " ) VALUES ( " & sParaList & " )"
                ' The With block only shortens access to ReportFilters; the category skip works as
                ' in the other routines.
                With ReportFilters
                    For Each skippedCategory As qbRowCategory In .RowCategoryNotToQueryList
                        Dim skippedCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(skippedCategory)
                        Dim rowCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)
                        If skippedCategoryName = rowCategoryName Then GoTo NextRow
                    Next
                End With
                With commandMySQL
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLInsert
                    .ExecuteNonQuery()
                End With

NextRow:
                commandMySQL.Dispose()
                Comma = ""
                addRecord = False
            Next
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendReportDataToDatabaseMySQLServer. Query: " & SQLInsert, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseMySQLServer", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "SendReportDataToDatabaseOracle"

    ''' <summary>
    ''' Builds the same statement shape with ":" placeholders and OracleParameter through
    ''' oConnOracle. It uses the descriptive column names whether or not UseStandardizeColumns is
    ''' set. Parameters are added in placeholder order, which matters because ODP.NET binds by
    ''' position unless BindByName is set.
    ''' </summary>
    Private Sub SendReportDataToDatabaseOracle()
        Dim SQLInsert As String = ""
        Dim FieldNameList As String = ""
        Dim sParaList As String = ""
        Dim FieldName As String = ""
        Dim comma As String = ""

        Dim addRecord As Boolean = False
        Try
            For Each Row As ReportRow In reportData.rows
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                FieldNameList = ""
                sParaList = ""
                SQLInsert = "INSERT INTO " & DatabaseTableName & " ( "
                commandOracle = New OracleCommand
                commandOracle.Parameters.Clear()
                If Row.rowCategory = qbRowCategory.TextRow Then
                    With commandOracle
                        ' A text row writes RowCategory and RowDataValue under their fixed names.
                        .Parameters.Add(New OracleParameter("RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)))
                        FieldNameList = FieldNameList & "RowCategory"
                        sParaList = sParaList & ":RowCategory"
                        .Parameters.Add(New OracleParameter("RowDataValue", Row.rowValue))
                        FieldNameList = FieldNameList & ",RowDataValue"
                        sParaList = sParaList & ",:RowDataValue"
                    End With
                Else
                    ' Rebuilt for each row, for the same duplicate-name numbering that
                    ' CreateColDBName used.
                    gColDBNameList = New List(Of String)
                    For Each col As ReportColumn In Row.coldata
                        ' Cancel is also checked inside the cell loop, so a cancel can stop
                        ' partway through a row, before that row's statement runs.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        If columnDescList(col.colID - 1).colType = qbReportColType.RowData Then
                            FieldName = CorrectFieldName(columnDescList(col.colID - 1).colValue, False, "")
                        Else
                            FieldName = CorrectFieldName(gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumDescriptionByCode(columnDescList(col.colID - 1).colType), False, columnDescList(col.colID - 1).colValue)
                        End If
                        gColDBNameList.Add(FieldName)
                        With commandOracle
                            .Parameters.Add(New OracleParameter(FieldName & "", col.colValue))
                            FieldNameList = FieldNameList & comma & FieldName
                            sParaList = sParaList & comma & ":" & FieldName
                            addRecord = True
                            If addRecord = True Then
                                comma = ","
                            End If
                        End With
                    Next
                    With commandOracle
                        ' The extra values use the fixed names RowCategory, RowDataType and
                        ' RowDataValue, with placeholders such as :RowCategory.
                        If Not FieldNameList.Contains("RowCategory") Then
                            .Parameters.Add(New OracleParameter("RowCategory", gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)))
                            FieldNameList = FieldNameList & comma & "RowCategory"
                            sParaList = sParaList & comma & ":RowCategory"
                        End If
                        If Not FieldNameList.Contains("RowDataType") Then
                            .Parameters.Add(New OracleParameter("RowDataType", gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumDescriptionByCode(Row.rowType)))
                            FieldNameList = FieldNameList & ",RowDataType"
                            sParaList = sParaList & ",:RowDataType"
                        End If
                        If Not FieldNameList.Contains("RowDataValue") Then
                            .Parameters.Add(New OracleParameter("RowDataValue", Row.rowValue))
                            FieldNameList = FieldNameList & ",RowDataValue"
                            sParaList = sParaList & ",:RowDataValue"
                        End If
                    End With
                End If
                SQLInsert = SQLInsert & FieldNameList & " ) VALUES ( " & sParaList & " )"

                For Each skippedCategory As qbRowCategory In ReportFilters.RowCategoryNotToQueryList
                    Dim skippedCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(skippedCategory)
                    Dim rowCategoryName = gEnum.GetQBEnumByEnumType(EnumType.qbRowCategory).GetEnumDescriptionByCode(Row.rowCategory)
                    If skippedCategoryName = rowCategoryName Then GoTo NextRow
                Next
                With commandOracle
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = SQLInsert
                    .ExecuteNonQuery()
                End With
NextRow:
                commandOracle.Dispose()
                comma = ""
                addRecord = False
            Next
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendReportDataToDatabaseOracle. Query: " & SQLInsert, gMyName, False)
            NewError(ReportDisplayName, "SendReportDataToDatabaseOracle", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Send Report Rq and Walk Rs functions"

    ''' <summary>
    ''' Builds and sends one request and leaves the reply text in gResponse. Each call replaces
    ''' gXmlBuilder with a new XMLBLDR, so GetXmlRequest afterwards returns this request. On an
    ''' exception, gResponse is emptied and gResponseQBError holds the message, which is how callers
    ''' detect the failure. An empty reply without an exception leaves gResponseQBError as it was.
    ''' </summary>
    Private Sub SendReportRqToQB(ByVal _ReportDateMacro As qbReportDateMacro, ByVal _FromReportDate As String, ByVal _ToReportDate As String, Optional _runpassedDays As Boolean = False)
        Try
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            ' If BuildXml_RqReport fails, it logs and returns, and the partly built request is
            ' still sent below.
            BuildXml_RqReport(_ReportDateMacro, _FromReportDate, _ToReportDate, _runpassedDays)
            ' Cleared first so that an exception during sending cannot leave the previous reply in
            ' place.
            gResponse = ""
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Report: " & ReportDisplayName & "." & ex.Message, gMyName, False)
            NewError(ReportDisplayName, "SendReportRqToQB", "Response: " & gResponse & ex.Message, "")
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report query into gXmlBuilder: root aggregate, report name, period, then each
    ''' optional element that both its Allows flag and a set filter value call for. Elements are
    ''' written in call order, so moving a block changes the element order in the request. Errors
    ''' are logged and the partial request is left in the builder.
    ''' </summary>
    Private Sub BuildXml_RqReport(ByVal _ReportDateMacro As qbReportDateMacro, ByVal _FromReportDate As String, ByVal _ToReportDate As String, Optional _runpassedDays As Boolean = False)
        Try
            'Set up the request
            Dim rootName As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
            With gXmlBuilder
                ' With a ReportType tag T, the aggregate is TQueryRq and its first element TType
                ' carries the ReportName tag. WalkReportQueryRs looks for TQueryRs in the reply.
                .OpenAggregateOnly(rootName & "QueryRq", "", "", "")
                .CreateElement(rootName & "Type", gEnum.GetQBEnumByEnumType(EnumType.qbReportName).GetEnumXMLtagByCode(ReportName))
                ' FiscalYear is sent only for budget summary reports.
                If ReportType = qbReportType.BudgetSummaryReport Then
                    .CreateElement("FiscalYear", ReportFilters.FiscalYear)
                End If
                ' A BudgetCriterion of None is left out even when the report allows the element.
                If AllowsBudgetCriterion Then
                    If ReportFilters.BudgetCriterion <> qbBudgetCriterion.None Then
                        .CreateElement("BudgetCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbBudgetCriterion).GetEnumXMLtagByCode(ReportFilters.BudgetCriterion))
                    End If
                End If
                ' A custom period is sent as a ReportPeriod aggregate with explicit dates. Any
                ' other macro is sent by its tag as ReportDateMacro, without dates.
                If _ReportDateMacro = qbReportDateMacro.Custom Then
                    .OpenAggregateOnly("ReportPeriod", "", "", "")
                    ' For these report names, a passed-days run writes only ToReportDate.
                    ' FromReportDate is not sent.
                    If _runpassedDays And (ReportName = qbReportName.NewCustomerSales Or ReportName = qbReportName.NewItemSales Or ReportName = qbReportName.NewVendorPurchases Or ReportName = qbReportName.NewPayeeExpenses Or ReportName = qbReportName.PayrollPaycheckListDetail Or ReportName = qbReportName.PayrollPaycheckListSummary Or ReportName = qbReportName.ProfitLossByClassDetail Or ReportName = qbReportName.ProfitAndLossByClass) Then
                        Dim qbdate As String = .QBFormatDate(_ToReportDate)
                        ' A date that QBFormatDate turns into an empty string is left out, so
                        ' ReportPeriod can end up holding one date or none.
                        If qbdate <> "" Then
                            .CreateElement("ToReportDate", .QBFormatDate(_ToReportDate))
                        End If
                    Else
                        Dim qbdate As String = .QBFormatDate(_FromReportDate)
                        If qbdate <> "" Then
                            .CreateElement("FromReportDate", .QBFormatDate(_FromReportDate))
                        End If
                        qbdate = .QBFormatDate(_ToReportDate)
                        If qbdate <> "" Then
                            .CreateElement("ToReportDate", .QBFormatDate(_ToReportDate))
                        End If
                    End If
                    .EndAggregate("ReportPeriod")
                Else
                    Dim ReportDateMacro As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportDateMacro).GetEnumXMLtagByCode(_ReportDateMacro)
                    .CreateElement("ReportDateMacro", ReportDateMacro)
                End If
                ' A type filter takes precedence: when AccountTypeFilter is set, the FullName list
                ' is ignored, and with neither set the aggregate is omitted. The entity and item
                ' filters below follow the same rule.
                If AllowsReportAccountFilter Then
                    If ReportFilters.AccountTypeFilter <> qbAccountTypeFilter.None Then
                        .OpenAggregateOnly("ReportAccountFilter", "", "", "")
                        .CreateElement("AccountTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbAccountTypeFilter).GetEnumXMLtagByCode(ReportFilters.AccountTypeFilter))
                        .EndAggregate("ReportAccountFilter")
                    Else
                        If ReportFilters.AccountFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportAccountFilter", "", "", "")
                            For Each accountFullName As String In ReportFilters.AccountFullNameList
                                .CreateElement("FullName", accountFullName)
                            Next
                            .EndAggregate("ReportAccountFilter")
                        End If
                    End If
                End If
                If AllowsReportEntityFilter Then
                    If ReportFilters.EntityTypeFilter <> qbEntityTypeFilter.None Then
                        .OpenAggregateOnly("ReportEntityFilter", "", "", "")
                        .CreateElement("EntityTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbEntityTypeFilter).GetEnumXMLtagByCode(ReportFilters.EntityTypeFilter))
                        .EndAggregate("ReportEntityFilter")
                    Else
                        If ReportFilters.EntityFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportEntityFilter", "", "", "")
                            For Each entityFullName As String In ReportFilters.EntityFullNameList
                                .CreateElement("FullName", entityFullName)
                            Next
                            .EndAggregate("ReportEntityFilter")
                        End If
                    End If
                End If
                If AllowsReportItemFilter Then
                    If ReportFilters.ItemTypeFilter <> qbItemTypeFilter.None Then
                        .OpenAggregateOnly("ReportItemFilter", "", "", "")
                        .CreateElement("ItemTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbItemTypeFilter).GetEnumXMLtagByCode(ReportFilters.ItemTypeFilter))
                        .EndAggregate("ReportItemFilter")
                    Else
                        If ReportFilters.ItemFullNameList.Count > 0 Then
                            .OpenAggregateOnly("ReportItemFilter", "", "", "")
                            For Each itemFullName As String In ReportFilters.ItemFullNameList
                                .CreateElement("FullName", itemFullName)
                            Next
                            .EndAggregate("ReportItemFilter")
                        End If
                    End If
                End If
                ' Names in ClassFullNameList take precedence over ClassFullNameWithChildren. The
                ' latter is sent as FullNameWithChildren when it contains ":" and as FullName
                ' otherwise, so "A:B" goes out as FullNameWithChildren and "A" as FullName.
                If AllowsReportClassFilter Then
                    If ReportFilters.ClassFullNameList.Count > 0 Then
                        .OpenAggregateOnly("ReportClassFilter", "", "", "")
                        For Each CF As String In ReportFilters.ClassFullNameList
                            .CreateElement("FullName", CF)
                        Next
                        .EndAggregate("ReportClassFilter")
                    Else
                        If ReportFilters.ClassFullNameWithChildren.Any Then
                            If ReportFilters.ClassFullNameWithChildren.Contains(":") Then
                                .OpenAggregateOnly("ReportClassFilter", "", "", "")
                                .CreateElement("FullNameWithChildren", ReportFilters.ClassFullNameWithChildren)
                                .EndAggregate("ReportClassFilter")
                            Else
                                .OpenAggregateOnly("ReportClassFilter", "", "", "")
                                .CreateElement("FullName", ReportFilters.ClassFullNameWithChildren)
                                .EndAggregate("ReportClassFilter")
                            End If
                        End If
                    End If
                End If
                ' All transaction types are written as separate TxnTypeFilter elements inside one
                ' ReportTxnTypeFilter aggregate; an empty list writes no aggregate.
                If AllowsReportTxnTypeFilter Then
                    If ReportFilters.TxnTypeFilterList.Count > 0 Then
                        .OpenAggregateOnly("ReportTxnTypeFilter", "", "", "")
                        For Each filterTxnType As qbTxnTypeFilter In ReportFilters.TxnTypeFilterList
                            .CreateElement("TxnTypeFilter", gEnum.GetQBEnumByEnumType(EnumType.qbTxnTypeFilter).GetEnumXMLtagByCode(filterTxnType))
                        Next
                        .EndAggregate("ReportTxnTypeFilter")
                    End If
                End If
                If AllowsReportDetailLevelFilter Then
                    If ReportFilters.ReportDetailLevelFilter <> qbReportDetailLevelFilter.NotSet Then
                        .CreateElement("ReportDetailLevelFilter", gEnum.GetQBEnumByEnumType(EnumType.qbReportDetailLevelFilter).GetEnumXMLtagByCode(ReportFilters.ReportDetailLevelFilter))
                    End If
                End If
                ' Without an explicit posting status, detail reports are sent with Posting and
                ' other report types send nothing.
                If AllowsReportPostingStatusFilter Then
                    If ReportFilters.ReportPostingStatusFilter <> qbReportPostingStatusFilter.None Then
                        .CreateElement("ReportPostingStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbReportPostingStatusFilter).GetEnumXMLtagByCode(ReportFilters.ReportPostingStatusFilter))
                    ElseIf ReportType = qbReportType.GeneralDetailReport Then
                        .CreateElement("ReportPostingStatusFilter", gEnum.GetQBEnumByEnumType(EnumType.qbReportPostingStatusFilter).GetEnumXMLtagByCode(qbReportPostingStatusFilter.Posting))
                    End If
                End If
                If AllowsSummarizeColumnsBy Then
                    If ReportFilters.SummarizeColumnsBy <> qbSummarizeColumnsRowsBy.None Then
                        .CreateElement("SummarizeColumnsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeColumnsRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeColumnsBy))
                    End If
                End If
                If AllowsSummarizeBudgetColumnsBy Then
                    If ReportFilters.SummarizeBudgetColumnsBy <> qbSummarizeBudgetColumnsBy.None Then
                        .CreateElement("SummarizeBudgetColumnsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeBudgetColumnsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeBudgetColumnsBy))
                    End If
                End If
                ' Likewise, when the filter leaves SummarizeRowsBy at None, detail reports are
                ' sent with TotalOnly.
                If AllowsSummarizeRowsBy Then
                    If ReportFilters.SummarizeRowsBy <> qbSummarizeColumnsRowsBy.None Then
                        .CreateElement("SummarizeRowsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeColumnsRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeRowsBy))
                    ElseIf ReportType = qbReportType.GeneralDetailReport Then
                        .CreateElement("SummarizeRowsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeColumnsRowsBy).GetEnumXMLtagByCode(qbSummarizeColumnsRowsBy.TotalOnly))
                    End If
                End If
                If AllowsSummarizeBudgetRowsBy Then
                    If ReportFilters.SummarizeBudgetRowsBy <> qbSummarizeBudgetRowsBy.None Then
                        .CreateElement("SummarizeBudgetRowsBy", gEnum.GetQBEnumByEnumType(EnumType.qbSummarizeBudgetRowsBy).GetEnumXMLtagByCode(ReportFilters.SummarizeBudgetRowsBy))
                    End If
                End If
                ' One element per entry, in list order; an empty list writes nothing.
                If AllowsIncludeColumn Then
                    For Each IC As qbIncludeColumn In ReportFilters.IncludeColumn
                        .CreateElement("IncludeColumn", gEnum.GetQBEnumByEnumType(EnumType.qbIncludeColumn).GetEnumXMLtagByCode(IC))
                    Next
                End If
                If AllowsIncludeAccounts Then
                    If ReportFilters.IncludeAccounts <> qbIncludeAccounts.None Then
                        .CreateElement("IncludeAccounts", gEnum.GetQBEnumByEnumType(EnumType.qbIncludeAccounts).GetEnumXMLtagByCode(ReportFilters.IncludeAccounts))
                    End If
                End If
                If AllowsReportAsOf Then
                    Dim ReportAsOfxmlTag As String = ""
                    ' The as-of element name depends on the report type. Budget and general summary
                    ' reports and any type not listed leave it empty.
                    Select Case ReportType
                        Case qbReportType.AgingReport
                            ReportAsOfxmlTag = "ReportAgingAsOf"
                        Case qbReportType.GeneralDetailReport
                            ReportAsOfxmlTag = "ReportOpenBalanceAsOf"
                        Case qbReportType.BudgetSummaryReport
                        Case qbReportType.GeneralSummaryReport
                    End Select
                    ' The element is written whenever ReportAsOf is set, under whatever name the
                    ' Select above chose.
                    If ReportFilters.ReportAsOf <> qbReportAsOf.None Then
                        .CreateElement(ReportAsOfxmlTag, gEnum.GetQBEnumByEnumType(EnumType.qbReportAsOf).GetEnumXMLtagByCode(ReportFilters.ReportAsOf))
                    End If
                End If
                If AllowsIncludeSubcolumns Then
                    ' Only True is written; False writes nothing.
                    If ReportFilters.IncludeSubcolumns Then
                        .CreateElement("IncludeSubcolumns", .QBFormatBoolean(ReportFilters.IncludeSubcolumns))
                    End If
                End If
                If AllowsReportCalendar Then
                    If ReportFilters.ReportCalendar <> qbReportCalendar.None Then
                        .CreateElement("ReportCalendar", gEnum.GetQBEnumByEnumType(EnumType.qbReportCalendar).GetEnumXMLtagByCode(ReportFilters.ReportCalendar))
                    End If
                End If
                If AllowsReturnRows Then
                    If ReportFilters.ReturnRows <> qbReturnColumnsRows.None Then
                        .CreateElement("ReturnRows", gEnum.GetQBEnumByEnumType(EnumType.qbReturnColumnsRows).GetEnumXMLtagByCode(ReportFilters.ReturnRows))
                    End If
                End If
                If AllowsReturnColumns Then
                    If ReportFilters.ReturnColumns <> qbReturnColumnsRows.None Then
                        .CreateElement("ReturnColumns", gEnum.GetQBEnumByEnumType(EnumType.qbReturnColumnsRows).GetEnumXMLtagByCode(ReportFilters.ReturnColumns))
                    End If
                End If
                If AllowsReportBasis Then
                    If ReportFilters.ReportBasis <> qbReportBasis.None Then
                        .CreateElement("ReportBasis", gEnum.GetQBEnumByEnumType(EnumType.qbReportBasis).GetEnumXMLtagByCode(ReportFilters.ReportBasis))
                    End If
                End If
                .EndAggregate(rootName & "QueryRq")
            End With
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_RqReport. " & ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "BuildXml_RqReport", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Parses a reply, by default gResponse, and walks every ReportRet it finds. The status
    ''' attributes of the TQueryRs element are copied into gStatusCode, gStatusSeverity and
    ''' gStatusMessage only when exactly one such element exists; otherwise nothing is parsed and
    ''' those values stay as they were. Malformed XML, a missing status attribute or a non-numeric
    ''' code is logged and ends the walk.
    ''' </summary>
    Private Sub WalkReportQueryRs(Optional ByVal _response As String = "")
        Try
            Dim docX As New XmlDocument
            If _response <> "" Then
                docX.LoadXml(_response)
            Else
                docX.LoadXml(gResponse)
            End If
            Dim rootName As String = gEnum.GetQBEnumByEnumType(EnumType.qbReportType).GetEnumXMLtagByCode(ReportType)
            Dim NodeList As XmlNodeList = docX.GetElementsByTagName(rootName & "QueryRs")
            ' With zero or several TQueryRs elements the reply is ignored entirely.
            If NodeList.Count = 1 Then
                gResponseNode = NodeList.Item(0)
                Dim att As XmlAttributeCollection = gResponseNode.Attributes()
                gStatusCode = att.GetNamedItem("statusCode").Value
                gStatusSeverity = att.GetNamedItem("statusSeverity").Value
                gStatusMessage = att.GetNamedItem("statusMessage").Value
                ' Every code from zero upward is walked, so positive codes still produce data. A
                ' negative code leaves columnDescList and reportData as they were.
                If Integer.Parse(gStatusCode) >= 0 Then
                    ' "//ReportRet" searches from the document root, not only below gResponseNode.
                    ' Each WalkReportRet call replaces columnDescList and reportData, so with
                    ' several ReportRet elements only the last one walked remains.
                    Dim NodeListRet As XmlNodeList = gResponseNode.SelectNodes("//ReportRet")
                    For i As Integer = 0 To NodeListRet.Count - 1
                        Dim ReportRetNode As XmlNode = NodeListRet.Item(i)
                        WalkReportRet(ReportRetNode)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: WalkReportQueryRs. " & ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "WalkReportQueryRs", ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Turns one ReportRet element into header fields, column descriptions and rows, then appends
    ''' three extra columns for each row's category, type and text. Columns and rows are replaced,
    ''' not merged. An exception ends the walk with whatever was built so far, and the three extra
    ''' columns are then not added.
    ''' </summary>
    Private Sub WalkReportRet(ReportRet As XmlNode)
        Try
            If ReportRet Is Nothing Then
                Exit Sub
            End If

            If Not ReportRet.SelectSingleNode("./ReportTitle") Is Nothing Then
                ReportTitle = ReportRet.SelectSingleNode("./ReportTitle").InnerText
            End If

            If Not ReportRet.SelectSingleNode("./ReportSubtitle") Is Nothing Then
                ReportSubtitle = ReportRet.SelectSingleNode("./ReportSubtitle").InnerText
            End If

            If Not ReportRet.SelectSingleNode("./ReportBasis") Is Nothing Then
                ReportBasisRs = gEnum.GetQBEnumByEnumType(EnumType.qbReportBasis).GetEnumCodeByXmlTag(ReportRet.SelectSingleNode("./ReportBasis").InnerText)
            End If

            If Not ReportRet.SelectSingleNode("./NumRows") Is Nothing Then
                ' Integer.Parse throws on a non-numeric count, which ends the walk through the
                ' outer handler.
                NumRows = Integer.Parse(ReportRet.SelectSingleNode("./NumRows").InnerText)
            End If

            If Not ReportRet.SelectSingleNode("./NumColumns") Is Nothing Then
                NumColumns = Integer.Parse(ReportRet.SelectSingleNode("./NumColumns").InnerText)
            End If

            If Not ReportRet.SelectSingleNode("./NumColTitleRows") Is Nothing Then
                NumColTitleRows = Integer.Parse(ReportRet.SelectSingleNode("./NumColTitleRows").InnerText)
            End If
            ' Replaced before parsing, so nothing from an earlier reply or chunk is mixed in.
            columnDescList = New List(Of ReportColumn)
            reportData = New ReportData
            Dim NodeListColDesc As XmlNodeList = ReportRet.SelectNodes("./ColDesc")
            Dim colDesc As New ReportColumn
            If Not NodeListColDesc Is Nothing Then
                For i As Integer = 0 To NodeListColDesc.Count - 1
                    Dim isOK As Boolean = False
                    colDesc = New ReportColumn
                    Dim ColDescNode As XmlNode = NodeListColDesc.Item(i)
                    Dim attrib As XmlAttributeCollection = ColDescNode.Attributes
                    If attrib.GetNamedItem("colID") IsNot Nothing Then
                        colDesc.colID = Integer.Parse(attrib.GetNamedItem("colID").Value)
                    End If

                    ' Any dataType attribute, whatever its value, sets STRTYPE. Without the
                    ' attribute, dataType keeps ReportColumn's initial value.
                    If attrib.GetNamedItem("dataType") IsNot Nothing Then
                        colDesc.dataType = qbColumnsDataType.STRTYPE
                    End If

                    ' Each ColDesc is expected to have at least one ColTitle. With none, Item(0)
                    ' is Nothing, reading its Attributes throws, and the outer handler ends the
                    ' walk.
                    Dim ColTitleList As XmlNodeList = ColDescNode.SelectNodes("./ColTitle")
                    If Not ColTitleList Is Nothing Then
                        Dim Coltitle As XmlNode = ColTitleList.Item(0)
                        Dim attribT As XmlAttributeCollection = Coltitle.Attributes
                        If attribT.GetNamedItem("titleRow") IsNot Nothing Then
                            colDesc.titleRow = attribT.GetNamedItem("titleRow").Value
                        End If
                        If attribT.GetNamedItem("value") IsNot Nothing Then
                            colDesc.colValue = attribT.GetNamedItem("value").Value
                        End If
                        ' A second title row is appended to the first with no separator; titles
                        ' "Total" and "Hours" give "TotalHours", which then feeds the column's
                        ' database name. Further title rows are not read.
                        If ColTitleList.Count > 1 Then
                            Coltitle = ColTitleList.Item(1)
                            attribT = Coltitle.Attributes
                            If attribT.GetNamedItem("value") IsNot Nothing Then
                                colDesc.colValue &= attribT.GetNamedItem("value").Value
                            End If
                        End If
                    End If
                    ' A missing ColType element or a failed lookup falls back to RowData, so the
                    ' column is named from its title.
                    Try
                        colDesc.colType = gEnum.GetQBEnumByEnumType(EnumType.qbReportColType).GetEnumCodeByXmlTag(ColDescNode.SelectSingleNode("./ColType").InnerText)
                    Catch ex As Exception
                        colDesc.colType = qbReportColType.RowData
                    End Try
                    columnDescList.Add(colDesc)
                Next
            End If
            Dim reportDataS As XmlNode = ReportRet.SelectSingleNode("./ReportData")
            If Not reportDataS Is Nothing Then
                ' Children of ReportData in document order. Each child becomes one row according
                ' to its element name: DataRow, TextRow, SubtotalRow or TotalRow.
                Dim NodeListRD As XmlNodeList = ReportRet.SelectNodes("./ReportData/*")
                For i As Integer = 0 To NodeListRD.Count - 1
                    Dim row As New ReportRow
                    Dim ChildNode As XmlNode = NodeListRD.Item(i)
                    ' Data cells take their colType from the column description with the same
                    ' 1-based colID.
                    If ChildNode.Name = "DataRow" Then
                        row.rowCategory = qbRowCategory.DataRow
                        Dim DataRowAttrlist As XmlAttributeCollection = ChildNode.Attributes
                        If Not DataRowAttrlist.GetNamedItem("rowNumber") Is Nothing Then
                            row.rowNumber = Integer.Parse(DataRowAttrlist.GetNamedItem("rowNumber").Value)
                        End If
                        Dim DataRowNode As XmlNode = ChildNode.SelectSingleNode("./RowData")
                        If Not DataRowNode Is Nothing Then
                            Dim attrList As XmlAttributeCollection = DataRowNode.Attributes
                            If attrList.GetNamedItem("rowType") IsNot Nothing Then
                                row.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(attrList.GetNamedItem("rowType").Value)
                            End If
                            If attrList.GetNamedItem("value") IsNot Nothing Then
                                row.rowValue = attrList.GetNamedItem("value").Value
                            End If
                        Else
                            ' A data row without RowData is stored with rowType None and an empty
                            ' value.
                            row.rowType = qbRowType.None
                            row.rowValue = ""
                        End If
                        Dim NodeListColData As XmlNodeList = ChildNode.SelectNodes("./ColData")
                        If Not NodeListColData Is Nothing Then
                            For y As Integer = 0 To NodeListColData.Count - 1
                                Dim coldata As New ReportColumn
                                Dim ColNode As XmlNode = NodeListColData.Item(y)
                                Dim attrib As XmlAttributeCollection = ColNode.Attributes
                                If Not attrib.GetNamedItem("colID") Is Nothing Then
                                    coldata.colID = Integer.Parse(attrib.GetNamedItem("colID").Value)
                                End If
                                If Not attrib.GetNamedItem("value") Is Nothing Then
                                    coldata.colValue = attrib.GetNamedItem("value").Value
                                End If
                                coldata.dataType = qbColumnsDataType.STRTYPE
                                coldata.titleRow = -1
                                ' colID indexes columnDescList, so a cell whose colID is 0 or
                                ' beyond the described columns throws and ends the walk.
                                coldata.colType = columnDescList(coldata.colID - 1).colType
                                row.coldata.Add(coldata)
                            Next
                        End If

                    End If
                    If ChildNode.Name = "TextRow" Then
                        ' A text row keeps only its text, with rowType None and no cells.
                        row.rowCategory = qbRowCategory.TextRow
                        Dim TextRowAttrlist As XmlAttributeCollection = ChildNode.Attributes
                        If Not TextRowAttrlist.GetNamedItem("rowNumber") Is Nothing Then
                            row.rowNumber = Integer.Parse(TextRowAttrlist.GetNamedItem("rowNumber").Value)
                        End If
                        If Not TextRowAttrlist.GetNamedItem("value") Is Nothing Then
                            row.rowValue = TextRowAttrlist.GetNamedItem("value").Value
                        End If
                        row.rowType = qbRowType.None
                        ' Replaced with an empty list, so a text row never carries cells into the
                        ' insert routines.
                        row.coldata = New List(Of ReportColumn)
                    End If
                    ' Subtotal and total cells are typed RowData with dataType None, whatever
                    ' their column's type. The insert routines still name them through
                    ' columnDescList by colID.
                    If ChildNode.Name = "SubtotalRow" Then
                        row.rowCategory = qbRowCategory.SubtotalRow
                        Dim SubtotalRowAttrlist As XmlAttributeCollection = ChildNode.Attributes
                        If Not SubtotalRowAttrlist.GetNamedItem("rowNumber") Is Nothing Then
                            row.rowNumber = Integer.Parse(SubtotalRowAttrlist.GetNamedItem("rowNumber").Value)
                        End If
                        Dim RowDataNode As XmlNode = ChildNode.SelectSingleNode("./RowData")
                        If Not RowDataNode Is Nothing Then
                            Dim attrList As XmlAttributeCollection = RowDataNode.Attributes
                            If Not attrList.GetNamedItem("rowType") Is Nothing Then
                                row.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(attrList.GetNamedItem("rowType").Value)
                            End If

                            If Not attrList.GetNamedItem("value") Is Nothing Then
                                row.rowValue = attrList.GetNamedItem("value").Value
                            End If
                        Else
                            row.rowType = qbRowType.None
                            row.rowValue = ""
                        End If
                        Dim NodeListColData As XmlNodeList = ChildNode.SelectNodes("./ColData")
                        If Not NodeListColData Is Nothing Then
                            For y As Integer = 0 To NodeListColData.Count - 1
                                Dim coldata As New ReportColumn
                                Dim ColNode As XmlNode = NodeListColData.Item(y)
                                Dim attrib As XmlAttributeCollection = ColNode.Attributes
                                If Not attrib.GetNamedItem("colID") Is Nothing Then
                                    coldata.colID = Integer.Parse(attrib.GetNamedItem("colID").Value)
                                End If
                                If Not attrib.GetNamedItem("value") Is Nothing Then
                                    coldata.colValue = attrib.GetNamedItem("value").Value
                                End If
                                coldata.dataType = qbColumnsDataType.None
                                coldata.titleRow = -1
                                coldata.colType = qbReportColType.RowData
                                row.coldata.Add(coldata)
                            Next
                        End If
                    End If
                    ' Handled like subtotal rows, but under category TotalRow.
                    If ChildNode.Name = "TotalRow" Then
                        row.rowCategory = qbRowCategory.TotalRow
                        Dim TotalRowAttrlist As XmlAttributeCollection = ChildNode.Attributes
                        If Not TotalRowAttrlist.GetNamedItem("rowNumber") Is Nothing Then
                            row.rowNumber = Integer.Parse(TotalRowAttrlist.GetNamedItem("rowNumber").Value)
                        End If
                        Dim RowDataNode As XmlNode = ChildNode.SelectSingleNode("./RowData")
                        If Not RowDataNode Is Nothing Then
                            Dim attrList As XmlAttributeCollection = RowDataNode.Attributes
                            If Not attrList.GetNamedItem("rowType") Is Nothing Then
                                row.rowType = gEnum.GetQBEnumByEnumType(EnumType.qbRowType).GetEnumCodeByXmlTag(attrList.GetNamedItem("rowType").Value)
                            End If

                            If Not attrList.GetNamedItem("value") Is Nothing Then
                                row.rowValue = attrList.GetNamedItem("value").Value
                            End If
                        Else
                            row.rowType = qbRowType.None
                            row.rowValue = ""
                        End If
                        Dim NodeListColData As XmlNodeList = ChildNode.SelectNodes("./ColData")

                        If Not NodeListColData Is Nothing Then
                            For y As Integer = 0 To NodeListColData.Count - 1
                                Dim coldata As New ReportColumn
                                Dim ColNode As XmlNode = NodeListColData.Item(y)
                                Dim attrib As XmlAttributeCollection = ColNode.Attributes
                                If Not attrib.GetNamedItem("colID") Is Nothing Then
                                    coldata.colID = Integer.Parse(attrib.GetNamedItem("colID").Value)
                                End If
                                If Not attrib.GetNamedItem("value") Is Nothing Then
                                    coldata.colValue = attrib.GetNamedItem("value").Value
                                End If
                                coldata.dataType = qbColumnsDataType.None
                                coldata.titleRow = -1
                                coldata.colType = qbReportColType.RowData
                                row.coldata.Add(coldata)
                            Next
                        End If
                    End If
                    ' A row left with rowNumber -1 is not stored and does not count toward
                    ' mColDataCount.
                    If row.rowNumber = -1 Then
                        Continue For
                    End If
                    ' mColDataCount only grows, so it reflects the widest row seen.
                    If row.coldata.Count > mColDataCount Then
                        mColDataCount = row.coldata.Count
                    End If
                    reportData.rows.Add(row)

                Next
            End If
            ' Three extra columns follow the described ones, with IDs NumColumns + 1 to NumColumns
            ' + 3, e.g. 5, 6 and 7 for a four-column report. They give the table its RowCategory,
            ' RowDataType and RowDataValue fields, which the insert routines fill from each row's
            ' own category, type and value rather than from cells.
            colDesc = New ReportColumn
            With colDesc
                .colID = NumColumns + 1
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowCategory"
                .titleRow = 1
                .colType = qbReportColType.RowData
            End With
            columnDescList.Add(colDesc)
            colDesc = New ReportColumn
            With colDesc
                .colID = NumColumns + 2
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowDataType"
                .titleRow = 1
                .colType = qbReportColType.RowData
            End With
            columnDescList.Add(colDesc)

            colDesc = New ReportColumn
            With colDesc
                .colID = NumColumns + 3
                .dataType = qbColumnsDataType.STRTYPE
                .colValue = "RowDataValue"
                .titleRow = 1
                .colType = qbReportColType.RowData
            End With
            columnDescList.Add(colDesc)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: WalkReportRet. " & ReportDisplayName, gMyName, False)
            NewError(ReportDisplayName, "WalkReportRet", ex.Message, "")
        End Try
    End Sub

#End Region

#End Region

End Class
