' Re-reads linked transactions and list records by ID and writes the fresh copies to the database,
' alongside helpers for task e-mail, opening a named database and reading a table's last-modified
' time. Each Refresh method builds one XML query request through a new XMLBLDR held in gXmlBuilder
' and keeps the reply in gResponse. It then points gResponseNode at the first matching response
' element, walks each matching Ret element into a typed list and hands that list to
' SendResponseToDatabase. RefreshTransactions derives ID lists from global collections and runs
' the invoice, sales order and bill refreshes in that order. Every method catches its own
' exceptions and logs them through glog with its name instead of rethrowing.
Imports Enumerations
Imports IxlaTra
Imports SDKDB10
Imports System.Data


Partial Public Class QBInterface

    Private Sub RefreshTransactions()
        ' Each sub-refresh catches and logs its own errors, so a failing invoice refresh does not
        ' stop the sales order or bill refresh; only an exception raised while building the ID
        ' lists here skips the remaining steps.
        Try
            Dim refreshInvoiceTxnIDList As New List(Of String)

            'For bi-directional
            For Each _receivePayment As ReceivePayment In gReceivePaymentListLinkedToInvoice
                ' Only applied-to entries whose TxnType is "Invoice" are kept. IDs are not
                ' de-duplicated, so an invoice reached from two payments is sent as two TxnID
                ' elements in the same request.
                For Each _appliedToTxnRet In _receivePayment.appliedToTxnRetList
                    Select Case _appliedToTxnRet.TxnType
                        Case "Invoice"
                            refreshInvoiceTxnIDList.Add(_appliedToTxnRet.TxnID)
                    End Select
                Next
            Next

            ' An empty list skips the call, so RefreshInvoice is never asked to send a request
            ' with no TxnID elements.
            If refreshInvoiceTxnIDList.Count > 0 Then
                RefreshInvoice(refreshInvoiceTxnIDList)
            End If

            Dim refreshSalesOrderTxnIDList As New List(Of String)
            Dim refreshBillTxnIDList As New List(Of String)

            ' These lists take the PARENT_IDKEY of each linked entry, not its TxnID. An entry
            ' typed "Invoice" feeds the sales order query, one typed "Bill" feeds the bill query,
            ' and any other type is ignored.
            For Each _invoice As Invoice In gInvoiceListLinkedToSalesOrder
                For Each _linkedTxn In _invoice.linkedTxnList
                    Select Case _linkedTxn.TxnType
                        Case "Invoice"
                            refreshSalesOrderTxnIDList.Add(_linkedTxn.PARENT_IDKEY)
                        Case "Bill"
                            refreshBillTxnIDList.Add(_linkedTxn.PARENT_IDKEY)
                    End Select
                Next
            Next

            If refreshSalesOrderTxnIDList.Count > 0 Then
                RefreshSalesOrder(refreshSalesOrderTxnIDList)
            End If

            If refreshBillTxnIDList.Count > 0 Then
                ' Passing a list selects the RefreshBill overload that queries exactly these IDs,
                ' not the parameterless one that reads gTxnBillAppliedToTxnIDKEY.
                Me.RefreshBill(refreshBillTxnIDList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshTransactions", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Every ID in the list becomes its own TxnID element inside one SalesOrderQueryRq, so a single
    ''' round trip covers all of them. The caller checks Count first, so the list is not empty here
    ''' when reached from RefreshTransactions.
    ''' </summary>
    Private Sub RefreshSalesOrder(_salesOrderListRet As List(Of String))
        Try
            ' A fresh builder replaces whatever the shared gXmlBuilder held from an earlier
            ' Refresh call, and NewClear resets it before the aggregate is opened.
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <SalesOrderQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("SalesOrderQueryRq", "", "", "")

                For Each _TxnID In _salesOrderListRet
                    .CreateElement("TxnID", _TxnID)
                Next

                'Add the elements for this aggregate
                .CreateElement("IncludeLineItems", "1")
                ' Linked transactions are requested along with line items so the walked records
                ' carry their links to other transactions.
                .CreateElement("IncludeLinkedTxns", "1")
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("SalesOrderQueryRq")
                ' NewSendRequest returns the reply as a string; if it is not well-formed XML,
                ' LoadXml below throws and the Catch logs it.
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("SalesOrderQueryRs")

            ' When no SalesOrderQueryRs element is present the method ends without writing
            ' anything and without logging.
            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim purchaseOrders As New SalesOrders
                Dim purchaseOrderList As New List(Of SalesOrder)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                ' An XPath beginning with // searches from the document root, not only beneath
                ' gResponseNode, so every SalesOrderRet anywhere in the reply is collected.
                nodeList = gResponseNode.SelectNodes("//SalesOrderRet")

                For i As Integer = 0 To nodeList.Count - 1
                    ' Cancelling leaves the Sub before SendResponseToDatabase, so records already
                    ' walked in this call are dropped rather than partly saved.
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    purchaseOrders.WalkSalesOrderRet(node, purchaseOrderList)
                Next i
                ' All walked records are written in one call, only after every node has been
                ' walked.
                purchaseOrders.SendResponseToDatabase(purchaseOrderList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshSalesOrder", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same build, send, parse and save sequence as RefreshSalesOrder, applied to
    ''' BillQueryRq and the BillRet elements of BillQueryRs.
    ''' </summary>
    Private Sub RefreshBill(billListRet As List(Of String))
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <BillQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                For Each _TxnID In billListRet
                    .CreateElement("TxnID", _TxnID)
                Next

                'Add the elements for this aggregate
                .CreateElement("IncludeLineItems", "1")
                .CreateElement("IncludeLinkedTxns", "1")
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("BillQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim bills As New Bills
                Dim billList As New List(Of Bill)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//BillRet")

                For i As Integer = 0 To nodeList.Count - 1
                    ' As in the other refreshes, cancelling here discards the bills walked so far;
                    ' none are sent to the database.
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    bills.WalkBillRet(node, billList)
                Next i
                bills.SendResponseToDatabase(billList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshBill", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same sequence for invoices; WalkInvoiceRet appends each parsed InvoiceRet to
    ''' invoiceList, which is saved once the loop ends.
    ''' </summary>
    Private Sub RefreshInvoice(_invoiceListRet As List(Of String))
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <InvoiceQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("InvoiceQueryRq", "", "", "")

                For Each _TxnID In _invoiceListRet
                    .CreateElement("TxnID", _TxnID)
                Next

                'Add the elements for this aggregate
                .CreateElement("IncludeLineItems", "1")
                .CreateElement("IncludeLinkedTxns", "1")
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("InvoiceQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("InvoiceQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim invoices As New Invoices
                Dim invoiceList As New List(Of Invoice)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//InvoiceRet")

                For i As Integer = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    invoices.WalkInvoiceRet(node, invoiceList)
                Next i
                invoices.SendResponseToDatabase(invoiceList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshInvoice", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Differs from the list overload only in its ID source, the global gTxnBillAppliedToTxnIDKEY.
    ''' Nothing here checks that list for entries, so an empty list produces a BillQueryRq carrying
    ''' no TxnID elements.
    ''' </summary>
    Private Sub RefreshBill()
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <BillQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("BillQueryRq", "", "", "")

                For Each _TxnID In gTxnBillAppliedToTxnIDKEY
                    .CreateElement("TxnID", _TxnID)
                Next

                'Add the elements for this aggregate
                .CreateElement("IncludeLineItems", "1")
                .CreateElement("IncludeLinkedTxns", "1")
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("BillQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("BillQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim bills As New Bills
                Dim billList As New List(Of Bill)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//BillRet")

                For i As Integer = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    bills.WalkBillRet(node, billList)
                Next i
                bills.SendResponseToDatabase(billList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshBill", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Merges three global ID lists into one PurchaseOrderQueryRq, so an ID present in more than
    ''' one list is sent more than once. Unlike the invoice, bill and sales order queries, no
    ''' IncludeLinkedTxns element is added.
    ''' </summary>
    Private Sub RefreshPurchaseOrder()
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <PurchaseOrderQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("PurchaseOrderQueryRq", "", "", "")

                ' IDs are written in list order: bill-linked IDs first, then those linked to item
                ' receipts, then those applied from payments.
                For Each _TxnID In gTxnBillLinkedIDKEY
                    .CreateElement("TxnID", _TxnID)
                Next

                For Each _TxnID In gPurchaseOrderTxnIDsLinkedToItemReceipts
                    .CreateElement("TxnID", _TxnID)
                Next

                For Each _TxnID In gPurchaseOrderTxnIDsAppliedFromReceivePayment
                    .CreateElement("TxnID", _TxnID)
                Next

                'Add the elements for this aggregate
                .CreateElement("IncludeLineItems", "1")
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("PurchaseOrderQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("PurchaseOrderQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim purchaseOrders As New PurchaseOrders
                Dim purchaseOrderList As New List(Of PurchaseOrder)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//PurchaseOrderRet")

                For i As Integer = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    purchaseOrders.WalkPurchaseOrderRet(node, purchaseOrderList)
                Next i
                purchaseOrders.SendResponseToDatabase(purchaseOrderList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshPurchaseOrder", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Queries vendors by ListID rather than TxnID, taking the IDs from gVendorLinkedToBill; apart
    ''' from the IDs only OwnerID is added.
    ''' </summary>
    Private Sub RefreshVendor()
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <VendorQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("VendorQueryRq", "", "", "")

                For Each _ListID In gVendorLinkedToBill
                    .CreateElement("ListID", _ListID)
                Next

                'Add the elements for this aggregate
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("VendorQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("VendorQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim vendors As New Vendors
                Dim vendorList As New List(Of Vendor)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//VendorRet")

                For i As Integer = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    vendors.WalkVendorRet(node, vendorList)
                Next i
                vendors.SendResponseToDatabase(vendorList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshVendor", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as RefreshVendor for customers, with ListIDs from gCustomerLinkedToInvoice and
    ''' records saved through Customers.
    ''' </summary>
    Private Sub RefreshCustomer()
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <CustomerQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("CustomerQueryRq", "", "", "")

                For Each _ListID In gCustomerLinkedToInvoice
                    .CreateElement("ListID", _ListID)
                Next

                'Add the elements for this aggregate
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("CustomerQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("CustomerQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim customers As New Customers
                Dim customerList As New List(Of Customer)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//CustomerRet")

                For i As Integer = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    customers.WalkCustomerRet(node, customerList)
                Next i
                customers.SendResponseToDatabase(customerList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshCustomer", gMyName)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one ItemQueryRq for the ListIDs in gTxnLineItemIDKEY and then makes two passes over
    ''' the same reply. ItemInventoryRet records go to ItemInventories and ItemInventoryAssemblyRet
    ''' records go to ItemInventoryAssemblies; no other item element in the reply is read.
    ''' </summary>
    Private Sub RefreshInventory()
        Try
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                'Add <ItemQueryRq>, And set its Request Id attribute (Do Not close)
                .OpenAggregateOnly("ItemQueryRq", "", "", "")

                For Each _ListID In gTxnLineItemIDKEY
                    .CreateElement("ListID", _ListID)
                Next

                'Add the elements for this aggregate
                .CreateElement("OwnerID", "0")

                'Finally, close the Aggregate 
                .EndAggregate("ItemQueryRq")
                gResponse = .NewSendRequest()
            End With

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(gResponse)

            Dim root As Xml.XmlNodeList = doc.GetElementsByTagName("ItemQueryRs")

            If root.Count > 0 Then
                gResponseNode = root.Item(0)
                Dim itemInventories As New ItemInventories
                Dim itemInventoryList As New List(Of ItemInventory)

                Dim nodeList As Xml.XmlNodeList
                Dim node As Xml.XmlNode

                nodeList = gResponseNode.SelectNodes("//ItemInventoryRet")

                Dim i As Integer = 0
                For i = 0 To nodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    node = nodeList.Item(i)
                    itemInventories.WalkItemInventoryRet(node, itemInventoryList)
                Next i
                ' Inventory items are saved before the assembly pass begins, so a cancel during
                ' that pass keeps the inventory write while no assemblies are saved.
                itemInventories.SendResponseToDatabase(itemInventoryList)

                Dim itemInventoryAssemblies As New ItemInventoryAssemblies
                Dim itemInventoryAssemblyList As New List(Of ItemInventoryAssembly)

                Dim assemblyNodeList As Xml.XmlNodeList
                ' Uses the same document-wide // search as the first pass, over the same loaded
                ' reply.
                assemblyNodeList = gResponseNode.SelectNodes("//ItemInventoryAssemblyRet")

                i = 0
                For i = 0 To assemblyNodeList.Count - 1
                    If gCancel = True Then Exit Sub
                    Dim assemblyNode As Xml.XmlNode = assemblyNodeList.Item(i)
                    itemInventoryAssemblies.WalkItemInventoryAssemblyRet(assemblyNode, itemInventoryAssemblyList)
                Next i
                itemInventoryAssemblies.SendResponseToDatabase(itemInventoryAssemblyList)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: RefreshInventory", gMyName)
        End Try
    End Sub

    ''' <summary>
    ''' Sends at most one notification. Each entry of gErrorList becomes one tab-separated line of
    ''' table name, failing function and error message, and the task name comes from gTask.
    ''' </summary>
    Public Sub SendEmailNotification(_TaskCompletes As Boolean, _TaskFails As Boolean, _TaskFailsReason As String, _TaskReportList As List(Of String))
        Try
            Dim _TaskFailsReasonList As New List(Of String)
            For Each _error As ErrorClass In gErrorList
                _TaskFailsReasonList.Add(_error.TableName + vbTab + _error.FunctionFail + vbTab + _error.ErrorMessage)
            Next
            ' The TaskCompletes and TaskFails settings tested below are read only after Load has
            ' run on gEmail.
            gEmail.Load()
            ' Branches are tried in order: a completed task with completion mail on, then a failed
            ' task with failure mail on, then any call when both settings are on. Example:
            ' _TaskCompletes True with completion mail off, _TaskFails False and failure mail on
            ' sends nothing. With both settings on, even False and False sends.
            If _TaskCompletes And gEmail.TaskCompletes = True Then
                gEmail.SendEmailTaskNotification(gTask.Name, _TaskFailsReasonList, _TaskReportList, _TaskCompletes, _TaskFails, _TaskFailsReason)
            ElseIf _TaskFails And gEmail.TaskFails = True Then
                gEmail.SendEmailTaskNotification(gTask.Name, _TaskFailsReasonList, _TaskReportList, _TaskCompletes, _TaskFails, _TaskFailsReason)
            ElseIf gEmail.TaskCompletes = True And gEmail.TaskFails = True Then
                gEmail.SendEmailTaskNotification(gTask.Name, _TaskFailsReasonList, _TaskReportList, _TaskCompletes, _TaskFails, _TaskFailsReason)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SendEmailNotification", gMyName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads configuration into a new IxlaTraConfig in gLSConfig, selects the schema by name, then
    ''' opens the connection. After a failed open, gStatusMessage is copied into the ByRef
    ''' _errorMessage. After an exception, False is returned and _errorMessage is left as passed, so
    ''' the text is only in the log.
    ''' </summary>
    Public Function OpenDatabaseConnectionByDBName(Optional _databaseName As String = "", Optional ByRef _errorMessage As String = "") As Boolean
        Try
            Dim currentDateTime As DateTime = Nothing
            gLSConfig = New IxlaTraConfig
            gLSConfig.Load()

            ' Whatever ItemExists returns is stored straight into gDatabaseSchema, whose DbType
            ' GetLatestDateModifiedTable later uses to pick a lookup.
            gDatabaseSchema = gLSConfig.databases.ItemExists(_databaseName)
            If OpenDatabaseConnection() = False Then
                _errorMessage = gStatusMessage
                Return False
            End If
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: OpenDatabaseConnectionByDBName", gMyName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SQLServer goes through the same SqlClient lookup as Azure. An unlisted DbType, an
    ''' error, or no history row all return Nothing (DateTime.MinValue), so callers cannot tell
    ''' these cases apart.
    ''' </summary>
    Public Function GetLatestDateModifiedTable(_tableName As String) As DateTime
        Try
            Dim latestdateModified As DateTime = Nothing
            ' Each database type maps to its own lookup function; the Access, MySQL and Oracle
            ' lookups are separate from the SqlClient one.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    latestdateModified = GetLatestDateModifiedTableAccess(_tableName)
                Case DatabaseType.Azure
                    latestdateModified = GetLatestDateModifiedTableSql_Azure(_tableName)
                Case DatabaseType.SQLServer
                    latestdateModified = GetLatestDateModifiedTableSql_Azure(_tableName)
                Case DatabaseType.MySQL
                    latestdateModified = GetLatestDateModifiedTableMySQL(_tableName)
                Case DatabaseType.Oracle
                    latestdateModified = GetLatestDateModifiedTableOracle(_tableName)
            End Select
            Return latestdateModified
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTable", gMyName)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole history table through the shared oConnSQL and commandSQL, which this
    ''' function uses as they stand without opening anything. It returns the ModifiedDateTime of the
    ''' first row, in reader order, whose TableName equals the given name or its singular form. The
    ''' same value is stored in GlobalVariable.gLatestDatetime, which is set to Nothing when the
    ''' query itself fails.
    ''' </summary>
    Private Function GetLatestDateModifiedTableSql_Azure(_tableName As String) As DateTime
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            Dim latestModifiedTime As DateTime = Nothing
            Dim ModifiedDateTime As String = ""
            Dim latestdateModified As DateTime = Nothing
            ' Three plural names map to singular forms so either spelling in history matches. For
            ' "checks", rows named "checks" or "check" both qualify; any other name is compared
            ' only as given.
            Dim newTableName = _tableName
            If _tableName = "checks" Then
                newTableName = "check"
            ElseIf _tableName = "transactions" Then
                newTableName = "transaction"
            ElseIf _tableName = "currencies" Then
                newTableName = "currency"
            End If
            ' No WHERE or ORDER BY is used, so filtering happens row by row here and the first
            ' qualifying row the server returns decides the result.
            Dim sqlCommand = "SELECT * FROM history"
            commandSQL = New SqlClient.SqlCommand(sqlCommand, oConnSQL)
            reader = commandSQL.ExecuteReader()
            While reader.Read()
                ' A row that throws, such as one with an unparsable ModifiedDateTime, is logged
                ' and skipped, and the scan goes on to later rows for the same table.
                Try
                    If Not IsDBNull(reader("TableName")) Then
                        ' A matching row ends the scan even when its ModifiedDateTime is null, in
                        ' which case the result stays Nothing.
                        If reader("TableName") = _tableName Or reader("TableName") = newTableName Then
                            If Not IsDBNull(reader("ModifiedDateTime")) Then
                                ' DateTime.Parse reads the stored value using the current
                                ' culture's date format rules.
                                latestModifiedTime = DateTime.Parse(reader("ModifiedDateTime"))
                            Else
                                latestModifiedTime = Nothing
                            End If
                            Exit While
                        End If
                    End If
                Catch ex As Exception
                    glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableSql_Azure", gMyName)
                End Try
            End While
            ' Reached whether or not a row matched; when none did, latestModifiedTime is still
            ' Nothing and so is the global.
            GlobalVariable.gLatestDatetime = latestModifiedTime
            ' An open SqlDataReader keeps its connection busy for other commands, so the reader is
            ' closed on both the normal path and in the Catch when it was created.
            reader.Close()
            Return latestModifiedTime
        Catch ex As Exception
            GlobalVariable.gLatestDatetime = Nothing
            glog.LogEntry(gError, ex.Message + ". Method: GetLatestDateModifiedTableSql_Azure", gMyName)
            If reader IsNot Nothing Then reader.Close()
            Return Nothing
        End Try
    End Function
End Class
