Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

' Row writers shared by the table collections that describe their rows as column lists
' ({name, type, value}: type t text, d date, n number, i integer, b boolean, k text left as it is in the row when empty).
Partial Module Module_SDKCore

    'The row of an item in the shared items table, written anew.
    Friend Sub WriteItemsRow(_listID As String, _fullName As String, _tableNameDB As String, _barCodeValue As String, _externalGUID As String)
        ' The row is rewritten by delete-then-insert: WriteRow gets an empty key and no existence
        ' check, so it always takes the insert path, and any of these values that is empty is left
        ' out of the inserted row.
        DeleteListRecordFromDB("items", _listID, False)
        WriteRow("items", "", New List(Of String()) From {
            New String() {"ListID", "t", _listID},
            New String() {"FullName", "t", _fullName},
            New String() {"TableName", "t", _tableNameDB},
            New String() {"BarCodeValue", "t", _barCodeValue},
            New String() {"ExternalGUID", "t", _externalGUID}}, False)
    End Sub

    'QBAdded when the record was never modified after it was created, QBUpdated when it was; "" when the option is off.
    Friend Function LSDataValue(_timeCreated As String, _timeModified As String) As String
        ' The flag test comes first, so the timestamps are only parsed when the option is on. An
        ' empty timestamp on either side gives "" rather than a parse exception.
        If gSetLSDataQBAddedQBUpdated = False Or _timeCreated = "" Or _timeModified = "" Then Return ""
        ' Date.Parse throws on text it cannot read. Equal times give QBAdded, an earlier created
        ' time gives QBUpdated, and a created time later than the modified time falls through to
        ' "".
        If Date.Parse(_timeCreated).CompareTo(Date.Parse(_timeModified)) = 0 Then Return "QBAdded"
        If Date.Parse(_timeCreated).CompareTo(Date.Parse(_timeModified)) < 0 Then Return "QBUpdated"
        Return ""
    End Function

    'The typed value of one column. Oracle keeps booleans as the text QuickBooks sends ("true"/"false").
    Friend Function ColumnValue(_column As String(), _oracle As Boolean) As Object
        ' An empty value becomes NULL whatever its type. Inserts never reach this with "", because
        ' they skip empty columns, so in practice it only serves updates of non-k columns.
        If _column(2) = "" Then Return Convert.DBNull
        Select Case _column(1)
            ' Each conversion throws on text it cannot read. For example, "abc" for type n fails
            ' in Convert.ToDecimal, and "3000000000" for type i overflows Int32.Parse.
            Case "d"
                Return Convert.ToDateTime(_column(2))
            Case "n"
                Return Convert.ToDecimal(_column(2))
            Case "i"
                Return Int32.Parse(_column(2))
            ' Convert.ToBoolean accepts only "True" or "False" (any case), so "1" would throw
            ' here. On Oracle the text is passed through untouched.
            Case "b"
                If _oracle Then Return _column(2)
                Return Convert.ToBoolean(_column(2))
        End Select
        ' Types t and k, and any unknown type letter, are bound as the raw text.
        Return _column(2)
    End Function

    'The database name of a column: MySQL and Oracle name the QuickBooks field Desc "Description".
    Friend Function ColumnName(_column As String) As String
        ' Only the MySQL and Oracle writers call this. The Access and SQL Server writers use
        ' column names exactly as given.
        If _column = "Desc" And (gDatabaseSchema.DbType = DatabaseType.MySQL Or gDatabaseSchema.DbType = DatabaseType.Oracle) Then
            Return "Description"
        End If
        Return _column
    End Function

    'The value of the key column among the columns.
    Friend Function KeyValue(_key As String, _columns As List(Of String())) As String
        ' The first column whose name matches wins. When none matches, "" is returned, and the
        ' count and the WHERE clause then compare the key against empty text.
        For Each _column As String() In _columns
            If _column(0) = _key Then Return _column(2)
        Next
        Return ""
    End Function

    'Writes one row for the database kind of the task. With _checkExisting the row whose _key matches is
    'updated when it exists: every column is set, empty ones to NULL, except k columns and the key. Otherwise
    'a row of the non-empty columns is inserted. Returns True when an existing row was updated.
    Friend Function WriteRow(_table As String, _key As String, _columns As List(Of String()), _checkExisting As Boolean) As Boolean
        ' Any other database kind writes nothing and reports False, meaning no update happened.
        Select Case gDatabaseSchema.DbType
            Case DatabaseType.Access
                Return AccessWriteRow(_table, _key, _columns, _checkExisting)
            Case DatabaseType.SQLServer, DatabaseType.Azure
                Return SQLServerWriteRow(_table, _key, _columns, _checkExisting)
            Case DatabaseType.MySQL
                Return MySQLServerWriteRow(_table, _key, _columns, _checkExisting)
            Case DatabaseType.Oracle
                Return OracleWriteRow(_table, _key, _columns, _checkExisting)
        End Select
        Return False
    End Function

    'Access (OleDb binds by position, so parameters are added in placeholder order, the key last)
    Friend Function AccessWriteRow(_table As String, _key As String, _columns As List(Of String()), _checkExisting As Boolean) As Boolean
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        ' This is declared Object so that "> 0" is compared late-bound, whatever numeric type the
        ' provider's COUNT(*) returns. It stays 0 when no check is asked for, which forces the
        ' insert path.
        Dim tempRecordCount As Object = 0
        If _checkExisting Then
            ' Table and key names go into the SQL text inside brackets. Only the key value is a
            ' parameter.
            commandAccess = New OleDbCommand("SELECT COUNT(*) FROM [" & _table & "] WHERE [" & _key & "] = @" & _key, oConnAccess)
            commandAccess.Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
            ' A count above 1 still leads to a single UPDATE, and that UPDATE changes every
            ' matching row.
            tempRecordCount = commandAccess.ExecuteScalar
        End If
        ' A fresh command replaces the counting one. Clearing its parameters ensures that only the
        ' write's parameters are bound.
        commandAccess = New OleDbCommand
        With commandAccess
            .Parameters.Clear()
            For Each _column As String() In _columns
                ' For an update, each column except the key is set, and a non-k empty column is
                ' set to NULL through ColumnValue. An empty k column is skipped, so the stored
                ' value survives.
                If tempRecordCount > 0 Then
                    If _column(0) = _key Or (_column(2) = "" And _column(1) = "k") Then Continue For
                    .Parameters.AddWithValue("@" & _column(0), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & "[" & _column(0) & "]=@" & _column(0)
                ElseIf _column(2) <> "" Then
                    .Parameters.AddWithValue("@" & _column(0), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & "[" & _column(0) & "]"
                    fieldvalues = fieldvalues & If(fieldvalues = "", "", ",") & "@" & _column(0)
                End If
            Next
            If tempRecordCount > 0 Then
                ' The key parameter is added after the loop because its placeholder is the last
                ' one in the UPDATE text, after the SET list.
                .Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
                CommandText = "UPDATE [" & _table & "] Set " & fields & " WHERE [" & _key & "]=@" & _key
            Else
                ' If every column is empty, both lists stay empty and the statement names no
                ' columns.
                CommandText = "INSERT INTO [" & _table & "] ( " & fields & " ) VALUES ( " & fieldvalues & " )"
            End If
            .Connection = oConnAccess
            .CommandType = CommandType.Text
            .CommandText = CommandText
        End With
        commandAccess.ExecuteNonQuery()
        commandAccess.Dispose()
        ' A count of 1 produces an UPDATE and returns True. A count of 0, or no check at all,
        ' produces an INSERT and returns False.
        Return tempRecordCount > 0
    End Function

    'SQL Server and Azure
    Friend Function SQLServerWriteRow(_table As String, _key As String, _columns As List(Of String()), _checkExisting As Boolean) As Boolean
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        If _checkExisting Then
            ' SqlClient binds by name, but parameters are still added in the same order as in the
            ' Access writer.
            commandSQL = New SqlCommand("SELECT COUNT(*) FROM [" & _table & "] WHERE [" & _key & "] = @" & _key, oConnSQL)
            commandSQL.Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
            ' When _checkExisting is False, tempRecordCount stays 0, so the write below inserts.
            tempRecordCount = commandSQL.ExecuteScalar
        End If
        commandSQL = New SqlCommand
        With commandSQL
            .Parameters.Clear()
            For Each _column As String() In _columns
                ' These are the same update and insert rules as the Access writer: the key and
                ' empty k columns are skipped on update, and empty columns are skipped on insert.
                If tempRecordCount > 0 Then
                    If _column(0) = _key Or (_column(2) = "" And _column(1) = "k") Then Continue For
                    .Parameters.AddWithValue("@" & _column(0), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & "[" & _column(0) & "]=@" & _column(0)
                ElseIf _column(2) <> "" Then
                    .Parameters.AddWithValue("@" & _column(0), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & "[" & _column(0) & "]"
                    fieldvalues = fieldvalues & If(fieldvalues = "", "", ",") & "@" & _column(0)
                End If
            Next
            If tempRecordCount > 0 Then
                .Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
                CommandText = "UPDATE [" & _table & "] Set " & fields & " WHERE [" & _key & "]=@" & _key
            Else
                CommandText = "INSERT INTO [" & _table & "] ( " & fields & " ) VALUES ( " & fieldvalues & " )"
            End If
            .Connection = oConnSQL
            .CommandType = CommandType.Text
            .CommandText = CommandText
        End With
        commandSQL.ExecuteNonQuery()
        commandSQL.Dispose()
        Return tempRecordCount > 0
    End Function

    'MySQL
    Friend Function MySQLServerWriteRow(_table As String, _key As String, _columns As List(Of String()), _checkExisting As Boolean) As Boolean
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        If _checkExisting Then
            ' MySQL names are used unquoted. Only the key value is bound as a parameter.
            commandMySQL = New MySqlCommand("SELECT COUNT(*) FROM " & _table & " WHERE " & _key & " = @" & _key, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
            tempRecordCount = commandMySQL.ExecuteScalar
        End If
        commandMySQL = New MySqlCommand
        With commandMySQL
            .Parameters.Clear()
            For Each _column As String() In _columns
                If tempRecordCount > 0 Then
                    If _column(0) = _key Or (_column(2) = "" And _column(1) = "k") Then Continue For
                    ' Both the parameter name and the column go through ColumnName, so they stay
                    ' in step. For example, {"Desc","t","Widget"} becomes
                    ' "Description=@Description", bound to "Widget".
                    .Parameters.AddWithValue("@" & ColumnName(_column(0)), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & ColumnName(_column(0)) & "=@" & ColumnName(_column(0))
                ElseIf _column(2) <> "" Then
                    .Parameters.AddWithValue("@" & ColumnName(_column(0)), ColumnValue(_column, False))
                    fields = fields & If(fields = "", "", ",") & ColumnName(_column(0))
                    fieldvalues = fieldvalues & If(fieldvalues = "", "", ",") & "@" & ColumnName(_column(0))
                End If
            Next
            If tempRecordCount > 0 Then
                ' The key is used as given, without ColumnName, both in the WHERE clause and as
                ' its parameter name.
                .Parameters.AddWithValue("@" & _key, KeyValue(_key, _columns))
                CommandText = "UPDATE " & _table & " Set " & fields & " WHERE " & _key & "=@" & _key
            Else
                CommandText = "INSERT INTO " & _table & " ( " & fields & " ) VALUES ( " & fieldvalues & " )"
            End If
            .Connection = oConnMySQL
            .CommandType = CommandType.Text
            .CommandText = CommandText
        End With
        commandMySQL.ExecuteNonQuery()
        commandMySQL.Dispose()
        ' True means the matched row was updated rather than a new row inserted.
        Return tempRecordCount > 0
    End Function

    'Oracle (binds by position, so parameters are added in placeholder order, the key last)
    Friend Function OracleWriteRow(_table As String, _key As String, _columns As List(Of String()), _checkExisting As Boolean) As Boolean
        Dim CommandText As String = ""
        Dim fields As String = ""
        Dim fieldvalues As String = ""
        Dim tempRecordCount As Object = 0
        If _checkExisting Then
            ' Oracle placeholders use ":" instead of "@". Each OracleParameter is given the bare
            ' name.
            commandOracle = New OracleCommand("SELECT COUNT(*) FROM " & _table & " WHERE " & _key & " = :" & _key, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter(_key, KeyValue(_key, _columns)))
            tempRecordCount = commandOracle.ExecuteScalar
        End If
        commandOracle = New OracleCommand
        With commandOracle
            .Parameters.Clear()
            For Each _column As String() In _columns
                If tempRecordCount > 0 Then
                    If _column(0) = _key Or (_column(2) = "" And _column(1) = "k") Then Continue For
                    ' ColumnValue is called with True so that boolean columns are bound as their
                    ' text. For example, with columns Name and Desc and the key ListID, the text
                    ' becomes "Name=:Name,Description=:Description" and the parameters are added
                    ' in that same order.
                    .Parameters.Add(New OracleParameter(ColumnName(_column(0)), ColumnValue(_column, True)))
                    fields = fields & If(fields = "", "", ",") & ColumnName(_column(0)) & "=:" & ColumnName(_column(0))
                ElseIf _column(2) <> "" Then
                    .Parameters.Add(New OracleParameter(ColumnName(_column(0)), ColumnValue(_column, True)))
                    fields = fields & If(fields = "", "", ",") & ColumnName(_column(0))
                    ' The value list uses the same ColumnName mapping as the column list, so each
                    ' position lines up with its column.
                    fieldvalues = fieldvalues & If(fieldvalues = "", "", ",") & ":" & ColumnName(_column(0))
                End If
            Next
            If tempRecordCount > 0 Then
                ' The key is added last, matching the final ":ListID" in the WHERE clause, because
                ' binding is positional.
                .Parameters.Add(New OracleParameter(_key, KeyValue(_key, _columns)))
                CommandText = "UPDATE " & _table & " Set " & fields & " WHERE " & _key & "=:" & _key
            Else
                CommandText = "INSERT INTO " & _table & " ( " & fields & " ) VALUES ( " & fieldvalues & " )"
            End If
            .Connection = oConnOracle
            .CommandType = CommandType.Text
            .CommandText = CommandText
        End With
        ' Any conversion or database error is raised here, before Dispose, and goes to the caller.
        commandOracle.ExecuteNonQuery()
        commandOracle.Dispose()
        Return tempRecordCount > 0
    End Function

End Module
