''' <summary>
''' Holds one estimate line as public text fields, loads them from a database row and writes them
''' into the shared gXmlBuilder as an EstimateLineAdd or EstimateLineMod aggregate. Every text field
''' starts as "", and the loader turns each DBNull column into "", so an empty field means "no
''' value" everywhere. The builders write an element only for a non-empty field. The CheckBeforeSend
''' methods only append text to a string the caller passes in and build nothing. Most methods catch
''' their own exceptions, log them through glog and report them to NewError under TableNameQB
''' instead of rethrowing.
''' </summary>
Public Class EstimateLineRet
    ' Set values to empty string
    Sub New()
        ' Every string field starts as "" because the builders and CustomFieldsHaveData test each
        ' field with <> "", so a field nobody sets never produces an element.
        Me.TxnLineID = ""
        Me.ItemRef_ListID = ""
        Me.ItemRef_FullName = ""
        Me.Desc = ""
        Me.Quantity = ""
        Me.UnitOfMeasure = ""
        Me.OverrideUOMSetRef_ListID = ""
        Me.OverrideUOMSetRef_FullName = ""
        Me.Rate = ""
        Me.RatePercent = ""
        Me.ClassRef_ListID = ""
        Me.ClassRef_FullName = ""
        Me.Amount = ""
        Me.TaxAmount = ""
        Me.InvSiteRef_ListID = ""
        Me.InvSiteRef_FullName = ""
        Me.InvSiteLocRef_ListID = ""
        Me.InvSiteLocRef_FullName = ""
        Me.SalesTaxCodeRef_ListID = ""
        Me.SalesTaxCodeRef_FullName = ""
        Me.MarkupRate = ""
        Me.MarkupRatePercent = ""
        Me.Other1 = ""
        Me.Other2 = ""
        Me.CustomField1 = ""
        Me.CustomField2 = ""
        Me.CustomField3 = ""
        Me.CustomField4 = ""
        Me.CustomField5 = ""
        Me.CustomField6 = ""
        Me.CustomField7 = ""
        Me.CustomField8 = ""
        Me.CustomField9 = ""
        Me.CustomField10 = ""
        Me.CustomField11 = ""
        Me.CustomField12 = ""
        Me.CustomField13 = ""
        Me.CustomField14 = ""
        Me.CustomField15 = ""
        Me.PARENT_IDKEY = ""
        Me.GroupPARENT_IDKEY = ""
        ' -1 is also what SetDataFromDB stores for a DBNull SeqNum, so a new object and a row with
        ' no sequence number both read as -1.
        Me.SeqNum = -1
    End Sub
    ''' <summary>
    ''' Passed as the table argument of every NewError call in this class.
    ''' </summary>
    Public Const TableNameQB As String = "EstimateLineRet"
    Public Const TableNameDB As String = "estimatelineret"

    ''' <summary>
    ''' Amounts, quantities and rates are kept as text too; the builders call Decimal.Parse on
    ''' Quantity, Rate, RatePercent, Amount, MarkupRate and MarkupRatePercent only when that field
    ''' is non-empty.
    ''' </summary>
    Public TxnLineID As String
    Public ItemRef_ListID As String
    Public ItemRef_FullName As String
    Public Desc As String
    Public Quantity As String
    Public UnitOfMeasure As String
    Public OverrideUOMSetRef_ListID As String
    Public OverrideUOMSetRef_FullName As String
    Public Rate As String
    Public RatePercent As String
    Public ClassRef_ListID As String
    Public ClassRef_FullName As String
    Public Amount As String
    Public TaxAmount As String
    Public InvSiteRef_ListID As String
    Public InvSiteRef_FullName As String
    Public InvSiteLocRef_ListID As String
    Public InvSiteLocRef_FullName As String
    Public SalesTaxCodeRef_ListID As String
    Public SalesTaxCodeRef_FullName As String
    Public MarkupRate As String
    Public MarkupRatePercent As String
    Public Other1 As String
    Public Other2 As String

    ''' <summary>
    ''' The fifteen custom fields are handed together to CustomFieldsListMaker only in
    ''' BuildXml_AddRq, and are tested as a group by CustomFieldsHaveData.
    ''' </summary>
    Public CustomField1 As String
    Public CustomField2 As String
    Public CustomField3 As String
    Public CustomField4 As String
    Public CustomField5 As String
    Public CustomField6 As String
    Public CustomField7 As String
    Public CustomField8 As String
    Public CustomField9 As String
    Public CustomField10 As String
    Public CustomField11 As String
    Public CustomField12 As String
    Public CustomField13 As String
    Public CustomField14 As String
    Public CustomField15 As String

    ''' <summary>
    ''' Loaded from the PARENT_IDKEY and GroupPARENT_IDKEY columns; neither builder writes them.
    ''' </summary>
    Public PARENT_IDKEY As String
    Public GroupPARENT_IDKEY As String
    ''' <summary>
    ''' The only numeric field; neither builder sends it.
    ''' </summary>
    Public SeqNum As Integer

#Region "Database Functions"

    ''' <summary>
    ''' dr is late-bound, so any object with an Item(name) accessor works, such as a DataRow or a
    ''' data record; a DBNull column becomes "" and any other value is converted to String on
    ''' assignment. Columns are read in the order below, so if one is missing the exception jumps to
    ''' the outer Catch, leaving earlier fields overwritten and later ones with their previous
    ''' values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr.Item("TxnLineID")
            End If
            If IsDBNull(dr.Item("ItemRef_ListID")) = True Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr.Item("ItemRef_ListID")
            End If
            If IsDBNull(dr.Item("ItemRef_FullName")) = True Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr.Item("ItemRef_FullName")
            End If

            ' The description column is named "Desc" for SQL Server and Access, but
            ' "Description" for MySQL, Oracle and PostgreSQL. Any other DbType leaves Desc unchanged.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL
                    ' The MySQL, Oracle and PostgreSQL branches all read a column named
                    ' "Description"; a row that has only a "Desc" column throws on this lookup and
                    ' ends in the outer Catch with the rest of the fields not loaded.
                    If IsDBNull(dr.Item("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr.Item("Description")
                    End If

                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr.Item("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr.Item("Description")
                    End If

                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr.Item("Desc")) = True Then
                        Desc = ""
                    Else
                        Desc = dr.Item("Desc")
                    End If

                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr.Item("Desc")) = True Then
                        Desc = ""
                    Else
                        Desc = dr.Item("Desc")
                    End If

                Case Enumerations.DatabaseType.PostgreSQL
                    If IsDBNull(dr.Item("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr.Item("Description")
                    End If
            End Select

            ' Each remaining column follows the same pattern: DBNull maps to "", which the
            ' builders then skip, so a null Rate in the table results in no Rate element.
            If IsDBNull(dr.Item("Quantity")) = True Then
                Quantity = ""
            Else
                Quantity = dr.Item("Quantity")
            End If
            If IsDBNull(dr.Item("UnitOfMeasure")) = True Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = dr.Item("UnitOfMeasure")
            End If
            If IsDBNull(dr.Item("OverrideUOMSetRef_ListID")) = True Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = dr.Item("OverrideUOMSetRef_ListID")
            End If
            If IsDBNull(dr.Item("OverrideUOMSetRef_FullName")) = True Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = dr.Item("OverrideUOMSetRef_FullName")
            End If
            If IsDBNull(dr.Item("Rate")) = True Then
                Rate = ""
            Else
                Rate = dr.Item("Rate")
            End If
            If IsDBNull(dr.Item("RatePercent")) = True Then
                RatePercent = ""
            Else
                RatePercent = dr.Item("RatePercent")
            End If
            If IsDBNull(dr.Item("ClassRef_ListID")) = True Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr.Item("ClassRef_ListID")
            End If
            If IsDBNull(dr.Item("ClassRef_FullName")) = True Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr.Item("ClassRef_FullName")
            End If
            If IsDBNull(dr.Item("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr.Item("Amount")
            End If
            If IsDBNull(dr.Item("TaxAmount")) = True Then
                TaxAmount = ""
            Else
                TaxAmount = dr.Item("TaxAmount")
            End If
            If IsDBNull(dr.Item("InvSiteRef_ListID")) = True Then
                InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr.Item("InvSiteRef_ListID")
            End If
            If IsDBNull(dr.Item("InvSiteRef_FullName")) = True Then
                InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr.Item("InvSiteRef_FullName")
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_ListID")) = True Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr.Item("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_FullName")) = True Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr.Item("InvSiteLocRef_FullName")
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_ListID")) = True Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr.Item("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_FullName")) = True Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr.Item("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr.Item("MarkupRate")) = True Then
                MarkupRate = ""
            Else
                MarkupRate = dr.Item("MarkupRate")
            End If
            If IsDBNull(dr.Item("MarkupRatePercent")) = True Then
                MarkupRatePercent = ""
            Else
                MarkupRatePercent = dr.Item("MarkupRatePercent")
            End If
            If IsDBNull(dr.Item("Other1")) = True Then
                Other1 = ""
            Else
                Other1 = dr.Item("Other1")
            End If
            If IsDBNull(dr.Item("Other2")) = True Then
                Other2 = ""
            Else
                Other2 = dr.Item("Other2")
            End If
            If IsDBNull(dr.Item("CustomField1")) = True Then
                CustomField1 = ""
            Else
                CustomField1 = dr.Item("CustomField1")
            End If
            If IsDBNull(dr.Item("CustomField2")) = True Then
                CustomField2 = ""
            Else
                CustomField2 = dr.Item("CustomField2")
            End If
            If IsDBNull(dr.Item("CustomField3")) = True Then
                CustomField3 = ""
            Else
                CustomField3 = dr.Item("CustomField3")
            End If
            If IsDBNull(dr.Item("CustomField4")) = True Then
                CustomField4 = ""
            Else
                CustomField4 = dr.Item("CustomField4")
            End If
            If IsDBNull(dr.Item("CustomField5")) = True Then
                CustomField5 = ""
            Else
                CustomField5 = dr.Item("CustomField5")
            End If
            If IsDBNull(dr.Item("CustomField6")) = True Then
                CustomField6 = ""
            Else
                CustomField6 = dr.Item("CustomField6")
            End If
            If IsDBNull(dr.Item("CustomField7")) = True Then
                CustomField7 = ""
            Else
                CustomField7 = dr.Item("CustomField7")
            End If
            If IsDBNull(dr.Item("CustomField8")) = True Then
                CustomField8 = ""
            Else
                CustomField8 = dr.Item("CustomField8")
            End If
            If IsDBNull(dr.Item("CustomField9")) = True Then
                CustomField9 = ""
            Else
                CustomField9 = dr.Item("CustomField9")
            End If
            If IsDBNull(dr.Item("CustomField10")) = True Then
                CustomField10 = ""
            Else
                CustomField10 = dr.Item("CustomField10")
            End If
            If IsDBNull(dr.Item("CustomField11")) = True Then
                CustomField11 = ""
            Else
                CustomField11 = dr.Item("CustomField11")
            End If
            If IsDBNull(dr.Item("CustomField12")) = True Then
                CustomField12 = ""
            Else
                CustomField12 = dr.Item("CustomField12")
            End If
            If IsDBNull(dr.Item("CustomField13")) = True Then
                CustomField13 = ""
            Else
                CustomField13 = dr.Item("CustomField13")
            End If
            If IsDBNull(dr.Item("CustomField14")) = True Then
                CustomField14 = ""
            Else
                CustomField14 = dr.Item("CustomField14")
            End If
            If IsDBNull(dr.Item("CustomField15")) = True Then
                CustomField15 = ""
            Else
                CustomField15 = dr.Item("CustomField15")
            End If
            If IsDBNull(dr.Item("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr.Item("PARENT_IDKEY")
            End If
            If IsDBNull(dr.Item("GroupPARENT_IDKEY")) = True Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr.Item("GroupPARENT_IDKEY")
            End If

            ' Nested Try so that a bad SeqNum, such as "1.5" or "" which Integer.Parse rejects, or
            ' a missing SeqNum column, is only logged here. SeqNum then keeps its earlier value
            ' (-1 on a new object), and NewError is not called because the outer Catch is never
            ' reached.
            Try
                If IsDBNull(dr.Item("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr.Item("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Reached when any earlier column lookup or conversion fails; the object stays partly
            ' loaded and the caller gets no exception.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. EstimateLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "QB Functions"

    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. EstimateLineRet", gMyName, False)
            ' Appends the exception text to whatever the caller already collected, with no
            ' separator.
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' A modify request has to identify the existing line, so an empty TxnLineID appends a message;
    ''' a non-empty one leaves BeforeSend exactly as it came in. Messages are concatenated without a
    ''' separator, so checks run on several lines in a row join into one string.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If TxnLineID = "" Then
                BeforeSend = BeforeSend & "To update an EstimateLineRet, you need to enter a TxnLineID."
            End If
        Catch ex As Exception
            ' The log text here reads ".Method :" rather than ". Method:" as in the other
            ' handlers, which matters when filtering the log.
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. EstimateLineRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

#Region "Build XML"
    ''' <summary>
    ''' Writes one EstimateLineAdd aggregate into gXmlBuilder; child elements come out in the fixed
    ''' order of this code, each optional one only when its field is non-empty. A Decimal.Parse
    ''' failure jumps to the Catch before the closing EndAggregate call, so the aggregate opened
    ''' here is not closed by this method.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try

            Dim anItem As String
            Dim qbType As Enumerations.qbTableName = Nothing

            ' None stays in place when no ItemRef is given, which lets Quantity and Rate pass the
            ' sales-tax checks below.
            qbType = Enumerations.qbTableName.None
            With gXmlBuilder

                .OpenAggregateOnly("EstimateLineAdd", "", "", "")
                ' ListID wins over FullName: with ListID "A1" and FullName "Labor" only the ListID
                ' element is written and CheckItemType gets ("A1", ""). FullName is written, and
                ' passed to CheckItemType, only when ListID is empty.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                        qbType = CheckItemType(ItemRef_ListID, "")
                    End If
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                        qbType = CheckItemType("", ItemRef_FullName)
                    End If
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)

                ' When CheckItemType reports ItemSalesTax, Quantity is left out even if set; for
                ' any other result, None included, a non-empty Quantity is parsed and sent.
                If qbType <> Enumerations.qbTableName.ItemSalesTax Then
                    ' Decimal.Parse follows the current culture, so the stored text must use that
                    ' culture's decimal separator or the parse throws and the build ends in the
                    ' Catch.
                    If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                End If

                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)

                ' Same item-type gate for the rate. Rate takes priority: Rate "12.50" with
                ' RatePercent "10" sends only Rate, while Rate "" with RatePercent "10" sends a
                ' RatePercent element.
                If qbType <> Enumerations.qbTableName.ItemSalesTax Then
                    If Rate <> "" Then
                        .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                    Else
                        If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                    End If
                End If

                ' The Class, InventorySite, InventorySiteLocation and SalesTaxCode references
                ' follow the ItemRef rule: the aggregate opens if either field is set and FullName
                ' is written only when ListID is empty, but none of them calls CheckItemType.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' Amount goes through QBFormatDecimalTotal, while Rate and MarkupRate use
                ' QBFormatPrice and quantity and percentages use QBFormatDecimal.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' MarkupRate wins over MarkupRatePercent the same way Rate wins over RatePercent,
                ' but this pair is not gated by the item type, so it is sent even for a sales-tax
                ' item.
                If MarkupRate <> "" Then
                    .CreateElement("MarkupRate", .QBFormatPrice(Decimal.Parse(MarkupRate)))
                Else
                    If MarkupRatePercent <> "" Then .CreateElement("MarkupRatePercent", .QBFormatDecimal(Decimal.Parse(MarkupRatePercent)))
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)

                ' Add data ext to AddRq
                CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
                ' position runs from 1 to Count while the list is indexed at position - 1: with
                ' three entries the calls get entries 0, 1, 2 paired with positions 1, 2, 3, and
                ' with Count 0 the body never runs.
                For position As Integer = 1 To gCustomFieldList.Count
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next

                .EndAggregate("EstimateLineAdd")
            End With
        Catch ex As Exception
            ' Logs and reports under the name BuildXmlAddRq, without the underscore, so log
            ' searches must use that spelling.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. EstimateLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same element order and rules as BuildXml_AddRq, inside EstimateLineMod and led by
    ''' TxnLineID; this method makes no CustomFieldsListMaker or data-extension calls.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim qbType As Enumerations.qbTableName = Nothing

            qbType = Enumerations.qbTableName.None
            With gXmlBuilder

                .OpenAggregateOnly("EstimateLineMod", "", "", "")
                ' Written only when present; the aggregate is still built without it, and
                ' CheckBeforeSend_ModRq is the method that reports an empty TxnLineID.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                        qbType = CheckItemType(ItemRef_ListID, "")
                    End If
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                        qbType = CheckItemType("", ItemRef_FullName)
                    End If
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)

                ' Sales-tax items again drop Quantity, Rate and RatePercent; qbType is set by the
                ' ItemRef block just above, so moving these checks ahead of it would make them
                ' always see None.
                If qbType <> Enumerations.qbTableName.ItemSalesTax Then
                    If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                End If
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)

                If qbType <> Enumerations.qbTableName.ItemSalesTax Then
                    If Rate <> "" Then
                        .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                    Else
                        If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                    End If
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' A non-numeric Amount such as "n/a" makes Decimal.Parse throw, ending the build
                ' in the Catch with EstimateLineMod still open and the remaining elements
                ' unwritten.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' Same priority as in BuildXml_AddRq: MarkupRatePercent is sent only when
                ' MarkupRate is "".
                If MarkupRate <> "" Then
                    .CreateElement("MarkupRate", .QBFormatPrice(Decimal.Parse(MarkupRate)))
                Else
                    If MarkupRatePercent <> "" Then .CreateElement("MarkupRatePercent", .QBFormatDecimal(Decimal.Parse(MarkupRatePercent)))
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)

                .EndAggregate("EstimateLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. EstimateLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Returns True as soon as any one of the fifteen custom fields is non-empty, and False only
    ''' when all fifteen are "", as they are right after the constructor; unlike the other methods
    ''' here it has no Try and logs nothing.
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean
        If CustomField1 <> "" Or CustomField2 <> "" Or CustomField3 <> "" Or CustomField4 <> "" Or CustomField5 <> "" _
            Or CustomField6 <> "" Or CustomField7 <> "" Or CustomField8 <> "" Or CustomField9 <> "" Or CustomField10 <> "" _
            Or CustomField11 <> "" Or CustomField12 <> "" Or CustomField13 <> "" Or CustomField14 <> "" Or CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region ' QB


End Class
