' Gathers the options for one report request into public fields that anyone can set. Unset options
' hold neutral defaults: empty strings, None or NotSet enum values, zero, and empty lists that
' callers fill. Nothing in the class validates the fields or checks how they combine.
Imports Enumerations

Public Class ReportFilter

    ''' <summary>
    ''' Dates are stored as strings, with no format checked here, and start empty.
    ''' </summary>
    Public FromReportDate As String = ""
    Public ToReportDate As String = ""
    Public AsOfToday As Boolean = False
    Public ReportDateMacro As qbReportDateMacro = qbReportDateMacro.Custom
    Public RunPassedDays As Integer = 0
    Public UseStandardizeColumns As Boolean = True
    Public NumberOfDayInChunk As Long = 0
    ''' <summary>
    ''' These two flags are independent Booleans, so nothing here stops both being True at once.
    ''' </summary>
    Public AppendReportToExistingTables As Boolean = False
    Public DeleteExistingDataFirst As Boolean = False
    Public AccountTypeFilter As qbAccountTypeFilter = qbAccountTypeFilter.None
    Public AccountListIDList As New List(Of String)
    Public AccountFullNameList As New List(Of String)
    ''' <summary>
    ''' The WithChildren strings have no initializer, so they start as Nothing rather than "". Code
    ''' that reads them must allow for Nothing.
    ''' </summary>
    Public AccountListIDWithChildren As String
    Public AccountFullNameWithChildren As String
    Public EntityTypeFilter As qbEntityTypeFilter = qbEntityTypeFilter.None
    Public EntityListIDList As New List(Of String)
    Public EntityFullNameList As New List(Of String)
    Public EntityListIDWithChildren As String
    Public EntityFullNameWithChildren As String
    Public ItemTypeFilter As qbItemTypeFilter = qbItemTypeFilter.None
    Public ItemListIDList As New List(Of String)
    Public ItemFullNameList As New List(Of String)
    Public ItemListIDWithChildren As String
    Public ItemFullNameWithChildren As String
    Public ClassListIDList As New List(Of String)
    Public ClassFullNameList As New List(Of String)
    Public ClassListIDWithChildren As String
    Public ClassFullNameWithChildren As String
    Public TxnTypeFilterList As New List(Of qbTxnTypeFilter)
    Public FromReportModifiedDate As String = ""
    Public ToReportModifiedDate As String = ""
    ''' <summary>
    ''' No initializer, so this starts at the enum's zero value, Custom, the value ReportDateMacro
    ''' is given.
    ''' </summary>
    Public ReportModifiedDateRangeMacro As qbReportDateMacro
    Public FiscalYear As Integer = 0
    ''' <summary>
    ''' These three budget enums have no initializer, so each starts at its own enum's zero value.
    ''' </summary>
    Public BudgetCriterion As qbBudgetCriterion
    Public SummarizeBudgetColumnsBy As qbSummarizeBudgetColumnsBy
    Public SummarizeBudgetRowsBy As qbSummarizeBudgetRowsBy
    Public ReportDetailLevelFilter As qbReportDetailLevelFilter = qbReportDetailLevelFilter.NotSet
    Public ReportPostingStatusFilter As qbReportPostingStatusFilter = qbReportPostingStatusFilter.None
    Public IncludeColumn As New List(Of qbIncludeColumn)
    Public IncludeAccounts As qbIncludeAccounts = qbIncludeAccounts.None
    ''' <summary>
    ''' Starts False because it has no initializer.
    ''' </summary>
    Public IncludeSubcolumns As Boolean
    Public ReportAsOf As qbReportAsOf = qbReportAsOf.None
    ''' <summary>
    ''' Rows and columns are summarized using the same enum type, so a value valid for one is valid
    ''' for the other.
    ''' </summary>
    Public SummarizeRowsBy As qbSummarizeColumnsRowsBy
    Public SummarizeColumnsBy As qbSummarizeColumnsRowsBy
    Public ReturnRows As qbReturnColumnsRows = qbReturnColumnsRows.None
    Public ReturnColumns As qbReturnColumnsRows = qbReturnColumnsRows.None
    Public ReportBasis As qbReportBasis = qbReportBasis.None
    Public ReportCalendar As qbReportCalendar = qbReportCalendar.None
    Public RowCategoryNotToQueryList As New List(Of qbRowCategory)

End Class
