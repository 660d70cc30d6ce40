Imports Enumerations

Partial Public Class QBInterface

#Region "Database operations"
    ''' <summary>
    ''' The per-table history row (the one UpdateHistoryTable writes after each table), for MySQL,
    ''' Access and SQL Server/Azure: written by the _ByTaskName routine of that database under the
    ''' table's name, with the task start time as ModifiedDateTime, as UpdateHistoryTableOracle does.
    ''' </summary>
    Private Sub UpdateHistoryTableMySQL(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        UpdateHistoryTableMySQL_ByTaskName(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, gTaskStartTime.ToString)
    End Sub
    Private Sub UpdateHistoryTableAccess(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        UpdateHistoryTableAccess_ByTaskName(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, gTaskStartTime.ToString)
    End Sub
    Private Sub UpdateHistoryTableSql_Azure(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        UpdateHistoryTableSql_Azure_ByTaskName(_tableName, _operation, _Added, _Updated, _Deleted, _tableResult, _tableStartTime, _tableEndTime, gTaskStartTime.ToString)
    End Sub
#End Region

End Class
