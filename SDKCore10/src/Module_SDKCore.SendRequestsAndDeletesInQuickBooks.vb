' Builds qbXML requests with XMLBLDR, sends them through the QuickBooks Web Connector, reads the
' reply status back, and deletes transaction rows from the local database. The query senders look
' up the table descriptor into gTable and add date or timestamp filters, child-record switches, an
' owner filter and customer metadata depending on that descriptor. They leave the raw reply in
' gResponse. The delete senders post a single TxnDelRq, ListDelRq or DataExtDefDelRq and, when a
' reply comes back, call the matching GetAttributes routine. That routine loads gResponse as XML
' and copies the first response element's statusCode, statusSeverity and statusMessage into
' gStatusCode, gStatusSeverity and gStatusMessage. All results pass through shared globals, so
' each call overwrites the previous one and callers must read them before the next request.
Option Strict Off
Option Explicit On

Imports Enumerations
Imports IxlaTra
Imports SDKDB10
Imports System.Xml
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Partial Module Module_SDKCore


    'ACCESS

    'MYSQL


#Region "QB Web Connector Code"

    ''' <summary>
    ''' Builds one "&lt;_tableName&gt;QueryRq" and sends it. _tableName supplies only the tag and
    ''' the log text, while every filtering choice comes from the gTable descriptor and from
    ''' gTask.DateMacro, FromDate and ToDate. Example: a transaction table with DateMacro Custom
    ''' gets a date filter built from gTask's two dates. A list table outside the ten-table
    ''' exclusion set gets ActiveStatus All plus modified-date bounds instead.
    ''' </summary>
    Public Sub SendRequestToQB(ByVal _tableName As String, _tableNameEnum As qbTableName)
        Try
            'If the _tableName parameter does not match the QuickBooks table name (ex. "SalesOrder" instead of "SalesOrderRet")
            'the value will be provided here. Otherwise it remains blank.
            Dim _xmlTag As String = ""

            'get the table object
            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)

            'Build a simple XML packet to send to a QuickBooks Web Connector application
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            ' The root is opened without a requestID attribute, unlike the delete requests, which
            ' open theirs with requestID 1.
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")


            ' IsTxn picks one of two filtering schemes. Transactions are filtered by transaction
            ' date through AddDateFilter, and lists by ActiveStatus and modified timestamps, so a
            ' single request never carries both.
            If gTable.IsTxn Then
                'Use a date filter for Transactions
                If gTask.DateMacro <> qbDateMacro.All Then    'only 1 option for testing: "AllDatesAsMacro"
                    ' Only Transaction uses the "Transaction" prefix for its date filter tag;
                    ' every other transaction table uses "Txn".
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then _xmlTag = "Transaction" Else _xmlTag = "Txn"
                    ' Custom passes gTask's explicit bounds. Any other macro passes empty bounds,
                    ' so only the macro value drives the filter.
                    If gTask.DateMacro = qbDateMacro.Custom Then 'Using custom Dates
                        gXmlBuilder.AddDateFilter(_xmlTag, gTask.FromDate, gTask.ToDate, qbDateMacro.Custom)
                    Else 'Using a DateMacro
                        gXmlBuilder.AddDateFilter(_xmlTag, "", "", gTask.DateMacro)
                    End If
                End If

                ' Line items and linked transactions are requested only when the global switch is
                ' on and the descriptor says the table has them. Otherwise the reply carries
                ' header fields only.
                If gIncludeItemsAndLinkedTxns Then
                    'Add Child components to the request query
                    If gTable.HasLineItems Then
                        gXmlBuilder.CreateElement("IncludeLineItems", "1")  'Return Line Items
                    End If

                    'Only text and boolean data types can be filters!
                    If gTable.HasLinkedTxns Then
                        gXmlBuilder.CreateElement("IncludeLinkedTxns", "1") 'Return Linked Records

                    End If
                End If

            Else    'not a Transaction . . .
                ' These ten list tables get no ActiveStatus and no modified-date bounds, so their
                ' requests carry at most the OwnerID and customer metadata elements added below.
                If Not (gTable.TableNameEnumValue = qbTableName.Account) And
                Not (gTable.TableNameEnumValue = qbTableName.Template) And
                Not (gTable.TableNameEnumValue = qbTableName.Employee) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemDiscount) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemFixedAsset) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemGroup) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemInventoryAssembly) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemNonInventory) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemOtherCharge) And
                Not (gTable.TableNameEnumValue = qbTableName.Customer) Then

                    ' ActiveStatus All asks QuickBooks for inactive as well as active records of
                    ' the remaining list tables.
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    'Timestamp Criteria
                    If Not gTable.TableNameEnumValue = qbTableName.PriceLevel Then
                        'Use custom time filter
                        If gTask.DateMacro = qbDateMacro.Custom Then
                            'Filter Records by Timestamp
                            If gTask.FromDate <> "" And gTask.FromDate <> "0001-01-01 00:00:00" Then 'leave this blank if the record has never been modified
                                ' List timestamps are added only under DateMacro Custom, so any
                                ' other macro leaves list queries without a modified-date range.
                                ' An empty string or the "0001-01-01 00:00:00" value drops just
                                ' that one bound, which leaves the range open on that side.
                                gXmlBuilder.CreateElement("FromModifiedDate", gTask.FromDate)
                            End If

                            If gTask.ToDate <> "" And gTask.ToDate <> "0001-01-01 00:00:00" Then 'leave this blank if the record has never been modified
                                gXmlBuilder.CreateElement("ToModifiedDate", gTask.ToDate)
                            End If
                        End If  'else, use DateMacro
                    End If  'Do Not filter PriceLevel records by timestamp

                End If

            End If

            ' OwnerID 0 is added for every table whose descriptor reports data extensions,
            ' transaction or list alike. It comes after the filters, inside the same root.
            If gTable.HasDataExts Then  'filter for accounts that belong to the QuickBooks Admin user by default
                gXmlBuilder.CreateElement("OwnerID", "0")
            End If

            ' Customer alone gets a nested IncludeListMetaData aggregate, opened and closed by
            ' name around its single IncludeMaxCapacity child.
            If gTable.TableNameEnumValue = qbTableName.Customer Then
                gXmlBuilder.OpenAggregateOnly("IncludeListMetaData", "", "", "")
                gXmlBuilder.CreateElement("IncludeMaxCapacity", "1")
                gXmlBuilder.EndAggregate("IncludeListMetaData")
            End If

            ' The root is closed only after every optional element, so all filters sit inside it.
            ' NewSendRequest returns the reply text that the later parsing reads from gResponse.
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest



        Catch ex As Exception
            ' Any exception while building or sending stops here. It is logged and recorded with
            ' NewError, and gResponse is emptied so the caller sees a blank reply rather than the
            ' previous request's reply.
            glog.LogEntry(gError, "Error creating or sending QuickBooks request. Table: " & _tableName & ex.Message & ". SendRequestToQB", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB", ex.Message, "")
            ' Among the query senders, only this one sets gStatusSeverity in its catch. The
            ' custom date range sender leaves the status globals as they were.
            gStatusSeverity = "Error"
            gResponseQBError = ex.Message
            gResponse = ""
        End Try

    End Sub

    ''' <summary>
    ''' This works like SendRequestToQB but takes the range from _FromDate and _ToDate instead of
    ''' gTask. DateMacro only decides whether transactions are filtered. List tables are always
    ''' timestamp-filtered when the dates are set. _ToDate is capped at _EndDate, the end of the
    ''' whole range, so the last chunk asks for nothing after it.
    ''' </summary>
    Public Sub SendRequestToQB_CustomDateRange(ByVal _tableName As String, _tableNameEnum As qbTableName, ByVal _FromDate As String, ByVal _ToDate As String, ByVal _EndDate As String)
        ' Date.Parse throws on either string if it is not a parseable date. The catch then empties
        ' gResponse, so a malformed chunk bound produces no request. When capped, _ToDate becomes
        ' whatever QBFormatDate returns for _EndDate, not _EndDate as passed.
        Try
            ' A chunk whose _ToDate runs past the range's _EndDate is queried only up to that date.
            If Date.Parse(_ToDate) > Date.Parse(_EndDate) Then _ToDate = gXmlBuilder.QBFormatDate(_EndDate)

            'If the _tableName parameter does not match the QuickBooks table name (ex. "SalesOrder" instead of "SalesOrderRet")
            'the value will be provided here. Otherwise it remains blank.
            Dim _xmlTag As String = ""

            'get the table object
            gTable = gTableList.GetTableByTableNameEnumValue(_tableNameEnum)

            'Build a simple XML packet to send to a QuickBooks Web Connector application
            gXmlBuilder = New XMLBLDR()
            ' The skeleton matches SendRequestToQB. Only the source of the bounds and the handling
            ' of DateMacro differ, so a change to the table rules usually belongs in both methods.
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly(_tableName & "QueryRq", "", "", "")


            ' Under any DateMacro other than All, the chunk bounds go to AddDateFilter with
            ' qbDateMacro.Custom. A named macro in gTask is therefore never sent from here.
            If gTable.IsTxn Then
                'Use a date filter for Transactions
                If gTask.DateMacro <> qbDateMacro.All Then    'only 1 option for testing: "AllDatesAsMacro"
                    If gTable.TableNameEnumValue = qbTableName.Transaction Then _xmlTag = "Transaction" Else _xmlTag = "Txn"

                    'Add date filter with the specified _FromDate and _ToDate 
                    gXmlBuilder.AddDateFilter(_xmlTag, _FromDate, _ToDate, qbDateMacro.Custom)

                End If

                ' Child inclusion does not depend on the chunk bounds, so every chunk of the same
                ' table asks for the same children.
                If gIncludeItemsAndLinkedTxns Then
                    'Add Child components to the request query
                    If gTable.HasLineItems Then
                        gXmlBuilder.CreateElement("IncludeLineItems", "1")  'Return Line Items
                    End If

                    'Only text and boolean data types can be filters!
                    If gTable.HasLinkedTxns Then
                        gXmlBuilder.CreateElement("IncludeLinkedTxns", "1") 'Return Linked Records

                    End If
                End If

            Else    'not a Transaction . . .
                ' This is the same ten-table exclusion as in SendRequestToQB. Keep the two lists
                ' in step, or a table would be filtered differently depending on which sender runs
                ' it.
                If Not (gTable.TableNameEnumValue = qbTableName.Account) And
                Not (gTable.TableNameEnumValue = qbTableName.Template) And
                Not (gTable.TableNameEnumValue = qbTableName.Employee) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemDiscount) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemFixedAsset) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemGroup) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemInventoryAssembly) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemNonInventory) And
                Not (gTable.TableNameEnumValue = qbTableName.ItemOtherCharge) And
                Not (gTable.TableNameEnumValue = qbTableName.Customer) Then
                    gXmlBuilder.CreateElement("ActiveStatus", "All")

                    'Timestamp Criteria
                    If Not gTable.TableNameEnumValue = qbTableName.PriceLevel Then
                        'Filter Records by Timestamp
                        If _FromDate <> "" And _FromDate <> "0001-01-01 00:00:00" Then 'leave this blank if the record has never been modified
                            gXmlBuilder.CreateElement("FromModifiedDate", _FromDate)
                        End If

                        ' _ToDate here is the value after the cap at the top of the method.
                        If _ToDate <> "" And _ToDate <> "0001-01-01 00:00:00" Then 'leave this blank if the record has never been modified
                            gXmlBuilder.CreateElement("ToModifiedDate", _ToDate)
                        End If
                    End If  'Do Not filter PriceLevel records by timestamp
                End If

            End If


            If gTable.HasDataExts Then  'filter for accounts that belong to the QuickBooks Admin user by default
                gXmlBuilder.CreateElement("OwnerID", "0")
            End If

            If gTable.TableNameEnumValue = qbTableName.Customer Then
                gXmlBuilder.OpenAggregateOnly("IncludeListMetaData", "", "", "")
                gXmlBuilder.CreateElement("IncludeMaxCapacity", "1")
                gXmlBuilder.EndAggregate("IncludeListMetaData")
            End If
            gXmlBuilder.EndAggregate(_tableName & "QueryRq")
            gResponse = gXmlBuilder.NewSendRequest


        Catch ex As Exception
            ' On failure gResponse is blanked and the message is stored in gResponseQBError, so
            ' the caller sees an empty reply for that chunk.
            glog.LogEntry(gError, "Error creating or sending QuickBooks custom date range request. Table: " & _tableName & ex.Message & ". SendRequestToQB_CustomDateRange", gMyName, False)
            NewError("ModuleDLL", "SendRequestToQB_CustomDateRange", ex.Message, "")
            gResponseQBError = ex.Message
            gResponse = ""
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one transaction in QuickBooks: _tableNameQB becomes TxnDelType and _TxnId becomes
    ''' TxnID inside a TxnDelRq. A non-empty reply is parsed by GetAttributesFromDeleteTxnRq into
    ''' the gStatus globals.
    ''' </summary>
    Public Sub DeleteTxnRecordFromQB(ByVal _TxnId As String, ByVal _tableNameQB As String)
        Try

            'Build the TxnDelRq
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            ' requestID is fixed at 1 because each packet carries a single request, and the reply
            ' echoes it as in the example below.
            gXmlBuilder.OpenAggregate("TxnDelRq", "requestID", "1")
            gXmlBuilder.CreateElement("TxnDelType", _tableNameQB)
            gXmlBuilder.CreateElement("TxnID", _TxnId) 'can take an INTEGER Value
            gXmlBuilder.EndAggregate("TxnDelRq")

            'Send the TxnDelRq
            gResponse = gXmlBuilder.NewSendRequest
            '
            'Response example ..
            '<TxnDelRs requestID="1" statusCode="0" statusSeverity="Info" statusMessage="Status OK" ></TxnDelRs>
            '

            If gResponse <> "" Then
                ' An empty reply skips parsing, so gStatusCode, gStatusSeverity and gStatusMessage
                ' keep whatever the previous request left in them.
                GetAttributesFromDeleteTxnRq()
            End If

        Catch ex As Exception
            ' A failure becomes a status of Error with code -1 and the exception text as message.
            ' That is the same shape the parser writes, so callers can check gStatusCode the same
            ' way in both cases.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: " & _tableNameQB & ". " & ex.Message & ". DeleteTxnRecordFromQB", gMyName, False)
            NewError(_tableNameQB, "DeleteTxnRecordFromQB", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
            gStatusMessage = ex.Message
            gResponse = ""

        End Try
    End Sub

    ''' <summary>
    ''' List counterpart of DeleteTxnRecordFromQB: _tableNameQB becomes ListDelType and _ListId
    ''' becomes ListID. A non-empty reply is parsed by GetAttributesFromDeleteListRq.
    ''' </summary>
    Public Sub DeleteListRecordFromQB(ByVal _ListId As String, ByVal _tableNameQB As String)
        Try

            'Build the ListDelRq
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregate("ListDelRq", "requestID", "1")
            gXmlBuilder.CreateElement("ListDelType", _tableNameQB)
            gXmlBuilder.CreateElement("ListID", _ListId)
            gXmlBuilder.EndAggregate("ListDelRq")

            'Send the ListDelRq
            gResponse = gXmlBuilder.NewSendRequest
            '
            'Response example ..
            '<ListDelRs requestID="1" statusCode="0" statusSeverity="Info" statusMessage="Status OK" ></ListDelRs>
            '

            If gResponse <> "" Then
                ' As with transactions, an empty reply leaves the status globals untouched.
                GetAttributesFromDeleteListRq()
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: " & _tableNameQB & ". " & ex.Message & ". DeleteListRecordFromQB", gMyName, False)
            NewError(_tableNameQB, "DeleteListRecordFromQB", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
            gStatusMessage = ex.Message
            gResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a data extension definition by name, always under owner 0. That is the same OwnerID
    ''' the query senders add for tables with data extensions.
    ''' </summary>
    Public Sub DeleteDataExtDefRecordFromQB(ByVal _DataExtName As String)
        Try

            'Build the DataExtDefDelRq
            gXmlBuilder = New XMLBLDR()
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregate("DataExtDefDelRq", "requestID", "1")
            gXmlBuilder.CreateElement("OwnerID", "0")
            gXmlBuilder.CreateElement("DataExtName", _DataExtName)
            gXmlBuilder.EndAggregate("DataExtDefDelRq")

            'Send the DataExtDefDelRq
            gResponse = gXmlBuilder.NewSendRequest

            If gResponse <> "" Then
                GetAttributesFromDeleteDataExtDefRq()
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Table: DataExtDef. " & ex.Message & ". DeleteDataExtDefRecordFromQB", gMyName, False)
            ' This catch only logs. Unlike the other two deletes, it sets no status globals and
            ' does not clear gResponse, so after an exception they still hold their earlier
            ' values.
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the outcome of a DataExtDefDelRq from gResponse. Reply text containing QuickBooks' XML
    ''' parse error is handled without loading it as XML. Otherwise the first DataExtDefDelRs
    ''' element's three attributes are copied into the status globals.
    ''' </summary>
    Public Sub GetAttributesFromDeleteDataExtDefRq()
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                ' gStatusCode is assigned twice in this branch. The later "-1" is the value that
                ' remains, and the full reply is logged rather than an exception message.
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing DeleteDataExtDef attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromDeleteDataExtDefRq", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            ' LoadXml throws on text that is not well-formed XML. The catch then sets Error and -1
            ' but leaves gStatusMessage with its earlier value.
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            If Not oDoc.GetElementsByTagName("DataExtDefDelRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName("DataExtDefDelRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            ' Item(0) takes only the first matching element. If there is none it yields Nothing,
            ' and reading Attributes then throws into the catch, which gives Error and -1. The
            ' node is also left in the shared gResponseNode.
            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            ' The attributes are copied in this order. If statusSeverity or statusMessage is
            ' absent, the fields copied earlier already hold new values when the catch overwrites
            ' code and severity.
            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            ' The log names the table from GlobalVariable.gCurrentTableNameDB, not anything passed
            ' to this routine, so it shows whichever table was last set there.
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromDeleteDataExtDefRq", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteDataExtDefRq", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first TxnDelRs in gResponse into the status globals, following the same steps and
    ''' error mapping as the DataExtDef parser.
    ''' </summary>
    Public Sub GetAttributesFromDeleteTxnRq()
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                ' Only this branch logs the raw reply; the catch logs the exception message
                ' instead.
                glog.LogEntry(gError, "Error Parsing DeleteTxn attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromDeleteTxnRq", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            If Not oDoc.GetElementsByTagName("TxnDelRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName("TxnDelRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromDeleteTxnRq", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteTxnRq", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first ListDelRs in gResponse into the status globals, with the same parse-error
    ''' branch and Error / -1 mapping.
    ''' </summary>
    Public Sub GetAttributesFromDeleteListRq()
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing DeleteList attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromDeleteListRq", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            If Not oDoc.GetElementsByTagName("ListDelRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName("ListDelRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromDeleteListRq", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDeleteListRq", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the status of the first "&lt;_TableNameQB&gt;ModRs" element. The tag is built by
    ''' appending the suffix, so _TableNameQB must be the bare QuickBooks name: "Customer" looks for
    ''' CustomerModRs.
    ''' </summary>
    Public Sub GetAttributesFromModRs(ByVal _TableNameQB As String)
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1" 'errors were already handled in the calling method
                glog.LogEntry(gError, "Error Parsing " & _TableNameQB & " attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromModRs", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            ' A wrong or suffixed _TableNameQB finds no element, and the failure ends in the catch
            ' with Error and -1.
            If Not oDoc.GetElementsByTagName(_TableNameQB & "ModRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName(_TableNameQB & "ModRs")
            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromModRs", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromModRs", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first "&lt;_TableNameQB&gt;DelRs" element, so "Invoice" looks for InvoiceDelRs.
    ''' Parse-error text and missing elements or attributes are handled as in the other readers.
    ''' </summary>
    Public Sub GetAttributesFromDelRs(ByVal _TableNameQB As String)
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1" 'errors were already handled in the calling method
                glog.LogEntry(gError, "Error Parsing " & _TableNameQB & " attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromDelRs", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            If Not oDoc.GetElementsByTagName(_TableNameQB & "DelRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName(_TableNameQB & "DelRs")

            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromDelRs", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromDelRs", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Always looks for ListMergeRs whatever _TableNameQB holds. The parameter appears only in the
    ''' parse-error log text.
    ''' </summary>
    Public Sub GetAttributesFromMergeRs(ByVal _TableNameQB As String)
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1" 'errors were already handled in the calling method
                glog.LogEntry(gError, "Error Parsing " & _TableNameQB & " attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromMergeRs", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            If Not oDoc.GetElementsByTagName("ListMergeRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName("ListMergeRs")

            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromMergeRs", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromMergeRs", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first "&lt;_TableNameQB&gt;AddRs" element: "Invoice" looks for InvoiceAddRs.
    ''' gStatusCode ends as "-1" on the parse-error branch, as in every reader here.
    ''' </summary>
    Public Sub GetAttributesFromAddRs(ByVal _TableNameQB As String)
        Try
            If gResponse.Contains("QuickBooks found an error when parsing the provided XML text stream") Then
                gStatusCode = "105433"
                gStatusSeverity = "Error"
                gStatusMessage = "QuickBooks found an error when parsing the provided XML text stream"
                gStatusCode = "-1"
                glog.LogEntry(gError, "Error Parsing " & _TableNameQB & " attributes. " & gResponse & ". GetAttributes", gMyName, False)
                NewError("ModuleDLL", "GetAttributesFromAddRs", gResponse, "")
                Exit Sub
            End If

            Dim oDoc As New XmlDocument
            oDoc.LoadXml(gResponse)

            Dim oNodelist As XmlNodeList
            ' The tag name is case-sensitive in GetElementsByTagName, so _TableNameQB must match
            ' QuickBooks' casing exactly.
            If Not oDoc.GetElementsByTagName(_TableNameQB & "AddRs") Is Nothing Then
                oNodelist = oDoc.GetElementsByTagName(_TableNameQB & "AddRs")

            Else
                gStatusCode = "-1"
                Exit Sub
            End If

            gResponseNode = oNodelist.Item(0)

            Dim oAttributes As XmlAttributeCollection = gResponseNode.Attributes

            gStatusCode = oAttributes.GetNamedItem("statusCode").Value
            gStatusSeverity = oAttributes.GetNamedItem("statusSeverity").Value
            gStatusMessage = oAttributes.GetNamedItem("statusMessage").Value

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & GlobalVariable.gCurrentTableNameDB & " attributes. " & ex.Message & ". GetAttributesFromAddRs", gMyName, False)
            NewError("ModuleDLL", "GetAttributesFromAddRs", ex.Message, "")
            gStatusSeverity = "Error"
            gStatusCode = "-1"
        End Try
    End Sub

#End Region

#Region "DB Code"

    'This Sub is used by QBWC to delete Transaction Records from QB and then the DB record is deleted after the TxnId has been captured.
    'This Sub is not called for List records because ListDelRq removes the associate record from the database.
    Public Sub DeleteTxnRecordFromDB(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)
        ' Each engine routine shown has its own catch, so this outer one sees only exceptions they
        ' let through or that arise before dispatch.
        Try
            ' SQLServer and Azure share the Sql routine. Any other
            ' DbType deletes nothing and leaves _RecordDeleted as passed in.
            Select Case gDatabaseSchema.DbType
                ' _RecordDeleted is passed ByRef down the chain, so the engine routine's row-count
                ' result reaches the caller.
                Case DatabaseType.Access
                    DeleteTxnRecordFromDBAccess(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.SQLServer
                    DeleteTxnRecordFromDBSql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.Azure
                    DeleteTxnRecordFromDBSql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.MySQL
                    DeleteTxnRecordFromDBMySql(_tableNameDB, _TxnID, _RecordDeleted)
                Case DatabaseType.Oracle
                    DeleteTxnRecordFromDBOracle(_tableNameDB, _TxnID, _RecordDeleted)

            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDB", ex.Message, "")
        End Try
    End Sub

    Private Sub DeleteTxnRecordFromDBAccess(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim sTableName As String = ""
            ' check, transaction and currency are wrapped in square brackets so Access reads them
            ' as table names rather than SQL keywords. Every other name is inserted unquoted.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then sTableName = "[" & _tableNameDB & "]" Else sTableName = _tableNameDB
            ''use a parameter to protect against special characters in the string data like:  O'Neil
            Dim sSQL As String = "DELETE FROM " & sTableName & " WHERE TxnID=@TxnID"

            ' OleDb binds parameters by position, not by name. "@TxnID" works because it is the
            ' single placeholder with a single parameter, and any added placeholder needs its
            ' parameter added in the same order.
            commandAccess = New OleDbCommand(sSQL, oConnAccess)
            ' These lines set again what the constructor already set. Clearing Parameters means
            ' only this call's TxnID is bound.
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sSQL
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnID", _TxnID)

            End With

            ' ExecuteNonQuery returns the affected-row count, which Option Strict Off converts to
            ' Boolean. Example: a TxnID not in the table gives 0 and False, and one matching row
            ' gives 1 and True.
            _RecordDeleted = commandAccess.ExecuteNonQuery
            commandAccess.Dispose()


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBAccess", ex.Message, "")
            ' Only a message containing "Connection" marks the shared connection closed through
            ' gConnectionOpen. _RecordDeleted is not assigned on any failure, so it keeps its
            ' incoming value.
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try
    End Sub

    Private Sub DeleteTxnRecordFromDBMySql(ByVal _tableNameDB As String, ByVal _TxnID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            Dim sTableName As String = ""
            ' MySQL quotes the same three names with backticks instead of brackets.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then sTableName = "`" & _tableNameDB & "`" Else sTableName = _tableNameDB
            ''use a parameter to protect against special characters in the string data like:  O'Neil
            Dim sSQL As String = "DELETE FROM " & sTableName & " WHERE TxnID=@TxnID"

            ' MySqlCommand binds "@TxnID" by name, so the parameter name must match the
            ' placeholder exactly.
            commandMySQL = New MySqlCommand(sSQL, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sSQL
                .Parameters.Clear()
                .Parameters.AddWithValue("@TxnID", _TxnID)

            End With

            ' The row count converts to Boolean as in the Access routine: 0 gives False, and any
            ' positive count gives True.
            _RecordDeleted = commandMySQL.ExecuteNonQuery
            commandMySQL.Dispose()

        Catch ex As Exception
            ' This one message ends the routine with no log, no NewError and no change to
            ' gConnectionOpen, and _RecordDeleted keeps its incoming value.
            If ex.Message.Contains("The given key was not present in the dictionary") Then Exit Sub
            glog.LogEntry(gError, ex.Message & ". Method: DeleteTxnRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteTxnRecordFromDBMySql", ex.Message, "")
            If ex.Message.Contains("Connection") Then gConnectionOpen = False
        End Try
    End Sub

#End Region
End Module
