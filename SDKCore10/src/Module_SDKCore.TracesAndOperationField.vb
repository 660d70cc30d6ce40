' Writes SDK request and response traces to per-table text files under the application data log
' folder, and stamps the Operation column of database rows identified by ListID or TxnID. Each
' trace method follows the same path: it stops when gCancel is set, checks its own config switch,
' clears the table's file when appending is off and the table differs from gTableNameTracing,
' appends the request from gXmlBuilder with a response, then renames the file once its size passes
' MaxKB. gTableNameTracing and gTraceFileCount are shared by every trace method. The Operation
' setters pick a provider from gDatabaseSchema.DbType and read gSetOperationFieldToResult,
' gSetOperationFieldToNULL and gOperationResult, so callers set those flags and open the matching
' connection beforehand. Errors are logged and passed to NewError rather than rethrown.
Imports Enumerations
Imports SDKDB10
Imports IxlaTra
Imports IxlaTra.Database
Imports LSSchedulerServerController
Imports IxlaTra.LSScheduler

Partial Module Module_SDKCore

#Region "TransactionTraceUtils"

    ''' <summary>
    ''' Saves a populate trace when SaveXmlRsPopulateTask is on. The response written is _response
    ''' when one is passed, otherwise the global gResponse.
    ''' </summary>
    Public Sub TracePopulateSave(_tableNameQB As String, Optional _response As String = "")
        Try
            If gCancel = True Then Exit Sub
            Dim str As String = ""
            ' An empty string counts as no argument, so passing "" on purpose still falls back to
            ' gResponse.
            If _response <> "" Then str = _response Else str = gResponse
            If gLSConfig.SaveXmlRsPopulateTask Then
                Dim pPath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Log Files\" & _tableNameQB & "_Populate_Response.txt"
                ' gTableNameTracing is shared by all trace methods, so the reset happens only when
                ' the table changes. For example, two calls for "customer" in a row both append to
                ' one file. A following call for "invoice" first deletes invoice's older file.
                If gLSConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then
                    If IO.File.Exists(pPath) = True Then IO.File.Delete(pPath)
                End If
                gTableNameTracing = _tableNameQB
                ' AppendAllText creates the file if it is missing. Entries are joined with no
                ' separator or newline. The request is read from gXmlBuilder at call time, so this
                ' must run before the builder is reused for another request.
                IO.File.AppendAllText(pPath, "Rq: " & gXmlBuilder.GetXmlRequest() & " Rs: " & str)
                Dim fi As IO.FileInfo = New IO.FileInfo(pPath)
                Dim length As Double = fi.Length
                ' The byte length is divided by 100024 and compared with MaxKB. For example, a
                ' 250060-byte file gives 2.5, and it rotates only if that exceeds MaxKB.
                Dim MBs As Double = length / 100024
                If MBs.CompareTo(MaxKB) > 0 Then
                    ' RenameFile takes only a new name, so the file stays in the Log Files folder,
                    ' without an extension. The counter keeps names distinct when two rotations
                    ' fall in the same second. The next call then starts a fresh file at pPath.
                    My.Computer.FileSystem.RenameFile(pPath, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    ' This counter is shared by every trace method and table, so rotated file
                    ' numbers keep rising across all of them.
                    gTraceFileCount += 1
                End If
            End If
        Catch ex As Exception
            ' Failures such as a locked log file are logged and reported but not rethrown, so the
            ' caller's sync continues.
            glog.LogEntry(gError, "Error saving populate trace response. " & ex.Message & ". TracePopulateSave", gMyName, False)
            NewError("ModuleDLL", "TracePopulateSave", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Gated by SaveXmlRsQuickBooksReport, it always writes gResponse, into the same
    ''' _Populate_Response file that TracePopulateSave uses.
    ''' </summary>
    Public Sub TraceQuickBooksRefreshSave(_tableNameQB As String, Optional _section As String = "")

        Try
            If gCancel = True Then Exit Sub
            If gLSConfig.SaveXmlRsQuickBooksReport Then
                ' The path matches TracePopulateSave, so output from both methods for one table
                ' lands in one file.
                Dim pPath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Log Files\" & _tableNameQB & "_Populate_Response.txt"
                If gLSConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then
                    If IO.File.Exists(pPath) = True Then IO.File.Delete(pPath)
                End If
                gTableNameTracing = _tableNameQB
                IO.File.AppendAllText(pPath, "Rq: " & gXmlBuilder.GetXmlRequest() & " Rs: " & gResponse)
                Dim fi As IO.FileInfo = New IO.FileInfo(pPath)
                Dim length As Double = fi.Length
                Dim MBs As Double = length / 100024
                If MBs.CompareTo(MaxKB) > 0 Then
                    My.Computer.FileSystem.RenameFile(pPath, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount += 1
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving populate trace response. " & ex.Message & ". TraceQuickBooksRefreshSave", gMyName, False)
            NewError("ModuleDLL", "TraceQuickBooksRefreshSave", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the other trace methods, no config switch gates it, so an error trace is written
    ''' whenever gCancel is not set. It uses _responseError if given, otherwise gResponse.
    ''' </summary>
    Public Sub TraceErrorSave(_tableNameQB As String, Optional _responseError As String = "")
        Try
            If gCancel = True Then Exit Sub
            Dim str As String = ""
            If _responseError <> "" Then str = _responseError Else str = gResponse
            ' Error traces go to their own _ErrorResponse file, but they still reset and rotate
            ' through the shared gTableNameTracing and gTraceFileCount.
            Dim pPath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Log Files\" & _tableNameQB & "_ErrorResponse.txt"
            If gLSConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then
                If IO.File.Exists(pPath) = True Then IO.File.Delete(pPath)
            End If
            gTableNameTracing = _tableNameQB
            IO.File.AppendAllText(pPath, "Rq: " & gXmlBuilder.GetXmlRequest() & " Rs: " & str)
            Dim fi As IO.FileInfo = New IO.FileInfo(pPath)
            Dim length As Double = fi.Length
            Dim MBs As Double = length / 100024
            If MBs.CompareTo(MaxKB) > 0 Then
                My.Computer.FileSystem.RenameFile(pPath, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                gTraceFileCount += 1
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving populate error trace response. " & ex.Message & ". TraceErrorSave", gMyName, False)
            NewError("ModuleDLL", "TraceErrorSave", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Saves gResponse for a refresh when SaveXmlRsRefreshTask is on, using the _Refresh_Response
    ''' file and the same reset and rotation rules.
    ''' </summary>
    Public Sub TraceRefreshSave(_tableNameQB As String)
        Try
            If gCancel = True Then Exit Sub
            If gLSConfig.SaveXmlRsRefreshTask Then
                Dim pPath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Log Files\" & _tableNameQB & "_Refresh_Response.txt"
                If gLSConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then
                    If IO.File.Exists(pPath) = True Then IO.File.Delete(pPath)
                End If
                gTableNameTracing = _tableNameQB
                IO.File.AppendAllText(pPath, "Rq: " & gXmlBuilder.GetXmlRequest() & " Rs: " & gResponse)
                Dim fi As IO.FileInfo = New IO.FileInfo(pPath)
                Dim length As Double = fi.Length
                Dim MBs As Double = length / 100024
                If MBs.CompareTo(MaxKB) > 0 Then
                    My.Computer.FileSystem.RenameFile(pPath, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount += 1
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving refresh trace. " & ex.Message & ". TraceRefreshSave", gMyName, False)
            NewError("ModuleDLL", "TraceRefreshSave", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' When SaveXmlRsUpdateTask is on, it writes the raw request plus a readable list of the pairs
    ''' held in gRequestXmlList and gResponseXmlList, to the _UpdateRqRs file.
    ''' </summary>
    Public Sub TraceUpdateSave(_tableNameQB As String)
        Try
            If gCancel = True Then Exit Sub
            If gLSConfig.SaveXmlRsUpdateTask Then

                '=================================================================
                'Add information about the modifications made to the QuickBooks SDK API Request 
                '=================================================================
                Dim strRq As String = "rq:" & System.Environment.NewLine
                Dim strRs As String = "rs:" & System.Environment.NewLine
                Dim arr As String()()

                ' Each list entry is projected to its Item1 and Item2 and printed as
                ' "Item1->Item2" per line. For example, an entry ("Name", "ACME") becomes the line
                ' Name->ACME. Empty lists leave just the "rq:" or "rs:" header.
                arr = (From x In GlobalVariable.gRequestXmlList Select New String() {x.Item1, x.Item2}).ToArray()
                For Each item In arr
                    strRq = strRq & item(0) & "->" & item(1) & System.Environment.NewLine
                Next

                arr = (From x In GlobalVariable.gResponseXmlList Select New String() {x.Item1, x.Item2}).ToArray()
                For Each item In arr
                    strRs = strRs & item(0) & "->" & item(1) & System.Environment.NewLine
                Next

                ' A blank line separates the request section from the response section.
                Dim strRqRs As String = strRq & System.Environment.NewLine & strRs


                Dim pPath As String = appDataPath & "\IxlaTra\IxlaTraDesktop\Log Files\" & _tableNameQB & "_UpdateRqRs.txt"
                If gLSConfig.AppendXmlResponseOnFile = False And gTableNameTracing <> _tableNameQB Then
                    If IO.File.Exists(pPath) = True Then IO.File.Delete(pPath)
                End If
                gTableNameTracing = _tableNameQB
                ' The text after "Rs:" holds both sections, so the raw XML request appears beside
                ' the pair dump.
                IO.File.AppendAllText(pPath, "Rq: " & gXmlBuilder.GetXmlRequest() & " Rs: " & strRqRs)
                Dim fi As IO.FileInfo = New IO.FileInfo(pPath)
                Dim length As Double = fi.Length
                ' This method divides by 100000 rather than 100024. For example, a 500000-byte
                ' file gives exactly 5.0 before the MaxKB comparison.
                Dim MBs As Double = length / 100000
                If MBs.CompareTo(MaxKB) > 0 Then
                    My.Computer.FileSystem.RenameFile(pPath, _tableNameQB & "_Trace_" & gTraceFileCount.ToString & "_" & DateTime.Now.Month.ToString & "_" & DateTime.Now.Day.ToString & "_" & DateTime.Now.Year.ToString & "_" & DateTime.Now.Hour.ToString & "_" & DateTime.Now.Minute.ToString & "_" & DateTime.Now.Second.ToString)
                    gTraceFileCount += 1
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error saving the trace of update to QuickBooks method. " & ex.Message & ". TraceUpdateSave", gMyName, False)
            NewError("ModuleDLL", "TraceUpdateSave", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Routes to the provider matching the configured database type. Azure shares the SQL Server
    ''' path, and any DbType not listed does nothing.
    ''' </summary>
    Public Sub SetOperationFieldListID(_tableName As String, _ListID As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SetOperationFieldListIDAccess(_tableName, _ListID)
                Case DatabaseType.SQLServer
                    SetOperationFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.Azure
                    SetOperationFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.MySQL
                    SetOperationFieldListIDMySql(_tableName, _ListID)
                Case DatabaseType.Oracle
                    SetOperationFieldListIDOracle(_tableName, _ListID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldListID", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListID", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Expects oConnSQL to be open already. It builds its command in the module-level commandSQL
    ''' field, which the Finally block disposes.
    ''' </summary>
    Private Sub SetOperationFieldListIDSql(_tableName As String, _ListID As String)
        Try
            ' "check" and "transaction" are SQL keywords, so brackets are needed for them to parse
            ' as table names.
            If _tableName = "check" Then _tableName = "[check]"
            If _tableName = "transaction" Then _tableName = "[transaction]"

            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation WHERE ListID=@ListID"

            commandSQL = New SqlClient.SqlCommand(stmt, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                ' The result flag wins when both flags are set, and the Operation column gets
                ' gOperationResult. With only the NULL flag set, the column is cleared.
                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                ' Every row with this ListID is updated. No match affects zero rows and raises no
                ' error.
                .Parameters.AddWithValue("@ListID", _ListID)
            End With

            commandSQL.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldListIDSql", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDSql", ex.Message, "")
            ' The match is on the message text, and it marks gConnectionOpen False so the
            ' connection state reflects the failure.
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            ' The shared field still points at the disposed command afterwards. The next call
            ' replaces it with a new one.
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Oracle uses colon-prefixed parameters and maps the "check" table to "checks". Other names,
    ''' including "transaction", pass through unchanged.
    ''' </summary>
    Private Sub SetOperationFieldListIDOracle(_tableName As String, _ListID As String)
        Try
            If _tableName = "check" Then _tableName = "checks"

            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=:Operation WHERE ListID=:ListID"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(stmt, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    ' ODP.NET binds parameters by position by default, so Operation has to be
                    ' added before ListID to match the placeholder order in stmt.
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", gOperationResult))  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", DBNull.Value))
                End If

                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _ListID))
            End With

            commandOracle.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldListIDOracle", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' MySQL quotes "check", "transaction" and "currency" with backticks, and uses @-named
    ''' parameters.
    ''' </summary>
    Private Sub SetOperationFieldListIDMySql(_tableNameDB As String, _ListID As String)
        Try
            Dim _tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "`" & _tableNameDB & "`"
            Else
                _tableName = _tableNameDB
            End If

            ' The extra space before WHERE does not change the statement.
            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation  WHERE ListID=@ListID"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(stmt, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                .Parameters.AddWithValue("@ListID", _ListID)
            End With

            commandMySQL.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldListIDMySql", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' OleDb ignores parameter names and binds by position. Adding Operation before ListID is what
    ''' makes them line up with the two placeholders.
    ''' </summary>
    Private Sub SetOperationFieldListIDAccess(_tableNameDB As String, _ListID As String)
        Try
            Dim _tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "[" & _tableNameDB & "]"
            Else
                _tableName = _tableNameDB
            End If

            ' The "check", "transaction" and "currency" names are bracketed above before being
            ' placed in the statement.
            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation WHERE ListID=@ListID"

            commandAccess = New OleDb.OleDbCommand(stmt, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                .Parameters.AddWithValue("@ListID", _ListID)
            End With

            commandAccess.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldListIDAccess", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListIDAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same dispatch as SetOperationFieldListID, but rows are matched by TxnID.
    ''' </summary>
    Public Sub SetOperationFieldTxnID(_tableName As String, _TxnID As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SetOperationFieldTxnIDAccess(_tableName, _TxnID)
                Case DatabaseType.SQLServer
                    SetOperationFieldTxnIDSql(_tableName, _TxnID)
                Case DatabaseType.Azure
                    SetOperationFieldTxnIDSql(_tableName, _TxnID)
                Case DatabaseType.MySQL
                    SetOperationFieldTxnIDMySql(_tableName, _TxnID)
                Case DatabaseType.Oracle
                    SetOperationFieldTxnIDOracle(_tableName, _TxnID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldTxnID", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnID", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same as the SQL Server ListID version, but filtered on TxnID. It shares the module-level
    ''' commandSQL field.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDSql(_tableName As String, _TxnID As String)
        Try
            If _tableName = "check" Then _tableName = "[check]"
            If _tableName = "transaction" Then _tableName = "[transaction]"

            ' Every row carrying this TxnID gets the same Operation value.
            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation WHERE TxnID=@TxnID"

            commandSQL = New SqlClient.SqlCommand(stmt, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                .Parameters.AddWithValue("@TxnID", _TxnID)


            End With

            commandSQL.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldTxnIDSql", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Oracle variant by TxnID. "check" becomes "checks", and the binding is positional, so the
    ''' order of the Add calls matters.
    ''' </summary>
    Private Sub SetOperationFieldTxnIDOracle(_tableName As String, _TxnID As String)
        Try
            If _tableName = "check" Then _tableName = "checks"

            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=:Operation WHERE TxnID=:TxnID"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(stmt, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", gOperationResult))  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Operation", DBNull.Value))
                End If

                ' Added last because it is the second placeholder in stmt.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _TxnID))

            End With

            commandOracle.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldTxnIDOracle", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' MySQL variant by TxnID, with the same backtick quoting of "check", "transaction" and
    ''' "currency".
    ''' </summary>
    Private Sub SetOperationFieldTxnIDMySql(_tableNameDB As String, _TxnID As String)
        Try
            Dim _tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "`" & _tableNameDB & "`"
            Else
                _tableName = _tableNameDB
            End If

            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation  WHERE TxnID=@TxnID"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(stmt, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            commandMySQL.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldTxnIDMySql", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Access variant by TxnID. Here only "check" and "transaction" are bracketed, while the ListID
    ''' variant also brackets "currency".
    ''' </summary>
    Private Sub SetOperationFieldTxnIDAccess(_tableName As String, _TxnID As String)
        Try
            If _tableName = "check" Then _tableName = "[check]"
            If _tableName = "transaction" Then _tableName = "[transaction]"

            Dim stmt As String = "UPDATE " & _tableName & " Set Operation=@Operation WHERE TxnID=@TxnID"

            commandAccess = New OleDb.OleDbCommand(stmt, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = stmt
                .Parameters.Clear()

                If gSetOperationFieldToResult = True Then
                    .Parameters.AddWithValue("@Operation", gOperationResult)  'this will identified if the operation succeed
                ElseIf gSetOperationFieldToNULL = True Then
                    .Parameters.AddWithValue("@Operation", DBNull.Value)
                End If

                ' Positional OleDb binding requires this to follow the Operation parameter.
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            commandAccess.ExecuteNonQuery()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetOperationFieldTxnIDAccess", gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldTxnIDAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        Finally
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the provider from gDatabaseSchema.DbType with the same mapping as the Operation
    ''' setters, Azure included. Failures are logged and not rethrown.
    ''' </summary>
    Public Sub SetLSDataFieldListID(_tableName As String, _ListID As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SetLSDataFieldListIDAccess(_tableName, _ListID)
                Case DatabaseType.SQLServer
                    SetLSDataFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.Azure
                    SetLSDataFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.MySQL
                    SetLSDataFieldListIDMySql(_tableName, _ListID)
                Case DatabaseType.Oracle
                    SetLSDataFieldListIDOracle(_tableName, _ListID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". SetLSDataFieldListID", gMyName, False)
            NewError("ModuleDLL", "SetLSDataFieldListID", ex.Message, "")
        End Try
    End Sub

#End Region

End Module
