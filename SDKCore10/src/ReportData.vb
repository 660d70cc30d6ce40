' Holds a report's output as plain nested data. A ReportData owns a list of ReportRow, and each
' row owns a list of ReportColumn cells. Both lists are created empty in the constructors, so
' callers can Add to them straight away.
Imports Enumerations

Public Class ReportData

    Public rows As List(Of ReportRow)

    Public Sub New()
        rows = New List(Of ReportRow)
    End Sub
End Class

Public Class ReportRow

    Public rowCategory As qbRowCategory
    Public rowType As qbRowType = qbRowType.None
    Public rowValue As String = ""
    ''' <summary>
    ''' Starts at -1, which lies outside any zero-based position, until a row number is assigned.
    ''' </summary>
    Public rowNumber As Integer = -1

    Public coldata As List(Of ReportColumn)

    Public Sub New()
        coldata = New List(Of ReportColumn)
    End Sub

End Class


Public Class ReportColumn
    Public colID As Integer
    Public dataType As qbColumnsDataType = qbColumnsDataType.None
    Public titleRow As Integer = -1
    Public colValue As String = ""
    Public colType As qbReportColType = qbReportColType.None
    Public colDBName As String = ""
End Class
