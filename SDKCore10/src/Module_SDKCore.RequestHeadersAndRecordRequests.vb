' Builds XML query, add, modify and delete requests on the shared gXmlBuilder, sends the queries
' through NewSendRequest, and leaves the raw reply in gResponse for callers and parsers. An
' iterated read starts with GetRecordAndDataStart or its Refresh twin and _startData True. Each
' continuation call passes False with the gIteratorID that GetRecordCountAttributes read from the
' previous reply, and it returns without sending once gIteratorRemainingCount parses as zero or
' less. The single-shot senders fetch records by ListID, TxnID, an arbitrary tag or a
' modified-date window, and they do not parse the reply. The Add, Mod and Del header methods start
' a fresh builder and open two nested aggregates, which the matching footer closes after the
' record fields are written. Every method reads or writes module-level globals such as gTable,
' gTask, gResponse and the status fields, so calls overwrite each other's results and must not
' overlap.
Imports SDKDB10
Imports IxlaTra
Imports System.Xml
Imports System.Data.Odbc

Partial Module Module_SDKCore

#Region " Database Methods "

#End Region

    ''' <summary>
    ''' Sends one page of an iterated query for a table and parses the reply's status and iterator
    ''' attributes into the globals. Txn tables are filtered by the task's transaction-date macro;
    ''' most list tables are filtered by modified dates only when the macro is Custom.
    ''' </summary>
    Public Sub GetRecordAndDataStart(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName, ByVal _startData As Boolean, Optional ByVal _IteratorID As String = "")
        Try
            ' A cancelled run sends nothing and leaves gResponse and the status globals as the
            ' previous call left them.
            If gCancel Then Return
            Dim recordsPerQuery As Integer = gTask.AmountRecordsPerQuery
            Dim dateFilterName As String
            ' Continuation guard: if gIteratorRemainingCount is "0" or "-3", no request is sent;
            ' "150" continues. A value that does not parse, such as "", does not stop the call, so
            ' the request is still sent.
            If Not _startData Then
                Dim remainingCount As Integer = 0
                If Integer.TryParse(gIteratorRemainingCount, remainingCount) Then
                    If Not remainingCount > 0 Then Return
                End If
            End If
            dateFilterName = ""
            ' The table list is keyed by the enum's numeric value as a string, so the enum is
            ' converted to Integer first and then to String.
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            ' A new builder per call drops any request text left over from earlier calls before
            ' this query is written.
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            If _startData Then
                ' The first page opens the iterator with "Start" and no iterator ID. Later pages
                ' pass "Continue" and the ID returned by the previous reply.
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Start", "")
            Else
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Continue", _IteratorID)
            End If
            ' Page size comes from the task. The reply's iteratorRemainingCount then tells how
            ' many records are still left after this page.
            gXmlBuilder.CreateElement("MaxReturned", CStr(recordsPerQuery))
            If gTable.IsTxn Then
                ' The All macro adds no date filter, so every transaction is requested.
                If Not gTask.DateMacro = Enumerations.qbDateMacro.All Then
                    ' The Transaction table takes its own filter name; every other Txn table uses
                    ' the generic "Txn" one.
                    If gTable.TableNameEnumValue = Enumerations.qbTableName.Transaction Then
                        dateFilterName = "Transaction"
                    Else
                        dateFilterName = "Txn"
                    End If
                    ' Only the Custom macro passes the task's own FromDate and ToDate. Other
                    ' macros pass empty dates and let the macro define the range.
                    If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                        gXmlBuilder.AddDateFilter(dateFilterName, gTask.FromDate, gTask.ToDate, Enumerations.qbDateMacro.Custom)
                    Else
                        gXmlBuilder.AddDateFilter(dateFilterName, "", "", gTask.DateMacro)
                    End If
                End If
                If gIncludeItemsAndLinkedTxns Then
                    If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                    If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
                End If
            ElseIf Not gTable.TableNameEnumValue = Enumerations.qbTableName.Company And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Host And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Preferences And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Template And Not gTable.TableNameEnumValue = Enumerations.qbTableName.CustomFieldDefinitions And Not gTable.TableNameEnumValue = Enumerations.qbTableName.BillingRate Then
                ' List tables reach this branch unless they are one of the six excluded tables,
                ' which get neither ActiveStatus nor date elements. ActiveStatus All asks for
                ' inactive records as well as active ones.
                gXmlBuilder.CreateElement("ActiveStatus", "All")
                ' Currency gets ActiveStatus but never a modified-date range in this method.
                If Not gTable.TableNameEnumValue = Enumerations.qbTableName.Currency Then
                    If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                        ' Each bound is written only when it is non-empty and not the
                        ' DateTime.MinValue text "0001-01-01 00:00:00". For example, FromDate
                        ' "0001-01-01 00:00:00" with ToDate "2020-05-01" sends only
                        ' ToModifiedDate, which leaves the range open at the start.
                        If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                        If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                    End If
                End If
            End If
            ' Tables with data extensions ask for OwnerID 0 alongside the record.
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            ' Item queries are cut down to three return elements, so Item rows from this method
            ' carry only ListID, FullName and Name.
            If gTable.TableNameEnumValue = Enumerations.qbTableName.Item Then
                With gXmlBuilder
                    .CreateElement("IncludeRetElement", "ListID")
                    .CreateElement("IncludeRetElement", "FullName")
                    .CreateElement("IncludeRetElement", "Name")
                End With
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            ' An empty reply skips parsing, so the status and iterator globals keep their values
            ' from the previous page.
            gResponse = gXmlBuilder.NewSendRequest()
            If gResponse <> "" Then GetRecordCountAttributes(_tableName)
        Catch ex As Exception
            ' A thread abort or a cancel during the request returns silently, leaving gResponse
            ' unchanged rather than cleared.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message & ". GetRecordAndDataStart", gMyName, False)
            NewError(_tableName, "GetRecordAndDataStart", ex.Message, "")
            ' Other failures are logged and recorded, and gResponse is emptied so callers see no
            ' data for this page.
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as GetRecordAndDataStart, with two differences. Txn tables are filtered with the
    ''' modified-date filter names instead of the transaction-date ones. Currency is not exempt from
    ''' the Custom modified-date range.
    ''' </summary>
    Public Sub GetRecordAndDataStartRefresh(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName, ByVal _startData As Boolean, Optional ByVal _IteratorID As String = "")
        Try
            If gCancel Then Return
            Dim dateFilterName As String
            If Not _startData Then
                Dim remainingCount As Integer = 0
                If Integer.TryParse(gIteratorRemainingCount, remainingCount) Then
                    ' Same guard as the non-refresh version: a non-positive parsed count stops the
                    ' call, and an unparsable count lets the request go out.
                    If Not remainingCount > 0 Then Return
                End If
            End If
            dateFilterName = ""
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            If _startData Then
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Start", "")
            Else
                gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "MetaDataAndResponseData", "Continue", _IteratorID)
            End If
            gXmlBuilder.CreateElement("MaxReturned", CStr(gTask.AmountRecordsPerQuery))
            If gTable.IsTxn Then
                If Not gTask.DateMacro = Enumerations.qbDateMacro.All Then
                    If gTable.TableNameEnumValue = Enumerations.qbTableName.Transaction Then
                        ' "TransactionModified" and "Modified" are passed to AddDateFilter in
                        ' place of "Transaction" and "Txn", so the range applies to modification
                        ' dates.
                        dateFilterName = "TransactionModified"
                    Else
                        dateFilterName = "Modified"
                    End If
                    If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                        gXmlBuilder.AddDateFilter(dateFilterName, gTask.FromDate, gTask.ToDate, Enumerations.qbDateMacro.Custom)
                    Else
                        gXmlBuilder.AddDateFilter(dateFilterName, "", "", gTask.DateMacro)
                    End If
                End If
                If gIncludeItemsAndLinkedTxns Then
                    If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                    If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
                End If
            ElseIf Not gTable.TableNameEnumValue = Enumerations.qbTableName.Company And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Host And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Preferences And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Template And Not gTable.TableNameEnumValue = Enumerations.qbTableName.CustomFieldDefinitions And Not gTable.TableNameEnumValue = Enumerations.qbTableName.BillingRate Then
                gXmlBuilder.CreateElement("ActiveStatus", "All")
                ' Unlike GetRecordAndDataStart, there is no Currency check here, so Currency also
                ' gets FromModifiedDate and ToModifiedDate under a Custom macro.
                If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                    If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                    If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                End If
            End If
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            If gTable.TableNameEnumValue = Enumerations.qbTableName.Item Then
                With gXmlBuilder
                    .CreateElement("IncludeRetElement", "ListID")
                    .CreateElement("IncludeRetElement", "FullName")
                    .CreateElement("IncludeRetElement", "Name")
                End With
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
            ' A non-empty reply is parsed by GetRecordCountAttributes, which sets the iterator ID
            ' and remaining count for the next page.
            If gResponse <> "" Then GetRecordCountAttributes(_tableName)
        Catch ex As Exception
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "Error getting record count from QuickBooks request. Table: " & _tableName & ex.Message & ". GetRecordAndDataStartRefresh", gMyName, False)
            NewError(_tableName, "GetRecordAndDataStartRefresh", ex.Message, "")
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Parses gResponse and copies the status and iterator attributes of the single QueryRs element
    ''' into the globals. Any parse failure sets gStatusCode to "-1".
    ''' </summary>
    Public Sub GetRecordCountAttributes(ByVal _tableNameQB As String)
        Try
            Dim responseDoc As New XmlDocument()
            ' Malformed or empty XML makes LoadXml throw, which is handled by the catch below.
            responseDoc.LoadXml(gResponse)
            Dim queryNodes As XmlNodeList
            If responseDoc.GetElementsByTagName(_tableNameQB & "QueryRs") IsNot Nothing Then
                queryNodes = responseDoc.GetElementsByTagName(_tableNameQB & "QueryRs")
            Else
                gStatusCode = "-1"
                Return
            End If
            ' When zero or several QueryRs elements are found, nothing is updated and every status
            ' global keeps its earlier value.
            If queryNodes.Count = 1 Then
                gResponseNode = queryNodes.Item(0)
                Dim attributes As XmlAttributeCollection = gResponseNode.Attributes
                ' More than five attributes means the reply includes the iterator attributes, so
                ' all six named values are read.
                If attributes.Count > 5 Then
                    ' If any one of these six attributes is missing, GetNamedItem returns Nothing
                    ' and reading Value throws. The catch then sets gStatusCode to "-1", possibly
                    ' after some globals were already updated.
                    gStatusCode = attributes.GetNamedItem("statusCode").Value
                    gStatusSeverity = attributes.GetNamedItem("statusSeverity").Value
                    gStatusMessage = attributes.GetNamedItem("statusMessage").Value
                    gRetCount = attributes.GetNamedItem("retCount").Value
                    gIteratorRemainingCount = attributes.GetNamedItem("iteratorRemainingCount").Value
                    gIteratorID = attributes.GetNamedItem("iteratorID").Value
                Else
                    ' With five or fewer attributes the iterator ID is cleared, while
                    ' gIteratorRemainingCount and the status fields are left as they were.
                    gIteratorID = ""
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & _tableNameQB & " attributes. " & ex.Message & ". GetRecordCountAttributes", gMyName, False)
            NewError("ModuleDLL", "GetRecordCountAttributes", ex.Message, "")
            ' "-1" marks a parse failure for callers that check gStatusCode.
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Variant for replies without iterator attributes. It reads only statusCode, statusSeverity,
    ''' statusMessage and retCount, and it needs more than three attributes to do so.
    ''' </summary>
    Public Sub GetRecordCountAttributesFullPopulateTables(ByVal _tableNameQB As String)
        Try
            Dim responseDoc As New XmlDocument()
            responseDoc.LoadXml(gResponse)
            Dim queryNodes As XmlNodeList
            If responseDoc.GetElementsByTagName(_tableNameQB & "QueryRs") IsNot Nothing Then
                queryNodes = responseDoc.GetElementsByTagName(_tableNameQB & "QueryRs")
            Else
                gStatusCode = "-1"
                Return
            End If
            If queryNodes.Count = 1 Then
                gResponseNode = queryNodes.Item(0)
                Dim attributes As XmlAttributeCollection = gResponseNode.Attributes
                ' Four or more attributes are enough here, because iteratorRemainingCount and
                ' iteratorID are never read.
                If attributes.Count > 3 Then
                    gStatusCode = attributes.GetNamedItem("statusCode").Value
                    gStatusSeverity = attributes.GetNamedItem("statusSeverity").Value
                    gStatusMessage = attributes.GetNamedItem("statusMessage").Value
                    gRetCount = attributes.GetNamedItem("retCount").Value
                Else
                    gIteratorID = ""
                End If
            End If
            ' A reply with retCount "0" clears the status message. This also applies when
            ' gRetCount still holds "0" from an earlier parse because this reply had no single
            ' QueryRs element.
            If gRetCount = "0" Then gStatusMessage = ""
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & _tableNameQB & " attributes. " & ex.Message & ". GetRecordCountAttributesFullPopulateTables", gMyName, False)
            NewError("ModuleDLL", "GetRecordCountAttributesFullPopulateTables", ex.Message, "")
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Starts an add request by replacing gXmlBuilder and opening the AddRq aggregate with its
    ''' requestID, then the inner Add aggregate. Fields written to gXmlBuilder afterwards land
    ''' inside the Add element until BuildXmlTableFooterAddRq closes both.
    ''' </summary>
    Public Sub BuildXmlTableHeaderAddRq(ByVal _tableNameQB As String, ByVal _requestID As Integer)
        Try
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                ' For example, table "Customer" with request 3 opens CustomerAddRq carrying
                ' requestID "3", then CustomerAdd inside it.
                .OpenAggregate(_tableNameQB & "AddRq", "requestID", _requestID.ToString())
                .OpenAggregateOnly(_tableNameQB & "Add", "", "", "")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderAddRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the aggregates opened by BuildXmlTableHeaderAddRq on the same builder, inner Add
    ''' first and then AddRq, so the nesting unwinds in reverse order. It does not create a builder,
    ''' so the header call must come first.
    ''' </summary>
    Public Sub BuildXmlTableFooterAddRq(ByVal _tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Add")
                .EndAggregate(_tableNameQB & "AddRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterAddRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same as the add header, but it opens ModRq and Mod. It pairs with BuildXmlTableFooterModRq.
    ''' </summary>
    Public Sub BuildXmlTableHeaderModRq(ByVal _tableNameQB As String, ByVal _requestID As Integer)
        Try
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregate(_tableNameQB & "ModRq", "requestID", _requestID.ToString())
                .OpenAggregateOnly(_tableNameQB & "Mod", "", "", "")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderModRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same as the add header, but it opens DelRq and Del. It pairs with BuildXmlTableFooterDelRq.
    ''' </summary>
    Public Sub BuildXmlTableHeaderDelRq(ByVal _tableNameQB As String, ByVal _requestID As Integer)
        Try
            gXmlBuilder = New XMLBLDR()
            With gXmlBuilder
                .NewClear()
                .OpenAggregate(_tableNameQB & "DelRq", "requestID", _requestID.ToString())
                .OpenAggregateOnly(_tableNameQB & "Del", "", "", "")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableHeaderDelRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableHeaderDelRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Closes Mod and then ModRq on the builder that BuildXmlTableHeaderModRq created. Errors are
    ''' only logged, so a broken request is not reported to the caller.
    ''' </summary>
    Public Sub BuildXmlTableFooterModRq(ByVal _tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Mod")
                .EndAggregate(_tableNameQB & "ModRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterModRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Closes Del and then DelRq on the builder that BuildXmlTableHeaderDelRq created.
    ''' </summary>
    Public Sub BuildXmlTableFooterDelRq(ByVal _tableNameQB As String)
        Try
            With gXmlBuilder
                .EndAggregate(_tableNameQB & "Del")
                .EndAggregate(_tableNameQB & "DelRq")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlTableFooterDelRq.", gMyName, False)
            NewError(_tableNameQB, "BuildXmlTableFooterDelRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sends a single, non-iterated query for one list record and stores the reply in gResponse
    ''' without parsing it.
    ''' </summary>
    Public Sub SendRequestToQB_ListID(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName, ByVal _ListID As String)
        Try
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            ' An empty _ListID omits the ListID element, so the query goes out without that
            ' filter.
            If _ListID <> "" Then gXmlBuilder.CreateElement("ListID", _ListID)
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            ' The caller must read gResponse itself; no status attributes are parsed here.
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request by ListID. Table: " & _tableName & ex.Message & ". SendRequestToQB_ListID", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_ListID", ex.Message, "")
            ' On failure, severity is forced to "Error" and gResponse is emptied, so callers can
            ' test either value.
            gStatusSeverity = "Error"
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Sends a single query for one transaction by TxnID. Line items and linked transactions are
    ''' added when gIncludeItemsAndLinkedTxns is set and the table supports them.
    ''' </summary>
    Public Sub SendRequestToQB_TxnID(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName, ByVal _TxnID As String)
        Try
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            ' As with ListID, an empty _TxnID sends the query without a TxnID filter.
            If _TxnID <> "" Then gXmlBuilder.CreateElement("TxnID", _TxnID)
            If gIncludeItemsAndLinkedTxns Then
                If gTable.HasLineItems Then gXmlBuilder.CreateElement("IncludeLineItems", "1")
                If gTable.HasLinkedTxns Then gXmlBuilder.CreateElement("IncludeLinkedTxns", "1")
            End If
            If gTable.HasDataExts Then gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request by TxnID. Table: " & _tableName & ex.Message & ". SendRequestToQB_TxnID", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_TxnID", ex.Message, "")
            gResponseQBError = ex.Message
            gStatusSeverity = "Error"
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Sends a query that repeats one element name once per value, for example tag "ListID" with
    ''' three IDs writes three ListID elements. No table lookup is made, so OwnerID and line-item
    ''' options are never added.
    ''' </summary>
    Public Sub SendRequestToQB_WithTag(ByVal _tableName As String, ByVal _tag As String, ByVal _tagValueList As List(Of String))
        Try
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            ' An empty list sends a bare query with no filter elements; a Nothing list throws and
            ' is handled by the catch.
            For Each tagValue As String In _tagValueList
                gXmlBuilder.CreateElement(_tag, tagValue)
            Next
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message & ". SendRequestToQB_WithTag", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_WithTag", ex.Message, "")
            gStatusSeverity = "Error"
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Asks for ListIDs of records modified between gLatestDatetime and now, so only records
    ''' changed since the last recorded time are returned.
    ''' </summary>
    Public Sub SendRequestToQB_RefreshOperation_GetListID(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName)
        Try
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            If gTable.IsTxn Then
                If gTable.TableNameEnumValue = Enumerations.qbTableName.Transaction Then
                    ' gLatestDatetime is converted to text, parsed back into a DateTime and then
                    ' passed to QBFormatDateTime as text again. The upper bound is the current
                    ' local time.
                    gXmlBuilder.AddDateFilter("TransactionModified", gXmlBuilder.QBFormatDateTime(CStr(DateTime.Parse(CStr(GlobalVariable.gLatestDatetime)))), gXmlBuilder.QBFormatDateTime(CStr(DateTime.Now)), Enumerations.qbDateMacro.Custom)
                Else
                    gXmlBuilder.AddDateFilter("Modified", gXmlBuilder.QBFormatDateTime(CStr(DateTime.Parse(CStr(GlobalVariable.gLatestDatetime)))), gXmlBuilder.QBFormatDateTime(CStr(DateTime.Now)), Enumerations.qbDateMacro.Custom)
                End If
            ElseIf Not gTable.TableNameEnumValue = Enumerations.qbTableName.Company And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Host And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Preferences And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Template And Not gTable.TableNameEnumValue = Enumerations.qbTableName.CustomFieldDefinitions And Not gTable.TableNameEnumValue = Enumerations.qbTableName.BillingRate And Not gTable.TableNameEnumValue = Enumerations.qbTableName.TxnDeleted And Not gTable.TableNameEnumValue = Enumerations.qbTableName.ListDeleted Then
                gXmlBuilder.CreateElement("ActiveStatus", "All")
                ' When gLatestDatetime is still DateTime.MinValue the lower bound is omitted, so
                ' the query covers everything modified up to now.
                If GlobalVariable.gLatestDatetime <> DateTime.MinValue Then gXmlBuilder.CreateElement("FromModifiedDate", gXmlBuilder.QBFormatDateTime(CStr(GlobalVariable.gLatestDatetime)))
                gXmlBuilder.CreateElement("ToModifiedDate", gXmlBuilder.QBFormatDateTime(CStr(DateTime.Now)))
            End If
            ' Only ListID is requested, for Txn tables as well as list tables.
            gXmlBuilder.CreateElement("IncludeRetElement", "ListID")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message & ". SendRequestToQB_RefreshOperation", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_RefreshOperation", ex.Message, "")
            ' In this handler only gStatusSeverity signals failure. gResponse keeps its previous
            ' value, and gResponseQBError is not set.
            gStatusSeverity = "Error"
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same date and status filters as GetRecordAndDataStart, but sends one non-iterated
    ''' query with no MaxReturned limit and asks only for ListID.
    ''' </summary>
    Public Sub SendRequestToQB_GetListID(ByVal _tableName As String, ByVal _tableNameEnum As Enumerations.qbTableName)
        Try
            Dim dateFilterName As String = ""
            gTable = gTableList.GetTableByTableNameEnumValue(CStr(CInt(_tableNameEnum)))
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")
            ' Txn tables use the transaction-date filter names "Transaction" and "Txn", chosen by
            ' the task's date macro exactly as in GetRecordAndDataStart.
            If gTable.IsTxn Then
                If Not gTask.DateMacro = Enumerations.qbDateMacro.All Then
                    If gTable.TableNameEnumValue = Enumerations.qbTableName.Transaction Then
                        dateFilterName = "Transaction"
                    Else
                        dateFilterName = "Txn"
                    End If
                    If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                        gXmlBuilder.AddDateFilter(dateFilterName, gTask.FromDate, gTask.ToDate, Enumerations.qbDateMacro.Custom)
                    Else
                        gXmlBuilder.AddDateFilter(dateFilterName, "", "", gTask.DateMacro)
                    End If
                End If
            ElseIf Not gTable.TableNameEnumValue = Enumerations.qbTableName.Company And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Host And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Preferences And Not gTable.TableNameEnumValue = Enumerations.qbTableName.Template And Not gTable.TableNameEnumValue = Enumerations.qbTableName.CustomFieldDefinitions And Not gTable.TableNameEnumValue = Enumerations.qbTableName.BillingRate And Not gTable.TableNameEnumValue = Enumerations.qbTableName.TxnDeleted And Not gTable.TableNameEnumValue = Enumerations.qbTableName.ListDeleted And Not gTable.TableNameEnumValue = Enumerations.qbTableName.SpecialAccount And Not gTable.TableNameEnumValue = Enumerations.qbTableName.SpecialItem Then
                ' Ten tables are excluded here: the six from the iterated queries plus TxnDeleted,
                ' ListDeleted, SpecialAccount and SpecialItem.
                gXmlBuilder.CreateElement("ActiveStatus", "All")
                If Not gTable.TableNameEnumValue = Enumerations.qbTableName.Currency Then
                    If gTask.DateMacro = Enumerations.qbDateMacro.Custom Then
                        ' Bounds follow the same rule as in GetRecordAndDataStart: each is sent
                        ' only if non-empty and not the MinValue text.
                        If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                        If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01 00:00:00" Then gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                    End If
                End If
            End If
            ' Unlike the Item case in the iterated query, every table here returns just ListID,
            ' which keeps the reply small.
            gXmlBuilder.CreateElement("IncludeRetElement", "ListID")
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest()
        Catch ex As Exception
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message & ". SendRequestToQB_GetListID", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_GetListID", ex.Message, "")
            gStatusSeverity = "Error"
            gResponseQBError = ex.Message
            gResponse = ""
        End Try
    End Sub

End Module
