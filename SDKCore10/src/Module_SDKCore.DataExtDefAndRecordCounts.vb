' Reads and rewrites child rows in database tables for four database engines, and builds
' record-count requests that are sent through the shared XML builder. The reader functions run one
' SELECT, filtered on GroupPARENT_IDKEY, against the connection held in module state.
' DataExtDefPopulate picks a per-engine routine from gDatabaseSchema.DbType; that routine deletes
' a parent's rows and inserts the passed list with fresh sequence numbers. The three
' GetRecordCount variants differ in which filters they put in the query, and each leaves its
' result in gResponse for an attribute parser. Every routine catches its own errors and reports
' them through glog and NewError instead of throwing, and the per-engine database routines also
' clear gConnectionOpen when the error text mentions a connection.
Option Strict Off
Option Explicit On

Imports IxlaTra
Imports SDKDB10
Imports Enumerations
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.IO
Imports Oracle.ManagedDataAccess.Client

Partial Module Module_SDKCore

    ''' <summary>
    ''' Returns a forward-only reader over every row of the given table whose GroupPARENT_IDKEY
    ''' equals the key, using oConnSQL, which must already be open. The reader is also kept in the
    ''' module field dataReaderSql and the command in commandSQL, so the next call replaces both.
    ''' The caller owns closing the reader, and because CommandBehavior.Default is used, closing it
    ''' leaves the connection open.
    ''' </summary>
    Private Function GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB As String, _GroupPARENT_IDKEY As String) As SqlDataReader
        'function gets all children NAME records for passed parent file
        Dim queryString As String
        Try
            ' Clearing the field first is what makes a failed call return Nothing rather than a
            ' reader left over from an earlier call, so callers must test the result for Nothing
            ' before reading.
            dataReaderSql = Nothing
            ' The table name is joined into the text because identifiers cannot be bound as
            ' parameters; only the key value travels as a parameter.
            queryString = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandSQL = New SqlCommand(queryString, oConnSQL)
            commandSQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableGroupPARENTNameSql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameSql", ex.Message, "")
            ' This is a case-sensitive substring test on the message, so only errors whose text
            ' contains "Connection" with that capital mark the connection as closed; every other
            ' failure leaves gConnectionOpen unchanged.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' Same query and return rules as the SqlClient reader, run on oConnMySQL with the result kept
    ''' in dataReaderMySql; the MySQL provider accepts the @ name prefix used here.
    ''' </summary>
    Private Function GetDataRecordsByTableGroupPARENTNameMySql(_tableNameDB As String, _GroupPARENT_IDKEY As String) As MySqlDataReader
        'function gets all children NAME records for passed parent file
        Dim queryString As String
        Try
            dataReaderMySql = Nothing
            queryString = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandMySQL = New MySqlCommand(queryString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableGroupPARENTNameMySql", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderMySql
        End Try
    End Function
    ''' <summary>
    ''' Same as the SqlClient reader but on oConnAccess through OleDb, with the result kept in
    ''' dataReaderAccess. OleDb binds parameters by position, so the single placeholder lines up
    ''' with the single added parameter whatever its name.
    ''' </summary>
    Private Function GetDataRecordsByTableGroupPARENTNameAccess(_tableNameDB As String, _GroupPARENT_IDKEY As String) As OleDbDataReader
        'function gets all children NAME records for passed parent file
        Dim queryString As String
        Try
            dataReaderAccess = Nothing
            queryString = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandAccess = New OleDbCommand(queryString, oConnAccess)
            commandAccess.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableGroupPARENTNameAccess", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If

            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle marks bind variables with a colon, so the placeholder is :GroupPARENT_IDKEY and the
    ''' parameter is added under the bare name. Otherwise this follows the other readers: the reader
    ''' is kept in dataReaderOracle, and Nothing is returned on failure.
    ''' </summary>
    Private Function GetDataRecordsByTableGroupPARENTNameOracle(_tableNameDB As String, _GroupPARENT_IDKEY As String) As OracleDataReader
        'function gets all children NAME records for passed parent file
        Dim queryString As String
        Try
            dataReaderOracle = Nothing
            queryString = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"
            commandOracle = New OracleCommand(queryString, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", _GroupPARENT_IDKEY))
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message & ". GetDataRecordsByTableGroupPARENTNameOracle", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' Replaces the stored rows for one parent with the items in the list, choosing the engine
    ''' routine from gDatabaseSchema.DbType. SQLServer and Azure share the SqlClient routine, and a
    ''' DbType not listed here does nothing. Each engine routine catches its own errors, so this
    ''' outer handler only sees failures raised outside them, such as while reading the schema.
    ''' </summary>
    Public Sub DataExtDefPopulate(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    DataExtDefPopulateAccess(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.SQLServer
                    DataExtDefPopulateSql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.Azure
                    DataExtDefPopulateSql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.MySQL
                    DataExtDefPopulateMySql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.Oracle
                    DataExtDefPopulateOracle(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message & ". DataExtDefPopulate", gMyName, False)
            NewError("ModuleDLL", "DataExtDefPopulate", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' The delete and the inserts run in one transaction on the connection. If an insert fails
    ''' partway, the transaction is rolled back and the old rows are kept.
    ''' </summary>
    Private Sub DataExtDefPopulateSql(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim queryString As String
        Dim transactionSql As SqlTransaction = Nothing

        Try
            ' The transaction must begin before the delete so the delete and every insert are kept
            ' or undone as one unit; with three items, either the delete and all three inserts
            ' take effect, or none do.
            transactionSql = oConnSQL.BeginTransaction()

            'delete all records first
            queryString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandSQL = New SqlCommand(queryString, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                ' SqlClient refuses to run a command on a connection with a pending local
                ' transaction unless the command's Transaction property is set to it, so each
                ' command here is given transactionSql.
                .Transaction = transactionSql
                .CommandType = CommandType.Text
                .CommandText = queryString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandSQL.ExecuteNonQuery()
            ' Each command is disposed right after it runs, and the module field commandSQL is
            ' then reassigned for the next statement.
            commandSQL.Dispose()

            Dim seqNum As Integer
            ' SeqNum comes from list position, starting at 1: a list of three items gets 1, 2 and
            ' 3 in the order the list yields them, whatever the items held before. An empty list
            ' runs only the delete, so the parent ends with no rows.
            seqNum = 1
            For Each dataExtRetObj As DataExtRet In _tempDataExtRetList
                ' PARENT_IDKEY for each new row comes from the item, not from the _PARENT_IDKEY
                ' argument used by the delete, so the items must carry that same key for the new
                ' rows to replace the deleted ones.
                queryString = "INSERT INTO " & _tableNameDB & " " &
                    "(OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) " &
                    "VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"
                commandSQL = New SqlCommand(queryString, oConnSQL)
                With commandSQL
                    .Connection = oConnSQL
                    .Transaction = transactionSql
                    .CommandType = CommandType.Text
                    .CommandText = queryString
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@OwnerID", dataExtRetObj.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", dataExtRetObj.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", dataExtRetObj.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", dataExtRetObj.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", dataExtRetObj.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", seqNum)
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
                seqNum += 1
            Next
            ' Nothing is kept until this commit; if any insert throws, control jumps to the
            ' handler with the transaction still open.
            transactionSql.Commit()

        Catch ex As Exception
            ' transactionSql is still Nothing when BeginTransaction itself failed, and then there
            ' is nothing to undo.
            If transactionSql IsNot Nothing Then
                ' The rollback is wrapped so that a second failure, for example on a connection
                ' that has dropped, does not replace the original error that is logged below.
                Try
                    transactionSql.Rollback()
                Catch
                End Try
            End If
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message & ". DataExtDefPopulateSql", gMyName, False)
            NewError("ModuleDLL", "DataExtDefPopulateSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same delete-then-insert steps as the SqlClient routine, on oConnMySQL, but no transaction is
    ''' opened here. If the second of three inserts throws, the loop stops, and the delete and the
    ''' first insert have already run.
    ''' </summary>
    Private Sub DataExtDefPopulateMySql(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim queryString As String
        Try
            'delete all records first
            queryString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandMySQL = New MySqlCommand(queryString, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = queryString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

            Dim seqNum As Integer
            ' Numbering follows the same rule as the SqlClient routine: 1 upward in list order.
            seqNum = 1
            For Each dataExtRetObj As DataExtRet In _tempDataExtRetList
                queryString = "INSERT INTO " & _tableNameDB & " " &
                    "(OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) " &
                    "VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"
                commandMySQL = New MySqlCommand(queryString, oConnMySQL)
                With commandMySQL
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = queryString
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@OwnerID", dataExtRetObj.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", dataExtRetObj.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", dataExtRetObj.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", dataExtRetObj.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", dataExtRetObj.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", seqNum)
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
                seqNum += 1
            Next

        Catch ex As Exception
            ' The error is logged and recorded through NewError but not rethrown, so callers of
            ' DataExtDefPopulate learn of it only through the log and the error record.
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message & ". DataExtDeDataExtDefPopulateMySqlfPopulateSql", gMyName, False)
            NewError("ModuleDLL", "DataExtDeDataExtDefPopulateMySqlfPopulateSql", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Access version on oConnAccess, also run without a transaction.
    ''' </summary>
    Private Sub DataExtDefPopulateAccess(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim queryString As String
        Try
            'delete all records first
            queryString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            ' The single parameter of the delete binds to its single placeholder by position.
            commandAccess = New OleDbCommand(queryString, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = queryString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

            Dim seqNum As Integer
            seqNum = 1
            For Each dataExtRetObj As DataExtRet In _tempDataExtRetList
                queryString = "INSERT INTO " & _tableNameDB & " " &
                    "(OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) " &
                    "VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"
                commandAccess = New OleDbCommand(queryString, oConnAccess)
                With commandAccess
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = queryString
                    .Parameters.Clear()
                    ' OleDb ignores parameter names and binds by position, so these AddWithValue
                    ' calls must stay in the same order as the placeholders in the VALUES list;
                    ' reordering them would send values to the wrong columns.
                    .Parameters.AddWithValue("@OwnerID", dataExtRetObj.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", dataExtRetObj.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", dataExtRetObj.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", dataExtRetObj.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", dataExtRetObj.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", seqNum)
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
                seqNum += 1
            Next

        Catch ex As Exception
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message & ". DataExtDefPopulateAccess", gMyName, False)
            NewError("ModuleDLL", "DataExtDefPopulateAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Oracle version on oConnOracle, run without a transaction and using colon bind variables in
    ''' place of the @ names.
    ''' </summary>
    Private Sub DataExtDefPopulateOracle(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim queryString As String
        Try
            'delete all records first
            queryString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"
            commandOracle = New OracleCommand(queryString, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = queryString
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

            Dim seqNum As Integer
            seqNum = 1
            For Each dataExtRetObj As DataExtRet In _tempDataExtRetList
                queryString = "INSERT INTO " & _tableNameDB & " " &
                    "(OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) " &
                    "VALUES (:OwnerID,:DataExtName,:DataExtType,:DataExtValue,:PARENT_IDKEY,:SeqNum)"
                commandOracle = New OracleCommand(queryString, oConnOracle)
                With commandOracle
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = queryString
                    .Parameters.Clear()
                    ' OracleCommand binds by position unless BindByName is set, which is not done
                    ' here, so the parameters are added in the same order as the placeholders in
                    ' the VALUES list.
                    .Parameters.Add(New OracleParameter("OwnerID", dataExtRetObj.OwnerID))
                    .Parameters.Add(New OracleParameter("DataExtName", dataExtRetObj.DataExtName))
                    .Parameters.Add(New OracleParameter("DataExtType", dataExtRetObj.DataExtType))
                    .Parameters.Add(New OracleParameter("DataExtValue", dataExtRetObj.DataExtValue))
                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", dataExtRetObj.PARENT_IDKEY))
                    .Parameters.Add(New OracleParameter("SeqNum", seqNum))
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
                seqNum += 1
            Next

        Catch ex As Exception
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message & ". DataExtDefPopulateOracle", gMyName, False)
            NewError("ModuleDLL", "DataExtDefPopulateOracle", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Builds a query request for one table from the date settings in gTask, sends it through a new
    ''' XMLBLDR, and hands any non-empty reply in gResponse to GetRecordCountAttributes. gTable is
    ''' set as a side effect and stays set after the call.
    ''' </summary>
    Public Sub GetRecordCount(_tableName As String, _tableNameEnum As qbTableName)
        Try
            ' When gCancel is set the routine returns before building any request, leaving
            ' gResponse and gResponseQBError with whatever an earlier call put there.
            If gCancel Then
                Exit Sub
            End If
            'get the record count from QuickBooks
            Dim _reportDateName As String
            _reportDateName = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataOnly", "Start", "")
            ' 2147483647 is Integer.MaxValue, so the request sets no practical limit on how many
            ' matches come back.
            gXmlBuilder.CreateElement("MaxReturned", "2147483647")
            ' Transaction tables get a date filter only when the task's macro is not All; with All
            ' the request carries no date limit at all.
            If gTable.IsTxn Then
                If gTask.DateMacro <> qbDateMacro.All Then
                    ' Transaction takes a different date name from the other transaction
                    ' tables.
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then
                        _reportDateName = "Transaction"
                    Else
                        _reportDateName = "Txn"
                    End If
                    ' Custom selects the explicit FromDate/ToDate range. Any other macro is sent by
                    ' itself with empty dates.
                    If gTask.DateMacro = qbDateMacro.Custom Then
                        gXmlBuilder.AddDateFilter(_reportDateName, gTask.FromDate, gTask.ToDate, qbDateMacro.Custom)
                    Else
                        gXmlBuilder.AddDateFilter(_reportDateName, "", "", gTask.DateMacro)
                    End If
                End If
            Else
                ' The six tables named here are sent with neither ActiveStatus nor any date
                ' element. Every other list table gets ActiveStatus set to All.
                If gTable.TableNameEnumValue <> qbTableName.ARRefundCreditCard And
               gTable.TableNameEnumValue <> qbTableName.BillPaymentCheckGroup And
               gTable.TableNameEnumValue <> qbTableName.AccountTaxLineInfo And
               gTable.TableNameEnumValue <> qbTableName.PriceLevelPerItem And
               gTable.TableNameEnumValue <> qbTableName.ReceivePayment And
               gTable.TableNameEnumValue <> qbTableName.TemplatePerCOGSAccount Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")
                    ' TimeTracking keeps ActiveStatus but never receives modified-date limits in
                    ' this routine.
                    If gTable.TableNameEnumValue <> qbTableName.TimeTracking Then
                        ' List tables honour only explicit dates. A date macro other than Custom
                        ' adds no filter here.
                        If gTask.DateMacro = qbDateMacro.Custom Then
                            ' Both the empty string and the minimum-date text "0001-01-01
                            ' 00:00:00" count as no bound, so a Custom task with only FromDate set
                            ' sends a lower limit and no upper one.
                            If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01 00:00:00" Then
                                gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                            End If
                            If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01 00:00:00" Then
                                gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                            End If
                        End If
                    End If
                End If
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            ' NewSendRequest returns the reply text; an empty string is taken as no usable reply,
            ' and the parse is skipped.
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then
                GetRecordCountAttributes(_tableName)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message & ". GetRecordCount", gMyName, False)
            NewError(_tableName, "GetRecordCount", ex.Message, "")
            ' The message goes to gResponseQBError and gResponse is emptied, so a caller can tell
            ' a failed request from a cancelled one, which changes neither value.
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub
    ''' <summary>
    ''' Same request shape as GetRecordCount, but limited to records changed between gLatestDatetime
    ''' and the current time, and only when gLatestDatetimeFound is True; otherwise the query
    ''' carries no date limit.
    ''' </summary>
    Public Sub GetRecordCountRefresh(_tableName As String, _tableNameEnum As qbTableName)
        Try
            If gCancel Then
                Exit Sub
            End If
            'get the record count from QuickBooks
            Dim _reportDateName As String
            _reportDateName = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataOnly", "Start", "")
            gXmlBuilder.CreateElement("MaxReturned", "2147483647")
            If gTable.IsTxn Then
                If gLatestDatetimeFound Then
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then
                        _reportDateName = "TransactionModified"
                    Else
                        _reportDateName = "Modified"
                    End If
                    ' gLatestDatetime goes through DateTime.Parse, so its value must read as a
                    ' date under the current culture. The upper bound is DateTime.Now at the
                    ' moment the request is built, so changes made after that fall to the next
                    ' refresh.
                    gXmlBuilder.AddDateFilter(_reportDateName, gXmlBuilder.QBFormatDateTime(DateTime.Parse((GlobalVariable.gLatestDatetime))), gXmlBuilder.QBFormatDateTime(DateTime.Now), qbDateMacro.Custom)
                End If
            Else
                If gTable.TableNameEnumValue <> qbTableName.ARRefundCreditCard And
           gTable.TableNameEnumValue <> qbTableName.BillPaymentCheckGroup And
           gTable.TableNameEnumValue <> qbTableName.AccountTaxLineInfo And
           gTable.TableNameEnumValue <> qbTableName.PriceLevelPerItem And
           gTable.TableNameEnumValue <> qbTableName.ReceivePayment And
           gTable.TableNameEnumValue <> qbTableName.TemplatePerCOGSAccount Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")
                    ' The list path applies the same since-last-time range as modified-date
                    ' elements, and unlike GetRecordCount it does so for TimeTracking as well.
                    If gLatestDatetimeFound Then
                        gXmlBuilder.CreateElement("FromModifiedDate", gXmlBuilder.QBFormatDateTime(GlobalVariable.gLatestDatetime))
                        gXmlBuilder.CreateElement("ToModifiedDate", gXmlBuilder.QBFormatDateTime(DateTime.Now))
                    End If
                End If
            End If

            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then
                GetRecordCountAttributes(_tableName)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message & ". GetRecordCountRefresh", gMyName, False)
            NewError(_tableName, "GetRecordCountRefresh", ex.Message, "")
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub
    ''' <summary>
    ''' Unfiltered variant: it sends no ActiveStatus and no dates, and passes an empty string where
    ''' the other two variants pass "Start". The reply is parsed by
    ''' GetRecordCountAttributesFullPopulateTables instead.
    ''' </summary>
    Public Sub GetRecordCountFullPopulateTables(_tableName As String, _tableNameEnum As qbTableName)
        Try
            If gCancel Then
                Exit Sub
            End If
            'get the record count from QuickBooks
            Dim _reportDateName As String
            _reportDateName = ""

            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataOnly", "", "")

            ' AccountTaxLineInfo is the one table sent without MaxReturned; every other table gets
            ' the Integer.MaxValue limit.
            If _tableNameEnum <> qbTableName.AccountTaxLineInfo Then
                gXmlBuilder.CreateElement("MaxReturned", "2147483647")
            End If

            gXmlBuilder.EndAggregate(_tableName & "QueryRq")

            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then
                GetRecordCountAttributesFullPopulateTables(_tableName)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message & ". GetRecordCountFullPopulateTables", gMyName, False)
            NewError(_tableName, "GetRecordCountFullPopulateTables", ex.Message, "")
            ' Same error contract as the other two variants: the message is kept in
            ' gResponseQBError and gResponse is left empty.
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

End Module
