' Holds one item line of a transaction as strings, fills it from a database row and writes it out
' as an ItemLineMod or ItemLineAdd XML aggregate. SetDataFromDB reads the row,
' CheckBeforeSend_ModRq adds a validation message before an update, and the two BuildXml methods
' write elements into the shared gXmlBuilder. Which column is read and which elements are written
' depend on globals: gDatabaseSchema.DbType, gQBVersion,
' Preferences.IsMultiLocationInventoryEnabled and GlobalVariable.gCurrentTableNameDB. Exceptions
' are not rethrown; each method logs them through glog and records them with NewError.
Imports System.Data.SqlClient
Imports Enumerations
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Every field is a String that starts as "", and "" means "not set". Each builder method tests for
''' "" and leaves that element out, so a field left empty never appears in the request.
''' </summary>
Public Class ItemLineRet
    ''' <summary>
    ''' TableNameQB is the source name that each Catch block here passes to NewError.
    ''' </summary>
    Public Const TableNameQB As String = "ItemLineRet"
    Public Const TableNameDB As String = "itemlineret"
    ''' <summary>
    ''' An update is rejected by CheckBeforeSend_ModRq when this is empty. It is the first element
    ''' of ItemLineMod and is never written by BuildXml_AddRq.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    ''' <summary>
    ''' The two inventory site references are written only when gQBVersion is above 9,
    ''' multi-location inventory is enabled and the current table is "bill" or "itemreceipt". In
    ''' every other case they are loaded but not sent.
    ''' </summary>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""

    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public [Desc] As String = ""
    ''' <summary>
    ''' Quantity, Cost and Amount are kept as text and parsed with Decimal.Parse only while the XML
    ''' is built. Text that does not parse throws there, and the rest of that line is not written.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Cost As String = ""
    Public Amount As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' These two fields are used only by BuildXml_AddRq. Both set gives a LinkToTxn block, and both
    ''' empty gives an ItemRef block. If only one is set, neither block is written.
    ''' </summary>
    Public LinkedTxnID As String = ""
    Public LinkedTxnLineID As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    ''' <summary>
    ''' Both parent keys are loaded from the row, but neither builder writes them to the XML.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 stands for "no sequence number", both as the default and when the column is null.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late bound and indexed by column name, so any row object with a string indexer works.
    ''' Each null column becomes "" and each other value is converted to String on assignment. A
    ''' missing column throws into the outer Catch, and every field after it keeps its earlier
    ''' value.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' For example, a null TxnLineID gives "", and a value "ABC-1" is copied as is. The
            ' same pattern is repeated for each column below.
            If (IsDBNull(dr("TxnLineID"))) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If (IsDBNull(dr("ItemRef_ListID"))) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If (IsDBNull(dr("ItemRef_FullName"))) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            If (IsDBNull(dr("SalesRepRef_ListID"))) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If (IsDBNull(dr("SalesRepRef_FullName"))) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            If (IsDBNull(dr("InvSiteRef_ListID"))) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If (IsDBNull(dr("InvSiteRef_FullName"))) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If (IsDBNull(dr("InvSiteLocRef_ListID"))) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If (IsDBNull(dr("InvSiteLocRef_FullName"))) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")

            If (IsDBNull(dr("SerialNumber"))) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If (IsDBNull(dr("LotNumber"))) Then LotNumber = "" Else LotNumber = dr("LotNumber")

            ' The description column has a different name per database type. PostgreSQL and SQLServer
            ' use "Desc", while CSV, MySQL and Oracle use "Description". Any other DbType leaves
            ' Desc unchanged, because there is no Case Else.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.PostgreSQL
                    If (IsDBNull(dr("Desc"))) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case DatabaseType.SQLServer
                    If (IsDBNull(dr("Desc"))) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case DatabaseType.Oracle
                    If (IsDBNull(dr("Description"))) Then [Desc] = "" Else [Desc] = dr("Description")
                Case DatabaseType.CSV
                    If (IsDBNull(dr("Description"))) Then [Desc] = "" Else [Desc] = dr("Description")
                Case DatabaseType.MySQL
                    If (IsDBNull(dr("Description"))) Then [Desc] = "" Else [Desc] = dr("Description")
            End Select

            ' A numeric column is stored as its string form. The builders parse it back with
            ' Decimal.Parse, which uses the current culture.
            If (IsDBNull(dr("Quantity"))) Then Quantity = "" Else Quantity = dr("Quantity")
            If (IsDBNull(dr("UnitOfMeasure"))) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If (IsDBNull(dr("OverrideUOMSetRef_ListID"))) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If (IsDBNull(dr("OverrideUOMSetRef_FullName"))) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If (IsDBNull(dr("Cost"))) Then Cost = "" Else Cost = dr("Cost")
            If (IsDBNull(dr("Amount"))) Then Amount = "" Else Amount = dr("Amount")
            If (IsDBNull(dr("CustomerRef_ListID"))) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If (IsDBNull(dr("CustomerRef_FullName"))) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If (IsDBNull(dr("ClassRef_ListID"))) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If (IsDBNull(dr("ClassRef_FullName"))) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If (IsDBNull(dr("SalesTaxCodeRef_ListID"))) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If (IsDBNull(dr("SalesTaxCodeRef_FullName"))) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If (IsDBNull(dr("BillableStatus"))) Then BillableStatus = "" Else BillableStatus = dr("BillableStatus")
            If (IsDBNull(dr("LinkedTxnID"))) Then LinkedTxnID = "" Else LinkedTxnID = dr("LinkedTxnID")
            If (IsDBNull(dr("LinkedTxnLineID"))) Then LinkedTxnLineID = "" Else LinkedTxnLineID = dr("LinkedTxnLineID")

            ' All fifteen custom fields are read here, but neither builder writes them.
            If (IsDBNull(dr("CustomField1"))) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If (IsDBNull(dr("CustomField2"))) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If (IsDBNull(dr("CustomField3"))) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If (IsDBNull(dr("CustomField4"))) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If (IsDBNull(dr("CustomField5"))) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If (IsDBNull(dr("CustomField6"))) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If (IsDBNull(dr("CustomField7"))) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If (IsDBNull(dr("CustomField8"))) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If (IsDBNull(dr("CustomField9"))) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If (IsDBNull(dr("CustomField10"))) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If (IsDBNull(dr("CustomField11"))) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If (IsDBNull(dr("CustomField12"))) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If (IsDBNull(dr("CustomField13"))) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If (IsDBNull(dr("CustomField14"))) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If (IsDBNull(dr("CustomField15"))) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If (IsDBNull(dr("PARENT_IDKEY"))) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If (IsDBNull(dr("GroupPARENT_IDKEY"))) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' The inner Try keeps a bad SeqNum from reaching the outer handler. It is logged only,
            ' without NewError, and SeqNum keeps its previous value. For example, "3" gives 3,
            ' while "3.5" fails Integer.Parse and is only logged.
            Try
                If (IsDBNull(dr("SeqNum"))) Then SeqNum = -1 Else SeqNum = Integer.Parse(CStr(dr("SeqNum")))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try


        Catch ex As Exception
            ' This is reached for any failure above, such as a missing column.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' BeforeSend is passed ByRef and only appended to, so the caller can collect messages from
    ''' many lines and treat an empty result as passing. The message has no separator, so texts from
    ''' several lines run together.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' This is the only rule checked before an update.
            If (TxnLineID = "") Then BeforeSend += "To update an ItemLineRet, you need to enter a TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemLineRet", gMyName, False)
            BeforeSend += ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one ItemLineMod aggregate into gXmlBuilder. The blocks appear in a fixed order, so
    ''' moving one changes the element order in the request. Unlike BuildXml_AddRq, it writes
    ''' TxnLineID, writes ItemRef whenever either item field is set, and never writes LinkToTxn.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                ' Every exit from the Try after this point must reach EndAggregate("ItemLineMod")
                ' for the aggregate to be closed.
                .OpenAggregateOnly("ItemLineMod", "", "", "")
                If (TxnLineID <> "") Then .CreateElement("TxnLineID", TxnLineID)
                ' The reference block is opened when either part is set. Inside it, ListID wins:
                ' with both set, only ListID is written, and FullName is used only when ListID is
                ' empty. The same pattern is used for every reference below.
                If (ItemRef_ListID <> "" Or ItemRef_FullName <> "") Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If (ItemRef_ListID <> "") Then .CreateElement("ListID", ItemRef_ListID)
                    If ((ItemRef_FullName <> "") And (ItemRef_ListID = "")) Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                ' Both version gates compare against gQBVersion: above 9 for the site references
                ' here, and above 6 for UnitOfMeasure. For example, at version 8 the site
                ' references are left out but UnitOfMeasure is written.
                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        ' gCurrentTableNameDB is compared in lowercase, so it must hold the
                        ' lowercase table name for these blocks to be written.
                        If GlobalVariable.gCurrentTableNameDB = "bill" Or GlobalVariable.gCurrentTableNameDB = "itemreceipt" Then
                            If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                                .OpenAggregateOnly("InventorySiteRef", "", "", "")
                                If (InvSiteRef_ListID <> "") Then .CreateElement("ListID", InvSiteRef_ListID)
                                If ((InvSiteRef_FullName <> "") And (InvSiteRef_ListID = "")) Then .CreateElement("FullName", InvSiteRef_FullName)
                                .EndAggregate("InventorySiteRef")
                            End If
                            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                                .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                                If (InvSiteLocRef_ListID <> "") Then .CreateElement("ListID", InvSiteLocRef_ListID)
                                If ((InvSiteLocRef_FullName <> "") And (InvSiteLocRef_ListID = "")) Then .CreateElement("FullName", InvSiteLocRef_FullName)
                                .EndAggregate("InventorySiteLocationRef")
                            End If
                        End If

                    End If
                End If

                ' Serial and lot numbers are written only for these four tables. For any other
                ' current table they are dropped even when set.
                If (GlobalVariable.gCurrentTableNameDB = "bill" Or GlobalVariable.gCurrentTableNameDB = "itemreceipt" Or GlobalVariable.gCurrentTableNameDB = "creditcardcharge" Or GlobalVariable.gCurrentTableNameDB = "check") Then

                    If (SerialNumber <> "") Then .CreateElement("SerialNumber", SerialNumber)
                    If (LotNumber <> "") Then .CreateElement("LotNumber", LotNumber)
                End If
                ' The second test repeats the first, so Desc is written only when it is non-empty.
                If ([Desc] <> "") Then If ([Desc] <> "") Then .CreateElement("Desc", [Desc])
                ' Quantity, Cost and Amount go through three different builder formatters:
                ' QBFormatDecimal, QBFormatPrice and QBFormatDecimalTotal. The same field always
                ' uses the same formatter in both builders.
                If (Quantity <> "") Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If gQBVersion > 6 Then If (UnitOfMeasure <> "") Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                If (Cost <> "") Then .CreateElement("Cost", .QBFormatPrice(Decimal.Parse(Cost)))
                ' An Amount such as "12.5" is parsed to 12.5D and then formatted by
                ' QBFormatDecimalTotal before it is written.
                If (Amount <> "") Then .CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If (CustomerRef_ListID <> "" Or CustomerRef_FullName <> "") Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If (CustomerRef_ListID <> "") Then .CreateElement("ListID", CustomerRef_ListID)
                    If ((CustomerRef_FullName <> "") And (CustomerRef_ListID = "")) Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If (ClassRef_ListID <> "" Or ClassRef_FullName <> "") Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If (ClassRef_ListID <> "") Then .CreateElement("ListID", ClassRef_ListID)
                    If ((ClassRef_FullName <> "") And (ClassRef_ListID = "")) Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If (SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "") Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If (SalesTaxCodeRef_ListID <> "") Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If ((SalesTaxCodeRef_FullName <> "") And (SalesTaxCodeRef_ListID = "")) Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' BillableStatus is passed through as stored, with no check on its value.
                If (BillableStatus <> "") Then .CreateElement("BillableStatus", BillableStatus)
                If (SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "") Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If (SalesRepRef_ListID <> "") Then .CreateElement("ListID", SalesRepRef_ListID)
                    If ((SalesRepRef_FullName <> "") And (SalesRepRef_ListID = "")) Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' This close is reached only if nothing above threw.
                .EndAggregate("ItemLineMod")
            End With
        Catch ex As Exception
            ' A failure inside the With block, such as Decimal.Parse on bad text, lands here.
            ' Elements already written stay in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ItemLineAdd aggregate. Its blocks follow the same order and rules as
    ''' BuildXml_ModRq, except that there is no TxnLineID, ItemRef depends on the link fields, and
    ''' LinkToTxn is written after BillableStatus.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("ItemLineAdd", "", "", "")
                ' ItemRef is written only when both link fields are empty. For example,
                ' LinkedTxnID "T1" with LinkedTxnLineID "" suppresses ItemRef here and also fails
                ' the LinkToTxn test below.
                If (LinkedTxnID = "" And LinkedTxnLineID = "") Then
                    If (ItemRef_ListID <> "" Or ItemRef_FullName <> "") Then
                        .OpenAggregateOnly("ItemRef", "", "", "")
                        If (ItemRef_ListID <> "") Then .CreateElement("ListID", ItemRef_ListID)
                        If ((ItemRef_FullName <> "") And (ItemRef_ListID = "")) Then .CreateElement("FullName", ItemRef_FullName)
                        .EndAggregate("ItemRef")
                    End If
                End If

                If gQBVersion > 9 Then
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If GlobalVariable.gCurrentTableNameDB = "bill" Or GlobalVariable.gCurrentTableNameDB = "itemreceipt" Then
                            If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                                .OpenAggregateOnly("InventorySiteRef", "", "", "")
                                If (InvSiteRef_ListID <> "") Then .CreateElement("ListID", InvSiteRef_ListID)
                                If ((InvSiteRef_FullName <> "") And (InvSiteRef_ListID = "")) Then .CreateElement("FullName", InvSiteRef_FullName)
                                .EndAggregate("InventorySiteRef")
                            End If
                            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                                .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                                If (InvSiteLocRef_ListID <> "") Then .CreateElement("ListID", InvSiteLocRef_ListID)
                                If ((InvSiteLocRef_FullName <> "") And (InvSiteLocRef_ListID = "")) Then .CreateElement("FullName", InvSiteLocRef_FullName)
                                .EndAggregate("InventorySiteLocationRef")
                            End If
                        End If

                    End If
                End If

                ' This uses the same four-table filter as BuildXml_ModRq, so serial and lot
                ' numbers are handled the same way for adds and updates.
                If (GlobalVariable.gCurrentTableNameDB = "bill" Or GlobalVariable.gCurrentTableNameDB = "itemreceipt" Or GlobalVariable.gCurrentTableNameDB = "creditcardcharge" Or GlobalVariable.gCurrentTableNameDB = "check") Then

                    If (SerialNumber <> "") Then .CreateElement("SerialNumber", SerialNumber)
                    If (LotNumber <> "") Then .CreateElement("LotNumber", LotNumber)
                End If
                If ([Desc] <> "") Then If ([Desc] <> "") Then .CreateElement("Desc", [Desc])
                ' The same parsing applies here: a non-numeric Quantity throws, and the rest of
                ' this line is not written.
                If (Quantity <> "") Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If gQBVersion > 6 Then If (UnitOfMeasure <> "") Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                If (Cost <> "") Then .CreateElement("Cost", .QBFormatPrice(Decimal.Parse(Cost)))
                If (Amount <> "") Then .CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If (CustomerRef_ListID <> "" Or CustomerRef_FullName <> "") Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If (CustomerRef_ListID <> "") Then .CreateElement("ListID", CustomerRef_ListID)
                    If ((CustomerRef_FullName <> "") And (CustomerRef_ListID = "")) Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If (ClassRef_ListID <> "" Or ClassRef_FullName <> "") Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If (ClassRef_ListID <> "") Then .CreateElement("ListID", ClassRef_ListID)
                    If ((ClassRef_FullName <> "") And (ClassRef_ListID = "")) Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If (SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "") Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If (SalesTaxCodeRef_ListID <> "") Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If ((SalesTaxCodeRef_FullName <> "") And (SalesTaxCodeRef_ListID = "")) Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If (BillableStatus <> "") Then .CreateElement("BillableStatus", BillableStatus)
                ' The link is written only when both IDs are present, and both are written without
                ' further checks.
                If (LinkedTxnID <> "" And LinkedTxnLineID <> "") Then
                    .OpenAggregateOnly("LinkToTxn", "", "", "")
                    .CreateElement("TxnID", LinkedTxnID)
                    .CreateElement("TxnLineID", LinkedTxnLineID)
                    .EndAggregate("LinkToTxn")
                End If
                If (SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "") Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If (SalesRepRef_ListID <> "") Then .CreateElement("ListID", SalesRepRef_ListID)
                    If ((SalesRepRef_FullName <> "") And (SalesRepRef_ListID = "")) Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' This closes the aggregate opened at the start of the method, and is reached only
                ' when no exception occurred.
                .EndAggregate("ItemLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message, "")
        End Try
    End Sub
End Class
