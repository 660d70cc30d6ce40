' Records deleted-transaction and deleted-list notices in the txndeleted and listdeleted tables,
' one record per call, as an upsert. A COUNT(*) on the key column (TxnID or ListID) decides
' whether the existing row gets an UPDATE or a new row an INSERT. Only non-empty fields of the
' incoming record are written, so the SET clause or column list is built at run time in step with
' its parameters. SendListDeletedRecordsToDatabase chooses the list writer from
' gDatabaseSchema.DbType, while the transaction writers shown cover Access and Oracle. Every
' writer uses the module's shared connection and command fields, disposes each command after it
' runs, and on an exception logs it, reports it through NewError and clears gConnectionOpen if the
' message mentions a connection, without rethrowing.
Imports SDKDB10
Imports System.Data.OleDb
Imports DBType = Enumerations.DatabaseType
Imports Appl = Enumerations.Applications
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.Common
Imports Oracle.ManagedDataAccess.Types
Imports Oracle.ManagedDataAccess.Client
Imports LSS = LSSchedulerServerController
Imports LSEmail = LSEmailNotification


Partial Module Module_SDKCore
#Region "Globals"
#End Region

#Region "SQL Server"
#End Region

#Region "MS Access"
#End Region

#Region "My SQL"
#End Region

#Region "Oracle"
#End Region

#Region "Transaction Deleted"

    ''' <summary>
    ''' Upserts one deleted-transaction record into the Access txndeleted table, keyed on TxnID.
    ''' OleDb binds parameters by position, not by the @ names, so in every statement below the
    ''' AddWithValue calls run in the same order as their placeholders appear in the SQL text.
    ''' </summary>
    Private Sub SendTxnDeletedRecordsToDatabaseAccess(_TxnDeletedRet As TxnDeletedRet)

        Try
            ' Declared as Object so the later "> 0" test converts whatever numeric type the
            ' provider returns for COUNT(*) at run time.
            Dim nCount As Object = 0
            Dim sSQL As String = ""
            Dim sSQL2 As String = ""
            Dim sFields As String = ""
            Dim sValues As String = ""

            sSQL = "SELECT COUNT(*) FROM txndeleted WHERE TxnID = @TxnID"
            commandAccess = New OleDbCommand(sSQL, oConnAccess)
            ' A Nothing TxnID is sent as an empty string, so the lookup then counts only rows
            ' whose TxnID is empty, and with none it falls through to an insert.
            commandAccess.Parameters.AddWithValue("@TxnID", If(_TxnDeletedRet.TxnID, ""))
            nCount = commandAccess.ExecuteScalar()
            commandAccess.Dispose()

            ' A count of one or more means the row exists and its non-empty fields are
            ' overwritten; zero leads to the insert branch.
            If nCount > 0 Then ' update existing record

                ' Each field after TxnDelType is appended with a leading comma, so the SET list is
                ' joined onto the TxnDelType assignment that comes first.
                sSQL = "UPDATE txndeleted Set "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    ' VB string comparison treats Nothing as equal to "", so this test skips
                    ' fields that are Nothing as well as fields that are empty.
                    If _TxnDeletedRet.TxnDelType <> "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        sSQL += "TxnDelType=@TxnDelType"
                    End If
                    If _TxnDeletedRet.TimeCreated <> "" Then
                        ' Convert.ToDateTime parses the text with the current culture; a value it
                        ' cannot parse throws, and the catch below logs it so nothing is written
                        ' for this record.
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        sSQL += ",TimeCreated=@TimeCreated"
                    End If
                    If _TxnDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        sSQL += ",TimeDeleted=@TimeDeleted"
                    End If
                    If _TxnDeletedRet.RefNumber <> "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        sSQL += ",RefNumber=@RefNumber"
                    End If

                    ' The WHERE clause is appended last, so @TxnID is also the last parameter
                    ' added and still matches its position in the text.
                    If _TxnDeletedRet.TxnID <> "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        sSQL += " WHERE TxnID=@TxnID"
                    End If

                    ' The command is built empty and has its connection, type and text assigned
                    ' only after the text is finished, because the SQL depends on which fields
                    ' were present.
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Else ' insert new record
                sFields = ""
                sValues = ""
                ' In the insert, TxnID is the second column and its parameter is added second,
                ' keeping the positional binding in step with the VALUES list.
                sSQL = "INSERT INTO txndeleted ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If _TxnDeletedRet.TxnDelType <> "" Then
                        .Parameters.AddWithValue("@TxnDelType", _TxnDeletedRet.TxnDelType)
                        sFields += "TxnDelType"
                        sValues += "@TxnDelType"
                    End If
                    If _TxnDeletedRet.TxnID <> "" Then
                        .Parameters.AddWithValue("@TxnID", _TxnDeletedRet.TxnID)
                        sFields += ",TxnID"
                        sValues += ",@TxnID"
                    End If
                    If _TxnDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated))
                        sFields += ",TimeCreated"
                        sValues += ",@TimeCreated"
                    End If
                    If _TxnDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted))
                        sFields += ",TimeDeleted"
                        sValues += ",@TimeDeleted"
                    End If
                    If _TxnDeletedRet.RefNumber <> "" Then
                        .Parameters.AddWithValue("@RefNumber", _TxnDeletedRet.RefNumber)
                        sFields += ",RefNumber"
                        sValues += ",@RefNumber"
                    End If
                    ' For example, with TxnDelType, TxnID and TimeDeleted set, this gives "INSERT
                    ' INTO txndeleted ( TxnDelType,TxnID,TimeDeleted ) VALUES (
                    ' @TxnDelType,@TxnID,@TimeDeleted )".
                    sSQL += sFields & " ) VALUES ( " & sValues & " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            End If
        Catch ex As Exception
            ' The error is logged and reported rather than rethrown, so the caller carries on as
            ' if the write had finished.
            glog.LogEntry(gError, ex.Message & ". Method: SendTxnDeletedRecordsToDatabaseAccess", gMyName, False)
            NewError("ModuleDLL", "SendTxnDeletedRecordsToDatabaseAccess", ex.Message, "")
            ' Any exception whose message contains "Connection" marks the shared connection as
            ' closed in gConnectionOpen for other code to see.
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

    ''' <summary>
    ''' Oracle version of the deleted-transaction upsert. It uses ":" bind markers, and ODP.NET
    ''' binds by position unless BindByName is set, which it is not here, so the Add calls follow
    ''' the same order as the markers in each statement.
    ''' </summary>
    Private Sub SendTxnDeletedRecordsToDatabaseOracle(_TxnDeletedRet As TxnDeletedRet)

        Try
            Dim nCount As Object = 0
            Dim sSQL As String = ""
            Dim sSQL2 As String = ""
            Dim sFields As String = ""
            Dim sValues As String = ""

            ' Oracle bind variables take a colon prefix; the OracleParameter names below leave it
            ' off.
            sSQL = "SELECT COUNT(*) FROM txndeleted WHERE TxnID = :TxnID"
            commandOracle = New OracleCommand(sSQL, oConnOracle)
            ' As in the Access version, a Nothing TxnID becomes an empty string so the lookup
            ' always has a value to bind.
            commandOracle.Parameters.Add(New OracleParameter("TxnID", If(_TxnDeletedRet.TxnID, "")))
            nCount = commandOracle.ExecuteScalar()
            commandOracle.Dispose()

            ' ODP.NET returns COUNT(*) as a decimal, and the Object comparison converts it before
            ' testing against zero.
            If nCount > 0 Then ' update existing record

                sSQL = "UPDATE txndeleted Set "
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If _TxnDeletedRet.TxnDelType <> "" Then
                        .Parameters.Add(New OracleParameter("TxnDelType", _TxnDeletedRet.TxnDelType))
                        sSQL += "TxnDelType=:TxnDelType"
                    End If
                    If _TxnDeletedRet.TimeCreated <> "" Then
                        ' A DateTime is passed, so the provider infers a date-type parameter
                        ' rather than sending the original text.
                        .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated)))
                        sSQL += ",TimeCreated=:TimeCreated"
                    End If
                    If _TxnDeletedRet.TimeDeleted <> "" Then
                        .Parameters.Add(New OracleParameter("TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted)))
                        sSQL += ",TimeDeleted=:TimeDeleted"
                    End If
                    If _TxnDeletedRet.RefNumber <> "" Then
                        .Parameters.Add(New OracleParameter("RefNumber", _TxnDeletedRet.RefNumber))
                        sSQL += ",RefNumber=:RefNumber"
                    End If

                    ' TxnID is bound last in the update to match the WHERE marker, which comes
                    ' after every SET marker.
                    If _TxnDeletedRet.TxnID <> "" Then
                        .Parameters.Add(New OracleParameter("TxnID", _TxnDeletedRet.TxnID))
                        sSQL += " WHERE TxnID=:TxnID"
                    End If

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Else ' insert new record
                sFields = ""
                sValues = ""
                sSQL = "INSERT INTO txndeleted ( "
                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If _TxnDeletedRet.TxnDelType <> "" Then
                        .Parameters.Add(New OracleParameter("TxnDelType", _TxnDeletedRet.TxnDelType))
                        sFields += "TxnDelType"
                        sValues += ":TxnDelType"
                    End If
                    If _TxnDeletedRet.TxnID <> "" Then
                        .Parameters.Add(New OracleParameter("TxnID", _TxnDeletedRet.TxnID))
                        sFields += ",TxnID"
                        sValues += ",:TxnID"
                    End If
                    If _TxnDeletedRet.TimeCreated <> "" Then
                        .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_TxnDeletedRet.TimeCreated)))
                        sFields += ",TimeCreated"
                        sValues += ",:TimeCreated"
                    End If
                    If _TxnDeletedRet.TimeDeleted <> "" Then
                        .Parameters.Add(New OracleParameter("TimeDeleted", Convert.ToDateTime(_TxnDeletedRet.TimeDeleted)))
                        sFields += ",TimeDeleted"
                        sValues += ",:TimeDeleted"
                    End If
                    If _TxnDeletedRet.RefNumber <> "" Then
                        .Parameters.Add(New OracleParameter("RefNumber", _TxnDeletedRet.RefNumber))
                        sFields += ",RefNumber"
                        sValues += ",:RefNumber"
                    End If
                    ' For example, with only TxnDelType and RefNumber set, the text becomes
                    ' "INSERT INTO txndeleted ( TxnDelType,RefNumber ) VALUES (
                    ' :TxnDelType,:RefNumber )".
                    sSQL += sFields & " ) VALUES ( " & sValues & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            End If
        Catch ex As Exception
            ' Same handling as the other writers: log, report through NewError, and flag the
            ' connection when the message mentions one.
            glog.LogEntry(gError, ex.Message & ". Method: SendTxnDeletedRecordsToDatabaseOracle", gMyName, False)
            NewError("ModuleDLL", "SendTxnDeletedRecordsToDatabaseOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

#End Region

#Region "List Deleted"

    ''' <summary>
    ''' Routes one deleted-list record to the writer for the configured database type. Azure
    ''' and SQL Server share one writer. A type with no case here writes nothing.
    ''' </summary>
    Public Sub SendListDeletedRecordsToDatabase(_ListDeletedRet As ListDeletedRet)

        ' Each writer catches its own errors, so this handler sees only failures in the dispatch
        ' itself, such as gDatabaseSchema being Nothing.
        Try
            ' No Case Else is present, so a DbType missing from this list returns without a write
            ' and without an error.
            Select Case gDatabaseSchema.DbType
                Case DBType.Access
                    SendListDeletedRecordsToDatabaseAccess(_ListDeletedRet)
                Case DBType.Azure
                    SendListDeletedRecordsToDatabaseSql(_ListDeletedRet)
                Case DBType.SQLServer
                    SendListDeletedRecordsToDatabaseSql(_ListDeletedRet)
                Case DBType.MySQL
                    SendListDeletedRecordsToDatabaseMySQL(_ListDeletedRet)
                Case DBType.Oracle
                    SendListDeletedRecordsToDatabaseOracle(_ListDeletedRet)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SendListDeletedRecordsToDatabase", gMyName, False)
            NewError("ModuleDLL", "SendListDeletedRecordsToDatabase", ex.Message, "")
            ' Uses the same "Connection" message test as the writers to clear gConnectionOpen.
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

    ''' <summary>
    ''' Writer for deleted-list records on SQL Server and Azure. SqlClient binds parameters by
    ''' name, so the order of the Add calls does not affect binding here.
    ''' </summary>
    Private Sub SendListDeletedRecordsToDatabaseSql(_ListDeletedRet As ListDeletedRet)

        Try
            Dim nCount As Object = 0
            Dim sSQL As String = ""
            Dim sSQL2 As String = ""
            Dim sFields As String = ""
            Dim sValues As String = ""

            ' Existence check on ListID, the key for deleted-list rows; the later update also
            ' targets it.
            sSQL = "SELECT COUNT(*) FROM listdeleted WHERE ListID = @ListID"
            commandSQL = New SqlCommand(sSQL, oConnSQL)
            ' A Nothing ListID becomes an empty string, since SqlClient would not send a parameter
            ' whose value is Nothing.
            commandSQL.Parameters.AddWithValue("@ListID", If(_ListDeletedRet.ListID, ""))
            nCount = commandSQL.ExecuteScalar()
            commandSQL.Dispose()

            ' SqlClient returns COUNT(*) as an Integer, and the Object comparison handles it at
            ' run time.
            If nCount > 0 Then ' update existing record

                sSQL = "UPDATE listdeleted Set "
                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()
                    ' Skipping a field leaves its stored value unchanged on update rather than
                    ' setting it to null.
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sSQL += "ListDelType=@ListDelType"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sSQL += ",TimeCreated=@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sSQL += ",TimeDeleted=@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sSQL += ",FullName=@FullName"
                    End If
                    ' Removes the comma left when ListDelType is skipped. For example, with only
                    ' TimeDeleted set, "UPDATE listdeleted Set ,TimeDeleted=@TimeDeleted" becomes
                    ' "UPDATE listdeleted Set TimeDeleted=@TimeDeleted". If all four fields are
                    ' empty the SET list stays empty and the statement fails, landing in the
                    ' catch.
                    sSQL = sSQL.Replace("UPDATE listdeleted Set ,", "UPDATE listdeleted Set ")
                    ' The Replace runs before the WHERE clause is added, so its match is always at
                    ' the start of the statement text.
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sSQL += " WHERE ListID=@ListID"
                    End If

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Else ' insert new record
                sFields = ""
                sValues = ""
                ' The insert lists ListID as a column only when it is non-empty, so the new row's
                ' key comes from this record.
                sSQL = "INSERT INTO listdeleted ( "
                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sFields += "ListDelType"
                        sValues += "@ListDelType"
                    End If
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sFields += ",ListID"
                        sValues += ",@ListID"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sFields += ",TimeCreated"
                        sValues += ",@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sFields += ",TimeDeleted"
                        sValues += ",@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sFields += ",FullName"
                        sValues += ",@FullName"
                    End If

                    ' TrimStart removes the leading comma when ListDelType was skipped. For
                    ' example, with ListID and FullName set, sFields ",ListID,FullName" becomes
                    ' "ListID,FullName", and sValues trims the same way.
                    sSQL += sFields.TrimStart(","c) & " ) VALUES ( " & sValues.TrimStart(","c) & " )"

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            End If
        Catch ex As Exception
            ' The error is logged with this method's name and not rethrown, so
            ' SendListDeletedRecordsToDatabase's own catch is not reached.
            glog.LogEntry(gError, ex.Message & ". Method: SendListDeletedRecordsToDatabaseSql", gMyName, False)
            NewError("ModuleDLL", "SendListDeletedRecordsToDatabaseSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

    ''' <summary>
    ''' MySQL writer for deleted-list records. MySqlClient binds the @ parameters by name, and the
    ''' statement text is built the same way as the SQL Server writer.
    ''' </summary>
    Private Sub SendListDeletedRecordsToDatabaseMySQL(_ListDeletedRet As ListDeletedRet)

        Try
            Dim nCount As Object = 0
            Dim sSQL As String = ""
            Dim sSQL2 As String = ""
            Dim sFields As String = ""
            Dim sValues As String = ""

            sSQL = "SELECT COUNT(*) FROM listdeleted WHERE ListID = @ListID"
            commandMySQL = New MySqlCommand(sSQL, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@ListID", If(_ListDeletedRet.ListID, ""))
            ' Connector/NET returns COUNT(*) as a 64-bit integer; nCount stays Object so the
            ' comparison below still applies.
            nCount = commandMySQL.ExecuteScalar()
            commandMySQL.Dispose()

            If nCount > 0 Then ' update existing record

                sSQL = "UPDATE listdeleted Set "
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sSQL += "ListDelType=@ListDelType"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sSQL += ",TimeCreated=@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sSQL += ",TimeDeleted=@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sSQL += ",FullName=@FullName"
                    End If
                    ' Same leading-comma cleanup as the SQL Server writer, applied before the
                    ' WHERE clause is appended so the pattern can only match at the start.
                    sSQL = sSQL.Replace("UPDATE listdeleted Set ,", "UPDATE listdeleted Set ")
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sSQL += " WHERE ListID=@ListID"
                    End If

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Else ' insert new record
                sFields = ""
                sValues = ""
                sSQL = "INSERT INTO listdeleted ( "
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sFields += "ListDelType"
                        sValues += "@ListDelType"
                    End If
                    If _ListDeletedRet.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sFields += ",ListID"
                        sValues += ",@ListID"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sFields += ",TimeCreated"
                        sValues += ",@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sFields += ",TimeDeleted"
                        sValues += ",@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sFields += ",FullName"
                        sValues += ",@FullName"
                    End If

                    ' Both lists are trimmed separately, so column and value placeholders stay in
                    ' the same order and count.
                    sSQL += sFields.TrimStart(","c) & " ) VALUES ( " & sValues.TrimStart(","c) & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            End If
        Catch ex As Exception
            ' Any failure, including an unparseable time string, ends here and leaves the
            ' listdeleted row unwritten.
            glog.LogEntry(gError, ex.Message & ". Method: SendListDeletedRecordsToDatabaseMySQL", gMyName, False)
            NewError("ModuleDLL", "SendListDeletedRecordsToDatabaseMySQL", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

    ''' <summary>
    ''' Access writer for deleted-list records. Because OleDb binds by position, the Add calls in
    ''' both branches follow the order in which placeholders appear, so reordering a block would
    ''' shift values into the wrong columns.
    ''' </summary>
    Private Sub SendListDeletedRecordsToDatabaseAccess(_ListDeletedRet As ListDeletedRet)

        Try
            Dim nCount As Object = 0
            Dim sSQL As String = ""
            Dim sSQL2 As String = ""
            Dim sFields As String = ""
            Dim sValues As String = ""

            sSQL = "SELECT COUNT(*) FROM listdeleted WHERE ListID = @ListID"
            commandAccess = New OleDbCommand(sSQL, oConnAccess)
            ' The single parameter in the lookup makes its position unambiguous even though OleDb
            ' ignores the name.
            commandAccess.Parameters.AddWithValue("@ListID", If(_ListDeletedRet.ListID, ""))
            nCount = commandAccess.ExecuteScalar()
            commandAccess.Dispose()

            If nCount > 0 Then ' update existing record

                sSQL = "UPDATE listdeleted Set "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sSQL += "ListDelType=@ListDelType"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sSQL += ",TimeCreated=@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sSQL += ",TimeDeleted=@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sSQL += ",FullName=@FullName"
                    End If
                    ' Strips the comma left before the first written field when ListDelType is
                    ' empty. Only the SQL text changes; parameter order is unaffected.
                    sSQL = sSQL.Replace("UPDATE listdeleted Set ,", "UPDATE listdeleted Set ")
                    If _ListDeletedRet.ListID <> "" Then
                        ' ListID is added after every SET parameter because its placeholder comes
                        ' last, in the WHERE clause.
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sSQL += " WHERE ListID=@ListID"
                    End If

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Else ' insert new record
                sFields = ""
                sValues = ""
                sSQL = "INSERT INTO listdeleted ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If _ListDeletedRet.ListDelType <> "" Then
                        .Parameters.AddWithValue("@ListDelType", _ListDeletedRet.ListDelType)
                        sFields += "ListDelType"
                        sValues += "@ListDelType"
                    End If
                    If _ListDeletedRet.ListID <> "" Then
                        ' ListID is added second here, in the same position it takes in the column
                        ' and VALUES lists.
                        .Parameters.AddWithValue("@ListID", _ListDeletedRet.ListID)
                        sFields += ",ListID"
                        sValues += ",@ListID"
                    End If
                    If _ListDeletedRet.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_ListDeletedRet.TimeCreated))
                        sFields += ",TimeCreated"
                        sValues += ",@TimeCreated"
                    End If
                    If _ListDeletedRet.TimeDeleted <> "" Then
                        .Parameters.AddWithValue("@TimeDeleted", Convert.ToDateTime(_ListDeletedRet.TimeDeleted))
                        sFields += ",TimeDeleted"
                        sValues += ",@TimeDeleted"
                    End If
                    If _ListDeletedRet.FullName <> "" Then
                        .Parameters.AddWithValue("@FullName", _ListDeletedRet.FullName)
                        sFields += ",FullName"
                        sValues += ",@FullName"
                    End If

                    ' For example, with ListID, TimeCreated and FullName set, this gives "INSERT
                    ' INTO listdeleted ( ListID,TimeCreated,FullName ) VALUES (
                    ' @ListID,@TimeCreated,@FullName )", and the three parameters were added in
                    ' that order.
                    sSQL += sFields.TrimStart(","c) & " ) VALUES ( " & sValues.TrimStart(","c) & " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sSQL
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            End If
        Catch ex As Exception
            ' Logged and reported here; when the message contains "Connection", gConnectionOpen is
            ' cleared below.
            glog.LogEntry(gError, ex.Message & ". Method: SendListDeletedRecordsToDatabaseAccess", gMyName, False)
            NewError("ModuleDLL", "SendListDeletedRecordsToDatabaseAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try

    End Sub

#End Region

End Module
