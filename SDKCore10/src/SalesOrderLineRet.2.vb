''' <summary>
''' Holds one sales-order line as flat string fields, loads it from a database row and writes it as
''' a line-add or line-modify aggregate into the shared gXmlBuilder. SetDataFromDB fills the fields,
''' turning DBNull into an empty string (into -1 for SeqNum); CheckBeforeSend_ModRq can then append
''' validation text, and one of the BuildXml methods emits the elements. Throughout, an empty string
''' means "not set": the builders skip empty fields, write a reference's ListID in preference to its
''' FullName, and use CheckItemType to drop Quantity, Rate or Amount for some item types. Errors in
''' the loading, checking and building methods are caught, logged through glog and passed to
''' NewError rather than rethrown.
''' </summary>
Public Class SalesOrderLineRet

    ''' <summary>
    ''' Passed as the first argument of every NewError call in this class, so all errors from these
    ''' methods are recorded under this name.
    ''' </summary>
    Public Const TableNameQB As String = "SalesOrderLineRet"
    Public Const TableNameDB As String = "salesorderlineret"

    ''' <summary>
    ''' Every data field is a string that defaults to empty, and empty means "not set": each element
    ''' in both XML builders is written only when its field is non-empty, so numbers, flags and IDs
    ''' all travel as text until a QBFormat helper formats them.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' Loaded by SetDataFromDB but written by neither XML builder.
    ''' </summary>
    Public Invoiced As String = ""
    Public IsManuallyClosed As String = ""
    Public Other1 As String = ""
    Public Other2 As String = ""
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
    ''' The two parent keys and SeqNum are filled by SetDataFromDB and appear in neither XML
    ''' request; SeqNum uses -1 rather than an empty string to mean no value.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound, so any object that can be indexed by column name will do, and a column
    ''' missing from the row throws. Fields are overwritten in the order shown, so when a lookup
    ''' fails midway the fields before it hold the new row's values and the fields after it keep
    ''' whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' DBNull becomes an empty string; any other value is converted to String by the
            ' late-bound assignment, so numeric columns such as Quantity, Rate or Amount arrive as
            ' their text form.
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If

            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            ' The description column is "Description" for MySql and Oracle but "Desc"
            ' for PostgreSQL, SQLServer and Azure. A DbType outside these five leaves Desc holding whatever it
            ' held before the call.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.PostgreSQL
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
            End Select
            If IsDBNull(dr("Quantity")) Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("UnitOfMeasure")) Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = dr("UnitOfMeasure")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            End If
            If IsDBNull(dr("Rate")) Then
                Rate = ""
            Else
                Rate = dr("Rate")
            End If
            If IsDBNull(dr("RatePercent")) Then
                RatePercent = ""
            Else
                RatePercent = dr("RatePercent")
            End If
            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("InvSiteRef_ListID")) Then
                InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If
            If IsDBNull(dr("InvSiteRef_FullName")) Then
                InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If
            If IsDBNull(dr("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = dr("SerialNumber")
            End If
            If IsDBNull(dr("LotNumber")) Then
                LotNumber = ""
            Else
                LotNumber = dr("LotNumber")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("Invoiced")) Then
                Invoiced = ""
            Else
                Invoiced = dr("Invoiced")
            End If
            If IsDBNull(dr("IsManuallyClosed")) Then
                IsManuallyClosed = ""
            Else
                IsManuallyClosed = dr("IsManuallyClosed")
            End If
            If IsDBNull(dr("Other1")) Then
                Other1 = ""
            Else
                Other1 = dr("Other1")
            End If
            If IsDBNull(dr("Other2")) Then
                Other2 = ""
            Else
                Other2 = dr("Other2")
            End If
            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If
            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If
            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If
            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If
            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If
            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If
            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If
            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If
            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If
            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If
            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If
            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If
            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If
            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If
            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            End If
            ' SeqNum has its own handler so that a value that will not parse is only logged: it
            ' does not reach NewError, the fields read above stay set, and SeqNum keeps its
            ' previous value.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' Integer.Parse accepts only whole-number text: "3" gives 3, while "3.0" or
                    ' "abc" throws and lands in the inner Catch.
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Reached on the first column that fails; nothing after that column is read for this
            ' row.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
 
    ''' <summary>
    ''' Performs no checks, so BeforeSend comes back exactly as it was passed in.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' Appends instead of replacing, so text already gathered in BeforeSend by earlier
            ' checks is kept. An empty TxnLineID is the only condition tested, and it matters
            ' because BuildXml_ModRq writes TxnLineID only when it is non-empty.
            If TxnLineID = "" Then
                BeforeSend = BeforeSend & "To update a SalesOrderLineRet record, you have to provide a valid TxnLineID."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one SalesOrderLineAdd aggregate into the shared gXmlBuilder, adding to whatever that
    ''' builder already holds. Elements come out in the order these statements run, so moving a
    ''' block changes its position in the output.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            Dim DecQty As Decimal = 0
            Dim ItemType As Enumerations.qbTableName = Enumerations.qbTableName.None
            With gXmlBuilder
                ' Opened here and closed by the last statement of the With block; every element
                ' written in between, custom fields included, is nested inside it.
                .OpenAggregateOnly("SalesOrderLineAdd", "", "", "")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                        ' ItemType comes from whichever reference is actually sent. It decides
                        ' whether Quantity (ItemSalesTax) and Amount (ItemSubtotal) are left out
                        ' below.
                        ItemType = CheckItemType(ItemRef_ListID, "")
                    End If
                    ' The ListID = "" test makes FullName a fallback only: with ListID "A1" and a
                    ' FullName both set, only "A1" is written and only it is passed to
                    ' CheckItemType.
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                        ItemType = CheckItemType("", ItemRef_FullName)
                    End If
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then
                    .CreateElement("Desc", Desc)
                End If
                ' ItemType stays None when ItemRef is empty, so in that case Quantity and
                ' Amount are both still written.
                If ItemType <> Enumerations.qbTableName.ItemSalesTax Then
                    If Quantity <> "" Then
                        ' Decimal.Parse uses the current culture. Text it rejects throws, which
                        ' skips every later element and the closing EndAggregate, and goes
                        ' straight to the Catch below.
                        .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                    End If
                End If

                If UnitOfMeasure <> "" Then
                    .CreateElement("UnitOfMeasure", UnitOfMeasure)
                End If
                ' Rate wins over RatePercent: with Rate "10" and RatePercent "5" only Rate is
                ' sent, and RatePercent goes out only when Rate is empty. Both values are
                ' formatted by QBFormatPrice.
                If Rate <> "" Then
                    .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                ElseIf RatePercent <> "" Then
                    .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                End If
                ' ClassRef, InventorySiteRef, InventorySiteLocationRef and SalesTaxCodeRef follow
                ' the ItemRef pattern: each aggregate opens only when either of its parts is set,
                ' and its ListID is preferred over its FullName.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If
                If ItemType <> Enumerations.qbTableName.ItemSubtotal Then
                    ' The zero test compares strings, so exactly "0.00" is dropped, while "0",
                    ' "0.0" or "0.000" is still parsed and sent.
                    If Amount <> "" And Amount <> "0.00" Then
                        .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                    End If
                End If
                ' The InvSite field prefix maps to the element names InventorySiteRef here and
                ' InventorySiteLocationRef below.
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", InvSiteRef_ListID)
                    End If
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then
                        .CreateElement("FullName", InvSiteRef_FullName)
                    End If
                    .EndAggregate("InventorySiteRef")
                End If
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", InvSiteLocRef_ListID)
                    End If
                    If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", InvSiteLocRef_FullName)
                    End If
                    .EndAggregate("InventorySiteLocationRef")
                End If
                ' Only one of SerialNumber and LotNumber is sent; SerialNumber takes priority when
                ' both are set.
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                ElseIf LotNumber <> "" Then
                    .CreateElement("LotNumber", LotNumber)
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If IsManuallyClosed <> "" Then
                    ' The stored text is handed to QBFormatBoolean as it is, so the element
                    ' depends only on how that helper reads the value from the database.
                    .CreateElement("IsManuallyClosed", .QBFormatBoolean(IsManuallyClosed))
                End If
                If Other1 <> "" Then
                    .CreateElement("Other1", Other1)
                End If
                If Other2 <> "" Then
                    .CreateElement("Other2", Other2)
                End If
                ' The fifteen custom values are passed in order, and the loop then reads the
                ' shared gCustomFieldList. position counts from 1 while the list index counts from
                ' 0, so entry 0 goes out as position 1.
                CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
                For position As Integer = 1 To gCustomFieldList.Count
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next
                .EndAggregate("SalesOrderLineAdd")
            End With
        Catch ex As Exception
            ' Any exception, such as a parse failure, arrives here after part of the aggregate has
            ' already gone into gXmlBuilder; nothing already written is removed.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a SalesOrderLineMod. It differs from the add request in these ways: TxnLineID comes
    ''' first, Quantity is sent even for ItemSalesTax items, Rate is suppressed for ItemSalesTax,
    ''' and an Amount of "0.00" is sent.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim DecQty As Decimal = 0
            Dim ItemType As Enumerations.qbTableName = Enumerations.qbTableName.None

            With gXmlBuilder
                .OpenAggregateOnly("SalesOrderLineMod", "", "", "")

                ' Written first and skipped when empty; CheckBeforeSend_ModRq is the step that
                ' reports an empty TxnLineID.
                If TxnLineID <> "" Then
                    .CreateElement("TxnLineID", TxnLineID)
                End If
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                        ItemType = CheckItemType(ItemRef_ListID, "")
                    End If
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                        ItemType = CheckItemType("", ItemRef_FullName)
                    End If
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then
                    .CreateElement("Desc", Desc)
                End If
                ' Uses the same culture-dependent Decimal.Parse as the add request, so unparsable
                ' text ends the build at the Catch with the aggregate still open.
                If Quantity <> "" Then
                    .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                End If
                If UnitOfMeasure <> "" Then
                    .CreateElement("UnitOfMeasure", UnitOfMeasure)
                End If
                ' Only ItemSalesTax suppresses Rate and RatePercent. The add request never
                ' suppresses them.
                If ItemType <> Enumerations.qbTableName.ItemSalesTax Then
                    If Rate <> "" Then
                        .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                    ElseIf RatePercent <> "" Then
                        .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                    End If
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If
                ' ItemSubtotal lines still leave Amount out, as in the add request.
                If ItemType <> Enumerations.qbTableName.ItemSubtotal Then
                    If Amount <> "" Then
                        .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                    End If
                End If
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", InvSiteRef_ListID)
                    End If
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then
                        .CreateElement("FullName", InvSiteRef_FullName)
                    End If
                    .EndAggregate("InventorySiteRef")
                End If
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", InvSiteLocRef_ListID)
                    End If
                    If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", InvSiteLocRef_FullName)
                    End If
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                ElseIf LotNumber <> "" Then
                    .CreateElement("LotNumber", LotNumber)
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If IsManuallyClosed <> "" Then
                    .CreateElement("IsManuallyClosed", .QBFormatBoolean(IsManuallyClosed))
                End If
                If Other1 <> "" Then
                    .CreateElement("Other1", Other1)
                End If
                If Other2 <> "" Then
                    .CreateElement("Other2", Other2)
                End If

                ' The line aggregate closes straight after Other2, and no custom-field entries are
                ' written in the modify request.
                .EndAggregate("SalesOrderLineMod")
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one of the fifteen custom fields is non-empty. A field holding
    ''' only a space counts as data, because the test is a plain comparison with the empty string.
    ''' VB's Or does not short-circuit, so all fifteen comparisons run.
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean
        If CustomField1 <> "" Or CustomField2 <> "" Or CustomField3 <> "" Or CustomField4 <> "" Or
        CustomField5 <> "" Or CustomField6 <> "" Or CustomField7 <> "" Or CustomField8 <> "" Or
            CustomField9 <> "" Or CustomField10 <> "" Or CustomField11 <> "" Or CustomField12 <> "" Or
            CustomField13 <> "" Or CustomField14 <> "" Or CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
