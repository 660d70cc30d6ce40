Imports Enumerations

Partial Public Class QBInterface

#Region "Database operations"
    ''' <summary>
    ''' The per-table history row (the one UpdateHistoryTable writes after each table), for MySQL,
    ''' Access and SQL Server/Azure, the same as UpdateHistoryTableOracle: any row with this
    ''' TableName is deleted and a fresh one is inserted. As in the _ByTaskName routines of these
    ''' databases, an empty text or a zero count is stored as NULL.
    ''' </summary>
    Private Sub UpdateHistoryTableMySQL(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        Try
            Dim RowsAffected As Integer = 0
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=@TableName"
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlStmt, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _tableName)
            End With
            RowsAffected = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
            With commandMySQL
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & "@TableName"
                End If
                ' As in UpdateHistoryTableOracle, ModifiedDateTime is the task start time.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(CStr(gTaskStartTime))))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",@ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", sCompanyPAth)
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",@CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", sLoginName)
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",@WindowsUser"
                End If
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",LSOperation"
                sParameterList = sParameterList & ",@LSOperation"
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsAdded"
                sParameterList = sParameterList & ",@RowsAdded"
                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsUpdated"
                sParameterList = sParameterList & ",@RowsUpdated"
                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsDeleted"
                sParameterList = sParameterList & ",@RowsDeleted"
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",StartRunningDateTime"
                sParameterList = sParameterList & ",@StartRunningDateTime"
                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",EndRunningDateTime"
                sParameterList = sParameterList & ",@EndRunningDateTime"
                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RunningResult"
                sParameterList = sParameterList & ",@RunningResult"
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableMySQL", gMyName, False)
        End Try
    End Sub
    Private Sub UpdateHistoryTableAccess(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        Try
            Dim RowsAffected As Integer = 0
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=@TableName"
            commandAccess = New OleDb.OleDbCommand(sqlStmt, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _tableName)
            End With
            RowsAffected = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandAccess = New OleDb.OleDbCommand
            ' OleDb binds by position, so each value is added in the order of its placeholder.
            With commandAccess
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & "@TableName"
                End If
                ' As in UpdateHistoryTableOracle, ModifiedDateTime is the task start time.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(CStr(gTaskStartTime))))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",@ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", sCompanyPAth)
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",@CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", sLoginName)
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",@WindowsUser"
                End If
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",LSOperation"
                sParameterList = sParameterList & ",@LSOperation"
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsAdded"
                sParameterList = sParameterList & ",@RowsAdded"
                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsUpdated"
                sParameterList = sParameterList & ",@RowsUpdated"
                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RowsDeleted"
                sParameterList = sParameterList & ",@RowsDeleted"
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",StartRunningDateTime"
                sParameterList = sParameterList & ",@StartRunningDateTime"
                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",EndRunningDateTime"
                sParameterList = sParameterList & ",@EndRunningDateTime"
                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", Convert.DBNull)
                End If
                sFieldList = sFieldList & ",RunningResult"
                sParameterList = sParameterList & ",@RunningResult"
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableAccess", gMyName, False)
        End Try
    End Sub
    Private Sub UpdateHistoryTableSql_Azure(_tableName As String, _operation As String, _Added As Integer, _Updated As Integer, _Deleted As Integer, _tableResult As String, _tableStartTime As String, _tableEndTime As String)
        Try
            Dim RowsAffected As Integer = 0
            Dim sqlStmt As String = "DELETE FROM history WHERE TableName=@TableName"
            commandSQL = New SqlClient.SqlCommand(sqlStmt, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlStmt
                .Parameters.Clear()
                .Parameters.AddWithValue("@TableName", _tableName)
            End With
            RowsAffected = commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
            Dim sSqlStatement As String = ""
            Dim sFieldList As String = ""
            Dim sParameterList As String = ""
            Dim sCompanyPAth As String = gTask.CompanyFilePath
            Dim sLoginName As String = Environment.UserName
            sSqlStatement = "INSERT INTO history ( "
            commandSQL = New SqlClient.SqlCommand
            With commandSQL
                .Parameters.Clear()
                If _tableName <> "" Then
                    .Parameters.AddWithValue("@TableName", _tableName)
                    sFieldList = sFieldList & "TableName"
                    sParameterList = sParameterList & "@TableName"
                End If
                ' As in UpdateHistoryTableOracle, ModifiedDateTime is the task start time.
                .Parameters.AddWithValue("@ModifiedDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(CStr(gTaskStartTime))))
                sFieldList = sFieldList & ",ModifiedDateTime"
                sParameterList = sParameterList & ",@ModifiedDateTime"
                If sCompanyPAth <> "" Then
                    .Parameters.AddWithValue("@CompanyFilePath", sCompanyPAth)
                    sFieldList = sFieldList & ",CompanyFilePath"
                    sParameterList = sParameterList & ",@CompanyFilePath"
                End If
                If sLoginName <> "" Then
                    .Parameters.AddWithValue("@WindowsUser", sLoginName)
                    sFieldList = sFieldList & ",WindowsUser"
                    sParameterList = sParameterList & ",@WindowsUser"
                End If
                If _operation <> "" Then
                    .Parameters.AddWithValue("@LSOperation", _operation)
                Else
                    .Parameters.AddWithValue("@LSOperation", DBNull.Value)
                End If
                sFieldList = sFieldList & ",LSOperation"
                sParameterList = sParameterList & ",@LSOperation"
                If _Added <> 0 Then
                    .Parameters.AddWithValue("@RowsAdded", _Added)
                Else
                    .Parameters.AddWithValue("@RowsAdded", DBNull.Value)
                End If
                sFieldList = sFieldList & ",RowsAdded"
                sParameterList = sParameterList & ",@RowsAdded"
                If _Updated <> 0 Then
                    .Parameters.AddWithValue("@RowsUpdated", _Updated)
                Else
                    .Parameters.AddWithValue("@RowsUpdated", DBNull.Value)
                End If
                sFieldList = sFieldList & ",RowsUpdated"
                sParameterList = sParameterList & ",@RowsUpdated"
                If _Deleted <> 0 Then
                    .Parameters.AddWithValue("@RowsDeleted", _Deleted)
                Else
                    .Parameters.AddWithValue("@RowsDeleted", DBNull.Value)
                End If
                sFieldList = sFieldList & ",RowsDeleted"
                sParameterList = sParameterList & ",@RowsDeleted"
                If _tableStartTime <> "" Then
                    .Parameters.AddWithValue("@StartRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableStartTime)))
                Else
                    .Parameters.AddWithValue("@StartRunningDateTime", DBNull.Value)
                End If
                sFieldList = sFieldList & ",StartRunningDateTime"
                sParameterList = sParameterList & ",@StartRunningDateTime"
                If _tableEndTime <> "" Then
                    .Parameters.AddWithValue("@EndRunningDateTime", Convert.ToDateTime(gXmlBuilder.QBFormatDateTime(_tableEndTime)))
                Else
                    .Parameters.AddWithValue("@EndRunningDateTime", DBNull.Value)
                End If
                sFieldList = sFieldList & ",EndRunningDateTime"
                sParameterList = sParameterList & ",@EndRunningDateTime"
                If _tableResult <> "" Then
                    .Parameters.AddWithValue("@RunningResult", _tableResult)
                Else
                    .Parameters.AddWithValue("@RunningResult", DBNull.Value)
                End If
                sFieldList = sFieldList & ",RunningResult"
                sParameterList = sParameterList & ",@RunningResult"
                sSqlStatement = sSqlStatement & sFieldList & " ) VALUES ( " & sParameterList & " )"
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sSqlStatement
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
            glog.LogEntry(gInfo, "Table name: " & _tableName & ". History table was updated. RowsAdded:" & gRowsAdded.ToString & ". RowsUpdated:" & gRowsUpdated.ToString & ". RowsDeleted:" & gRowsDeleted.ToString, gMyName, False)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: UpdateHistoryTableSql_Azure", gMyName, False)
        End Try
    End Sub
#End Region

End Class
