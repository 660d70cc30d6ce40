' Removes rows from the local database and exchanges XML queries with the accounting service to
' find list entries and transactions that were modified or deleted. The SendRequestToQB_ methods
' build a query through gXmlBuilder and store the raw reply in gResponse. GetAttributes and its
' ListDeleted and TxnDeleted variants then copy the reply's status attributes into gStatusCode,
' gStatusSeverity and gStatusMessage. The Walk methods turn the deleted-record nodes into
' gListDeletedRetList or gTxnDeletedRetList, and because they parse gStatusCode as a number, the
' matching attribute reader must run between sending and walking. The delete helpers reuse
' module-level connection and command objects, report failures through glog and NewError instead
' of throwing, and clear gConnectionOpen when an error message mentions "Connection".
Imports SDKDB10
Imports IxlaTra
Imports System.Data.OleDb

Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Xml
Imports System.IO
Imports Enumerations
Imports Oracle.ManagedDataAccess.Client

Partial Module Module_SDKCore


#Region "delete functions"
    ''' <summary>
    ''' Empties the whole table, since the statement has no WHERE clause. On Oracle only "check" is
    ''' renamed, to "checks"; every other name, including "transaction" and "currency", is used
    ''' unquoted. Passing _LogError as False makes a failure silent: the catch returns before
    ''' logging, before reporting and before touching gConnectionOpen.
    ''' </summary>
    Private Sub DeleteRecordFromDBOracle(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try
            'Oracle
            Dim _tableName As String = ""

            If _tableNameDB = "check" Then
                _tableName = "checks"
            Else
                _tableName = _tableNameDB
            End If

            Dim strSQLDelete As String = "DELETE FROM " + _tableName
            ' commandOracle is a module-level field, so each call replaces the command object it
            ' held before.
            commandOracle = New OracleCommand(strSQLDelete, oConnOracle)

            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = strSQLDelete
                .Parameters.Clear()

            End With

            ' The affected-row count returned here is discarded, so an empty table simply deletes
            ' zero rows without error.
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()

        Catch ex As Exception
            If Not _LogError Then Return
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBOracle", ex.Message, "")

            ' Connection state is inferred from the error text. Any message containing
            ' "Connection" (a case-sensitive match) marks the shared connection as closed for
            ' other code that reads gConnectionOpen.
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' SQL Server counterpart of the table purge. "check", "transaction" and "currency" are wrapped
    ''' in square brackets, so "transaction" gives "DELETE FROM [transaction]", while any other name
    ''' is used as given. The same silent-failure rule applies when _LogError is False.
    ''' </summary>
    Private Sub DeleteRecordFromDBSql(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try
            Dim _tableName As String = ""

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "[" + _tableNameDB + "]"
            Else
                _tableName = _tableNameDB
            End If

            Dim strSQLDelete As String = "DELETE FROM " + _tableName
            commandSQL = New SqlCommand(strSQLDelete, oConnSQL)

            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = strSQLDelete
                .Parameters.Clear()

            End With

            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

        Catch ex As Exception
            If Not _LogError Then Return
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBSql", ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the rows whose TxnID equals _TxnID from one table, picking the dialect-specific
    ''' helper by gDatabaseSchema.DbType. SQL Server and Azure share the bracket-quoting path, and a
    ''' DbType outside these five cases does nothing. The helpers catch their own exceptions, so
    ''' this catch mainly sees failures in the dispatch itself, for example when gDatabaseSchema is
    ''' Nothing.
    ''' </summary>
    Public Sub DeleteHeaderRecordFromDB(_tableNameDB As String, _TxnID As String)
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    DeleteHeaderRecordFromDBAccess(_tableNameDB, _TxnID)

                Case DatabaseType.SQLServer
                    DeleteHeaderRecordFromDBSql(_tableNameDB, _TxnID)

                Case DatabaseType.Azure
                    DeleteHeaderRecordFromDBSql(_tableNameDB, _TxnID)

                Case DatabaseType.MySQL
                    DeleteHeaderRecordFromDBMySql(_tableNameDB, _TxnID)

                Case DatabaseType.Oracle
                    DeleteHeaderRecordFromDBOracle(_tableNameDB, _TxnID)

            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDB", ex.Message, "")
        End Try
    End Sub
    Private Sub DeleteHeaderRecordFromDBAccess(_tableNameDB As String, _TxnID As String)
        Try
            Dim _tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "[" + _tableNameDB + "]"
            Else
                _tableName = _tableNameDB
            End If
            Dim strSQLDelete As String = "DELETE FROM " + _tableName + " WHERE TxnID=@TxnID"
            commandAccess = New OleDbCommand(strSQLDelete, oConnAccess)

            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                ' array of parameters 
                .CommandText = strSQLDelete
                .Parameters.Clear()
                ' OleDb binds text-command parameters by position, not by name. This single value
                ' fills the only placeholder whatever its "@TxnID" label says, and adding more
                ' placeholders would make their order matter.
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

        Catch ex As Exception
            ' On Access, a failure is written to the log, passed to NewError and may clear the
            ' connection flag.
            glog.LogEntry(gError, ex.Message + ". Method: DeleteHeaderRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteHeaderRecordFromDBAccess", ex.Message, "")
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' MySQL quotes the same three names with backticks, so "transaction" becomes `transaction`;
    ''' other names pass through unchanged.
    ''' </summary>
    Private Sub DeleteHeaderRecordFromDBMySql(_tableNameDB As String, _TxnID As String)
        Try
            Dim _tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "`" + _tableNameDB + "`"
            Else
                _tableName = _tableNameDB
            End If

            Dim strSQLInsert As String = "DELETE FROM " + _tableName + " WHERE TxnID=@TxnID"
            commandMySQL = New MySqlCommand(strSQLInsert, oConnMySQL)

            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                ' array of parameters 
                .CommandText = strSQLInsert
                .Parameters.Clear()
                ' TxnID is sent as a parameter value rather than spliced into the SQL text, so the
                ' ID needs no quoting here.
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBMySql", ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Oracle uses a colon placeholder and maps only "check" to the table "checks", giving "DELETE
    ''' FROM checks WHERE TxnID=:TxnID". Other names go through unchanged.
    ''' </summary>
    Private Sub DeleteHeaderRecordFromDBOracle(_tableNameDB As String, _TxnID As String)
        Try
            'Oracle
            Dim _tableName As String = ""

            If _tableNameDB = "check" Then
                _tableName = "checks"
            Else
                _tableName = _tableNameDB
            End If

            Dim strSQLDelete As String = "DELETE FROM " + _tableName + " WHERE TxnID=:TxnID"
            commandOracle = New OracleCommand(strSQLDelete, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                ' array of parameters 
                .CommandText = strSQLDelete
                .Parameters.Clear()
                ' The parameter is named without the colon. With a single placeholder, it binds
                ' the same value whether the provider matches by name or by position.
                .Parameters.Add(New OracleParameter("TxnID", _TxnID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBOracle", ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Shared by SQL Server and Azure. The brackets make names such as "check" and "transaction"
    ''' read as identifiers, so "check" with ID 12-345 deletes from [check] where TxnID is '12-345'.
    ''' </summary>
    Private Sub DeleteHeaderRecordFromDBSql(_tableNameDB As String, _TxnID As String)
        Try
            Dim _tableName As String = ""

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _tableName = "[" + _tableNameDB + "]"
            Else
                _tableName = _tableNameDB
            End If
            Dim strSQLDelete As String = "DELETE FROM " + _tableName + " WHERE TxnID=@TxnID"
            commandSQL = New SqlCommand(strSQLDelete, oConnSQL)

            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                ' array of parameters 
                .CommandText = strSQLDelete
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnID", _TxnID)
            End With

            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: DeleteRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDBSql", ex.Message, "")

            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Reads the status of the &lt;table&gt;QueryRs element in gResponse into the three gStatus
    ''' fields; for example, _tableNameQB "Invoice" looks for "InvoiceQueryRs". Each error path ends
    ''' with gStatusCode set to "-1", which the walk methods later treat as a reason to stop.
    ''' </summary>
    Public Sub GetAttributes(ByVal _tableNameQB As String)
        Try

            ' This text only adds a log entry showing the outgoing gRequest, and processing
            ' continues. If the reply is not well-formed XML, LoadXml below throws and the catch
            ' records the failure.
            If gResponse.Contains("Data at the root level") Then
                glog.LogEntry(gError, "Data at the root level. SendToQB - Request: " + gRequest, gMyName, False)
            End If

            ' A parser-error reply is detected by its message text before LoadXml runs. The values
            ' left behind are gStatusCode "-1", severity "Error" and the fixed message.
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing " + _tableNameQB + " attributes. " + gResponse + ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributes", gResponse, "")
                Exit Sub
            End If

            Dim xmldoc As New XmlDocument
            xmldoc.LoadXml(gResponse)
            Dim qbNodeList As Xml.XmlNodeList

            If xmldoc.GetElementsByTagName(_tableNameQB + "QueryRs") IsNot Nothing Then
                qbNodeList = xmldoc.GetElementsByTagName(_tableNameQB + "QueryRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            ' Only a single matching response is read. With zero or several matches, the status
            ' fields keep whatever the previous request left in them. A missing statusCode,
            ' statusSeverity or statusMessage attribute makes GetNamedItem return Nothing, and
            ' reading .Value then throws into the catch.
            If qbNodeList.Count = 1 Then
                ' gResponseNode is shared module state and is reassigned again by the walk
                ' methods.
                gResponseNode = qbNodeList.Item(0)
                Dim qbAttributes As XmlAttributeCollection = gResponseNode.Attributes
                gStatusCode = qbAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = qbAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = qbAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            If gResponse.Contains("Data at the root level") Then
                glog.LogEntry(gError, "Data at the root level. SendToQB - Request: " + gRequest, gMyName, False)
            End If
            glog.LogEntry(gError, "Error Parsing " + _tableNameQB + " attributes. " + ex.Message + ". GetAttributes", gMyName, False)
            NewError("ModuleDLL", "GetAttributes", ex.Message, "")
            ' The exception text replaces the status message, so callers see why parsing failed.
            gStatusMessage = ex.Message
            gStatusCode = "-1"
        End Try
    End Sub
    ''' <summary>
    ''' Same status extraction as GetAttributes, but fixed to the ListDeletedQueryRs element and
    ''' without the extra root-level log entry. It must run before WalkListDeletedRetQueryRs, which
    ''' exits when gStatusCode is negative.
    ''' </summary>
    Public Sub GetAttributesListDeleted()
        Try

            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing ListDeleted attributes. " + gResponse + ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesListDeleted", gResponse, "")
                Exit Sub
            End If

            Dim xmldoc As New XmlDocument
            xmldoc.LoadXml(gResponse)
            Dim qbNodeList As Xml.XmlNodeList

            If xmldoc.GetElementsByTagName("ListDeletedQueryRs") IsNot Nothing Then
                qbNodeList = xmldoc.GetElementsByTagName("ListDeletedQueryRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            If qbNodeList.Count = 1 Then
                gResponseNode = qbNodeList.Item(0)
                Dim qbAttributes As XmlAttributeCollection = gResponseNode.Attributes
                gStatusCode = qbAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = qbAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = qbAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing attributes ListDeletedQueryRs. " + ex.Message + ". GetAttributesListDeleted", gMyName, False)
            NewError("ModuleDLL", "GetAttributesListDeleted", ex.Message, "")
            gStatusMessage = ex.Message
            gStatusCode = "-1"
        End Try
    End Sub
    ''' <summary>
    ''' TxnDeletedQueryRs counterpart of GetAttributesListDeleted, feeding WalkTxnDeletedRetQueryRs
    ''' in the same way.
    ''' </summary>
    Public Sub GetAttributesTxnDeleted()
        Try

            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing TxnDeleted attributes. " + gResponse + ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesTxnDeleted", gResponse, "")
                Exit Sub
            End If

            Dim xmldoc As New XmlDocument
            xmldoc.LoadXml(gResponse)
            Dim qbNodeList As Xml.XmlNodeList

            If xmldoc.GetElementsByTagName("TxnDeletedQueryRs") IsNot Nothing Then
                qbNodeList = xmldoc.GetElementsByTagName("TxnDeletedQueryRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            If qbNodeList.Count = 1 Then
                gResponseNode = qbNodeList.Item(0)
                Dim qbAttributes As XmlAttributeCollection = gResponseNode.Attributes
                gStatusCode = qbAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = qbAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = qbAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing attributes TxnDeletedQueryRs. " + ex.Message + ". GetAttributesTxnDeleted", gMyName, False)
            NewError("ModuleDLL", "GetAttributesTxnDeleted", ex.Message, "")
            gStatusMessage = ex.Message
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds gListDeletedRetList from gResponse. The list is replaced before parsing, so a reply
    ''' with a negative status or no response element leaves it empty instead of holding earlier
    ''' entries. Int32.Parse throws on a non-numeric gStatusCode, which the catch logs; for example,
    ''' "0" proceeds while "-1" exits.
    ''' </summary>
    Public Sub WalkListDeletedRetQueryRs()
        Try

            gListDeletedRetList = New List(Of ListDeletedRet)
            Dim xmldoc As New XmlDocument
            xmldoc.LoadXml(gResponse)
            Dim qbNodeList As Xml.XmlNodeList = xmldoc.GetElementsByTagName("ListDeletedQueryRs")

            ' With no ListDeletedQueryRs element, nothing is added and the list stays empty.
            If qbNodeList.Count > 0 Then
                gResponseNode = qbNodeList.Item(0)

                If Int32.Parse(gStatusCode) < 0 Then
                    Exit Sub
                Else
                    ' An XPath that starts with "//" searches the whole document, not just the
                    ' part under gResponseNode, so ListDeletedRet nodes anywhere in the reply are
                    ' collected.
                    Dim qbNodeReturnList As XmlNodeList = gResponseNode.SelectNodes("//ListDeletedRet") 'start at response node and get all the deleted records
                    For i As Integer = 0 To qbNodeReturnList.Count - 1 Step 1 ' Loop through the nodes
                        Dim qbNodeRetNode As XmlNode = qbNodeReturnList.Item(i) ' This node contains the deleted record information
                        WalkListDeletedRet(qbNodeRetNode, gListDeletedRetList)
                    Next i
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ListDeletedRet Table." + ex.Message + ". WalkListDeletedRetQueryRs", gMyName, False)
            NewError("ListDeletedRet", "WalkListDeletedRetQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the child elements of one ListDeletedRet node into a new ListDeletedRet object and
    ''' appends it to the caller's list in place. Each field is set only when its element exists, so
    ''' absent elements keep the object's defaults, and every value is taken as InnerText.
    ''' </summary>
    Private Sub WalkListDeletedRet(_ListDeletedRet As XmlNode, ByRef _ListDeletedRetList As List(Of ListDeletedRet))
        Try
            If _ListDeletedRet Is Nothing Then
                Exit Sub
            End If
            Dim _newListDeletedRet As New ListDeletedRet

            With _newListDeletedRet
                If Not _ListDeletedRet.SelectSingleNode("./ListDelType") Is Nothing Then .ListDelType = _ListDeletedRet.SelectSingleNode("./ListDelType").InnerText
                If Not _ListDeletedRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = _ListDeletedRet.SelectSingleNode("./ListID").InnerText

                If Not _ListDeletedRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = _ListDeletedRet.SelectSingleNode("./TimeCreated").InnerText
                If Not _ListDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then .TimeDeleted = _ListDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _ListDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then .TimeDeleted = _ListDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _ListDeletedRet.SelectSingleNode("./FullName") Is Nothing Then .FullName = _ListDeletedRet.SelectSingleNode("./FullName").InnerText

            End With
            ' An exception while reading one node is logged and that node is skipped; the caller's
            ' loop carries on with the next one.
            _ListDeletedRetList.Add(_newListDeletedRet)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". WalkListDeletedRet", gAppName, False)
            NewError("ListDeletedRet", "WalkListDeletedRet", ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Transaction counterpart of WalkListDeletedRetQueryRs. It resets gTxnDeletedRetList, checks
    ''' the gStatusCode set by GetAttributesTxnDeleted, and adds one entry for each TxnDeletedRet
    ''' node anywhere in gResponse.
    ''' </summary>
    Public Sub WalkTxnDeletedRetQueryRs()
        Try

            gTxnDeletedRetList = New List(Of TxnDeletedRet)
            Dim xmldoc As New XmlDocument
            xmldoc.LoadXml(gResponse)
            Dim qbNodeList As Xml.XmlNodeList = xmldoc.GetElementsByTagName("TxnDeletedQueryRs")

            If qbNodeList.Count > 0 Then
                gResponseNode = qbNodeList.Item(0)

                If Int32.Parse(gStatusCode) < 0 Then
                    Exit Sub
                Else
                    Dim qbNodeReturnList As XmlNodeList = gResponseNode.SelectNodes("//TxnDeletedRet") 'start at response node and get all the transactions
                    For i As Integer = 0 To qbNodeReturnList.Count - 1 Step 1 ' Loop through the nodes
                        Dim qbNodeRetNode As XmlNode = qbNodeReturnList.Item(i) ' This node contains the transaction information
                        WalkTxnDeletedRet(qbNodeRetNode, gTxnDeletedRetList)
                    Next i
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing TxnDeletedRet Table." + ex.Message + ". WalkTxnDeletedRetQueryRs", gMyName, False)
            NewError("TxnDeletedRet", "WalkTxnDeletedRetQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Fills TxnDelType, TxnID, TimeCreated, TimeDeleted and RefNumber from the node's children
    ''' when they are present, leaving missing ones at their defaults. A node that fails to read is
    ''' logged and skipped.
    ''' </summary>
    Private Sub WalkTxnDeletedRet(_TxnDeletedRet As XmlNode, ByRef _TxnDeletedRetList As List(Of TxnDeletedRet))
        Try
            If _TxnDeletedRet Is Nothing Then
                Exit Sub
            End If
            Dim _newTxnDeletedRet As New TxnDeletedRet

            With _newTxnDeletedRet
                If Not _TxnDeletedRet.SelectSingleNode("./TxnDelType") Is Nothing Then .TxnDelType = _TxnDeletedRet.SelectSingleNode("./TxnDelType").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = _TxnDeletedRet.SelectSingleNode("./TxnID").InnerText

                If Not _TxnDeletedRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = _TxnDeletedRet.SelectSingleNode("./TimeCreated").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then .TimeDeleted = _TxnDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./TimeDeleted") Is Nothing Then .TimeDeleted = _TxnDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                If Not _TxnDeletedRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = _TxnDeletedRet.SelectSingleNode("./RefNumber").InnerText

            End With
            _TxnDeletedRetList.Add(_newTxnDeletedRet)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". WalkListDeletedRet", gAppName, False)
            NewError("ListDeletedRet", "WalkListDeletedRet", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds and sends a &lt;table&gt;QueryRq for records changed since
    ''' GlobalVariable.gLatestDatetime, storing the raw reply in gResponse for GetAttributes and the
    ''' walkers. The table flags come from gTable, found in gTableList by the enum value converted
    ''' with CStr, and gTable stays set after the call.
    ''' </summary>
    Public Sub SendRequestToQB_RefreshOperation(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim _FromModifiedDate As String = ""
            ' If no table matches, gTable.IsTxn below throws; the catch logs the error and no
            ' request is sent.
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(_tableNameEnum))
            ''Create the message set request object to hold our request
            gXmlBuilder = New XMLBLDR
            ' Each request gets a fresh, cleared builder, so elements from an earlier request
            ' cannot leak in. Everything up to EndAggregate is nested inside the QueryRq
            ' aggregate.
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName + "QueryRq", "", "", "")
            If gTable.IsTxn Then
                ' The Transaction table filters on TransactionModified, while other transaction
                ' tables use Modified. Both take their window from gLatestDatetime, parsed with
                ' Date.Parse, up to the current time, so an unparsable value throws into the
                ' catch.
                If gTable.TableNameEnumValue = qbTableName.Transaction Then

                    gXmlBuilder.AddDateFilter("TransactionModified", gXmlBuilder.QBFormatDateTime(Date.Parse(GlobalVariable.gLatestDatetime)), gXmlBuilder.QBFormatDateTime(Date.Now), qbDateMacro.Custom)

                Else
                    gXmlBuilder.AddDateFilter("Modified", gXmlBuilder.QBFormatDateTime(Date.Parse(GlobalVariable.gLatestDatetime)), gXmlBuilder.QBFormatDateTime(Date.Now), qbDateMacro.Custom)
                End If

                ' Line items and linked transactions are requested only when the global switch is
                ' on and the table declares them.
                If gIncludeItemsAndLinkedTxns Then
                    If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                    If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
                End If

            Else
                ' These eight list tables get no ActiveStatus and no modified-date window, so
                ' their query carries neither filter.
                If gTable.TableNameEnumValue <> qbTableName.ST_ClassRef _
                    And gTable.TableNameEnumValue <> qbTableName.ST_CustomerMsgRef _
                    And gTable.TableNameEnumValue <> qbTableName.ST_EmployeeRet _
                    And gTable.TableNameEnumValue <> qbTableName.ST_OtherName _
                    And gTable.TableNameEnumValue <> qbTableName.ST_PriceLevel _
                    And gTable.TableNameEnumValue <> qbTableName.ST_SalesRepRef _
                    And gTable.TableNameEnumValue <> qbTableName.ST_OtherNameRet _
                    And gTable.TableNameEnumValue <> qbTableName.ST_UnitOfMeasureSetRet _
                    Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    ' Without a last-run time, the lower bound is omitted and only the upper bound
                    ' at now is sent.
                    If GlobalVariable.gLatestDatetime <> Nothing Then
                        gXmlBuilder.CreateElement("FromModifiedDate", gXmlBuilder.QBFormatDateTime(GlobalVariable.gLatestDatetime))
                    End If
                    gXmlBuilder.CreateElement("ToModifiedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
                End If
            End If

            ' Tables flagged HasDataExts get OwnerID "0" inside the query.
            If gTable.HasDataExts Then
                gXmlBuilder.CreateElement("OwnerID", "0")
                'NO DATA EXTENSIONS AT THE MOMENT
            End If
            ' For customers, the reply is narrowed to ListID, FullName and Name.
            If gTable.TableNameEnumValue = qbTableName.ST_Customer Then
                With gXmlBuilder
                    .CreateElement("IncludeRetElement", "ListID")
                    .CreateElement("IncludeRetElement", "FullName")
                    .CreateElement("IncludeRetElement", "Name")
                End With
            End If

            gXmlBuilder.EndAggregate(_tableName + "QueryRq")
            ' The return value of NewSendRequest replaces gResponse. If anything above throws,
            ' gResponse still holds the previous reply, which later parsing would read.
            gResponse = gXmlBuilder.NewSendRequest()

        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " + _tableName + ex.Message + ". SendRequestToQB_RefreshOperation", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_RefreshOperation", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Asks for list entries of type _tableName deleted between gLatestDatetime and now; for
    ''' example, "Customer" becomes ListDelType Customer inside a DeletedDateRangeFilter. The reply
    ''' in gResponse is then read by GetAttributesListDeleted and WalkListDeletedRetQueryRs.
    ''' </summary>
    Public Sub SendRequestToQB_ListDeletedQuery(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim _FromModifiedDate As String = ""
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("ListDeletedQueryRq", "", "", "")
            gXmlBuilder.CreateElement("ListDelType", _tableName)

            ' The nested filter must be closed before the outer ListDeletedQueryRq, matching the
            ' order in which they were opened.
            gXmlBuilder.OpenAggregateOnly("DeletedDateRangeFilter", "", "", "")
            gXmlBuilder.CreateElement("FromDeletedDate", gXmlBuilder.QBFormatDateTime(GlobalVariable.gLatestDatetime))
            gXmlBuilder.CreateElement("ToDeletedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
            gXmlBuilder.EndAggregate("DeletedDateRangeFilter")
            gXmlBuilder.EndAggregate("ListDeletedQueryRq")
            gResponse = gXmlBuilder.NewSendRequest()

        Catch ex As Exception
            glog.LogEntry(gError, "SendRequestToQB_ListDeletedQuery. Table: " + _tableName + ex.Message + ". SendRequestToQB_ListDeletedQuery", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_ListDeletedQuery", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Transaction version of the deleted query. TxnDelType takes _tableName, the same deleted-date
    ''' window is applied, and the reply feeds GetAttributesTxnDeleted and WalkTxnDeletedRetQueryRs.
    ''' </summary>
    Public Sub SendRequestToQB_TxnDeletedQuery(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            Dim _FromModifiedDate As String = ""
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("TxnDeletedQueryRq", "", "", "")
            gXmlBuilder.CreateElement("TxnDelType", _tableName)

            ' FromDeletedDate passes gLatestDatetime to QBFormatDateTime without Date.Parse,
            ' unlike the modified-date filter in the refresh request.
            gXmlBuilder.OpenAggregateOnly("DeletedDateRangeFilter", "", "", "")
            gXmlBuilder.CreateElement("FromDeletedDate", gXmlBuilder.QBFormatDateTime(GlobalVariable.gLatestDatetime))
            gXmlBuilder.CreateElement("ToDeletedDate", gXmlBuilder.QBFormatDateTime(Date.Now))
            gXmlBuilder.EndAggregate("DeletedDateRangeFilter")
            gXmlBuilder.EndAggregate("TxnDeletedQueryRq")
            gResponse = gXmlBuilder.NewSendRequest()

        Catch ex As Exception
            glog.LogEntry(gError, "SendRequestToQB_TxnDeletedQuery. Table: " + _tableName + ex.Message + ". SendRequestToQB_TxnDeletedQuery", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_TxnDeletedQuery", ex.Message, "")
        End Try
    End Sub

End Module
