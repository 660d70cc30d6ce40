''' <summary>
''' One invoice line held entirely as strings; an empty string means "not set" and is left out of
''' the XML, and SeqNum uses -1 for the same purpose.
''' </summary>
Public Class InvoiceLineRet
    'Keep all comments in this region for the primary RET classes
    '	<TABLE>Invoice
    '   <col>TxnLineID</col>
    '				<desc>QBXML element name InvoiceLineRet.TxnLineID. Number. Optional. ReturnOnly. Same ID used in qbXML >= v2.0.</desc>
    '   <col>ItemRef_ListID</col>
    '       * <col>ItemRef_FullName</col>
    '				<desc>QBXML aggregate name InvoiceLineRet.ItemRef. ListID. Optional. FullName. Optional.				 ***Below this line - for versions 2.0 and greater only!***</desc>
    '   <col>Desc</col>
    '				<desc>QBXML element name InvoiceLineRet.Desc. String. Optional</desc>
    '   <col>Quantity</col>
    '				<desc>QBXML element name InvoiceLineRet.Quantity. Number. Optional</desc>
    '   <col>UnitOfMeasure</col>
    '				<desc>QBXML element name InvoiceLineRet.UnitOfMeasure. String. Optional</desc>
    '   <col>OverrideUOMSetRef_ListID</col>
    '       * <col>OverrideUOMSetRef_FullName</col>
    '				<desc>QBXML aggregate name InvoiceLineRet.OverrideUOMSetRef. ListID. Mandatory. FullName. Optional</desc>
    '   <col>Rate</col>
    '				<desc>QBXML element name InvoiceLineRet.Rate. Number. Optional</desc>
    '   <col>RatePercent</col>
    '				<desc>QBXML element name InvoiceLineRet.RatePercent. Number. Optional</desc>
    '   <col>ClassRef_ListID</col>
    '       * <col>ClassRef_FullName</col>
    '				<desc>QBXML aggregate name InvoiceLineRet.ClassRef. ListID. Optional. FullName. Optional						 ***Above this line - for versions 2.0 and greater only!***</desc>
    '   <col>Amount</col>
    '				<desc>QBXML element name InvoiceLineRet.Amount. Number. Optional</desc>
    Public Const TableNameQB = "InvoiceLineRet"
    Public Const TableNameDB = "invoicelineret"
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
    '<col>TaxAmount</col>
    '<desc>QBXML element name InvoiceLineRet.TaxAmount. Number. Optional 				 ***Not in QBPOS 5.0 ***</desc>
    Public TaxAmount As String = ""
    '<col>InvSiteRef_ListID</col>
    '       * <col>InvSiteRef_FullName</col>
    '<desc>QBXML aggregate name InvoiceLineRet.InvSiteRef. ListID. Mandatory. FullName. Optional</desc>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    '<col>InvSiteLocRef_ListID</col>
    '       * <col>InvSiteLocRef_FullName</col>
    '<desc>QBXML aggregate name InvoiceLineRet.InvSiteLocRef. ListID. Mandatory. FullName. Optional				***Not in QBPOS 5.0 ***</desc>
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    '<col>SerialNumber</col>
    '<desc>QBXML element name InvoiceLineRet.SerialNumber. String. Optional</desc>
    Public SerialNumber As String = ""
    '<col>LotNumber</col>
    '<desc>QBXML element name InvoiceLineRet.LotNumber. String. Optional</desc>
    Public LotNumber As String = ""
    '<col>ServiceDate</col>
    '<desc>QBXML element name InvoiceLineRet.ServiceDate. Date. Optional</desc>
    Public ServiceDate As String = ""
    '<col>SalesTaxCodeRef_ListID</col>
    '       * <col>SalesTaxCodeRef_FullName</col>
    '<desc>QBXML aggregate name InvoiceLineRet.SalesTaxCodeRef. ListID. Optional. FullName. Optional. Not in QBPOS 5.0</desc>
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    '<col>IsTaxable</col>
    '<desc>QBXML element name InvoiceLineRet.IsTaxable. Boolean. ReturnOnly. Optional				 ***Not in QBPOS 5.0 ***</desc>
    Public IsTaxable As String = ""
    '<col>Other1</col>
    '<desc>QBXML element name InvoiceLineRet.Other1. String. Optional. ReturnOnly. 				 ***Not in QBPOS 5.0 ***</desc>
    Public Other1 As String = ""
    '<col>Other2</col>
    '<desc>QBXML element name InvoiceLineRet.Other2. String. Optional. ReturnOnly. 								***Not in QBPOS 5.0 ***</desc>
    Public Other2 As String = ""
    '				 'Link
    '<col>LinkToTxn_TxnID</col>
    '               * <col>LinkToTxn_TxnLineID</col>
    '<desc>QBXML aggregate name InvoiceLineRet.LinkToTxn. TxnID. ReturnOnly. Optional. TxnLineID. ReturnOnly. Optional				***Not in QBPOS 5.0 ***</desc>
    Public LinkToTxn_TxnID As String = ""
    Public LinkToTxn_TxnLineID As String = ""
    '<desc>QBXML aggregate name InvoiceLineRet.DataExtRet. </desc>
    '<col>OwnerID</col>
    '<desc>QBXML element name InvoiceLineRet.OwnerID . GUID. Optional</desc>
    '<col>DataExtName</col>
    '<desc>QBXML element name InvoiceLineRet.DataExtName. String31. Mandatory</desc>
    '				'Data
    '<col>DataExtType</col>
    '<desc>QBXML element name InvoiceLineRet.DataExtType. DataExtTypeEnum. Optional</desc>
    '<col>DataExtValue</col>
    '<desc>QBXML element name InvoiceLineRet.DataExtValue. String. Optional</desc>
    '				 'set up custom fields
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

    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""

    '<col>SeqNum</col>
    '<desc>SDKCore Lists use only -- a sequence number that the user can manully set in the databse for ordering display.</desc>
    Public SeqNum As Integer = -1
    '</TABLE>


#Region "Database Handling"


    '<Method></Method>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Copies one row into the fields, turning DBNull into "" so every builder check can test
        ' against "". Each value is cast straight to String, so numbers and dates take their text
        ' form from the current culture.
        Try
            'set value from drUPDATE command
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            ' MySQL and QBPOS schemas name the column Description while the others use Desc. Any other
            ' DbType matches no Case and leaves Desc unchanged.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.QBPOSv3
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.QBPOSv5
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select

            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("RatePercent")) Then RatePercent = "" Else RatePercent = dr("RatePercent")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("TaxAmount")) Then TaxAmount = "" Else TaxAmount = dr("TaxAmount")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")

            If IsDBNull(dr("SerialNumber")) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) Then LotNumber = "" Else LotNumber = dr("LotNumber")
            If IsDBNull(dr("ServiceDate")) Then ServiceDate = "" Else ServiceDate = dr("ServiceDate")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("IsTaxable")) Then IsTaxable = "" Else IsTaxable = dr("IsTaxable")
            If IsDBNull(dr("Other1")) Then Other1 = "" Else Other1 = dr("Other1")
            If IsDBNull(dr("Other2")) Then Other2 = "" Else Other2 = dr("Other2")
            If IsDBNull(dr("LinkToTxn_TxnID")) Then LinkToTxn_TxnID = "" Else LinkToTxn_TxnID = dr("LinkToTxn_TxnID")
            If IsDBNull(dr("LinkToTxn_TxnLineID")) Then LinkToTxn_TxnLineID = "" Else LinkToTxn_TxnLineID = dr("LinkToTxn_TxnLineID")

            'Custom Fields
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")

            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")

            ' Kept in its own Try so a SeqNum that is not an integer is only logged. The fields
            ' already loaded stay, no NewError is raised, and SeqNum keeps its previous value.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". " & "Method: SetDataFromDB. " & "Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Errors are logged and recorded through NewError rather than thrown, so the caller
            ' gets no exception from a bad row.
            glog.LogEntry(gError, ex.Message & ". " & "Method: SetDataFromDB. " & TableNameQB, gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")

        End Try
    End Sub


#End Region


#Region "Create XML Code"


    ' *********************************************************************************************
    '
    ' 	Methods for SENDING INFORMATION to QuickBooks
    '
    ' *********************************************************************************************
    '
    '	END OF INHERITED INTERFACES -- START OF CLASS METHODS
    '
    '<Method></Method>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        ' No field is checked for an add. Only an exception inside this block appends text to
        ' BeforeSend.
        Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: CheckBeforeSend_AddRq. " & TableNameQB, gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    '<Method></Method>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' Messages are appended to whatever BeforeSend already holds, with no separator. A mod
            ' cannot name its target line without TxnLineID.
            If TxnLineID = "" Then BeforeSend = BeforeSend & "To update an InvoiceLineRet, you need to enter a TxnLineID."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. " & TableNameQB, gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one InvoiceLineAdd aggregate into the shared gXmlBuilder. qbXML checks the order of
    ''' child elements, so keep the blocks in this sequence.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Dim dTemp As Decimal
        Dim ItemType As Enumerations.qbTableName = Enumerations.qbTableName.None
        Try
            ' 'set up xml data
            gXmlBuilder.OpenAggregateOnly("InvoiceLineAdd", "", "", "")

            'Testsave
            If LinkToTxn_TxnID = "" Or LinkToTxn_TxnLineID = "" Then 'Testsave
                'Mandatory if this is a service item
                If (ItemRef_ListID <> "" Or ItemRef_FullName <> "") Then
                    ' Reached unless both LinkToTxn fields are set. Only then is ItemRef left
                    ' out, since the LinkToTxn block further down is written.
                    gXmlBuilder.OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        gXmlBuilder.CreateElement("ListID", ItemRef_ListID)
                        ' ItemType is looked up by whichever reference is sent. With no ItemRef it
                        ' stays None, which passes every sales-tax check below.
                        ItemType = CheckItemType(ItemRef_ListID, "")
                    End If
                    ' ListID wins. FullName goes out only when there is no ListID, so each
                    ' reference carries one identifier. The same rule holds for every Ref below.
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        gXmlBuilder.CreateElement("FullName", ItemRef_FullName)
                        ItemType = CheckItemType("", ItemRef_FullName)
                    End If
                    gXmlBuilder.EndAggregate("ItemRef")
                End If

            End If  'Testsave

            If Desc <> "" Then
                gXmlBuilder.CreateElement("Desc", Desc)
            End If
            'See if item is not a summary item
            If ItemType <> Enumerations.qbTableName.ItemSalesTax Then
                'Not mandatory. Not used for sales tax line items
                If Quantity <> "" And Quantity <> "0.00" And Quantity <> "0.00000" Then
                    ' Only the exact strings "0.00" and "0.00000" count as zero. "0" or "0.0"
                    ' still goes out as a quantity, and text that does not parse as Decimal is
                    ' dropped without an error.
                    If Decimal.TryParse(Quantity, dTemp) = True Then
                        gXmlBuilder.CreateElement("Quantity", gXmlBuilder.QBFormatDecimal(Decimal.Parse(Quantity)))
                    End If
                End If
            End If
            If UnitOfMeasure <> "" Then
                gXmlBuilder.CreateElement("UnitOfMeasure", UnitOfMeasure)
            End If
            'See if item is not a summary item
            If ItemType <> Enumerations.qbTableName.ItemSalesTax Then
                'Not mandatory. Not used for sales tax item
                'Need to check to see which one is filled in
                If Rate <> "" Then
                    ' Rate wins over RatePercent. If Rate is filled but does not parse, neither
                    ' element is sent, because RatePercent is only tried when Rate is empty.
                    If Decimal.TryParse(Rate, dTemp) = True Then
                        gXmlBuilder.CreateElement("Rate", gXmlBuilder.QBFormatPrice(Decimal.Parse(Rate)))
                    End If
                Else
                    If RatePercent <> "" Then
                        If Decimal.TryParse(RatePercent, dTemp) = True Then
                            gXmlBuilder.CreateElement("RatePercent", gXmlBuilder.QBFormatPrice(Decimal.Parse(RatePercent)))
                        End If
                    End If
                End If
            End If
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")

                If ClassRef_ListID <> "" Then
                    gXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                    gXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If
                gXmlBuilder.EndAggregate("ClassRef")
            End If
            ' Same zero rule as Quantity. Only the exact strings "0.00" and "0.00000" are left
            ' out.
            If Amount <> "" And Amount <> "0.00" And Amount <> "0.00000" Then
                If Decimal.TryParse(Amount, dTemp) = True Then

                    gXmlBuilder.CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If
            End If

            If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "")

                If InvSiteRef_ListID <> "" Then
                    gXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                End If
                If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then
                    gXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                End If
                gXmlBuilder.EndAggregate("InventorySiteRef")
            End If

            '		 'Not in QBPOSv5
            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                If InvSiteLocRef_ListID <> "" Then
                    gXmlBuilder.CreateElement("ListID", InvSiteLocRef_ListID)
                End If
                If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then
                    gXmlBuilder.CreateElement("FullName", InvSiteLocRef_FullName)
                End If
                gXmlBuilder.EndAggregate("InventorySiteLocationRef")
            End If
            ' SerialNumber wins. LotNumber is sent only when there is no serial number, so a line
            ' never carries both.
            If SerialNumber <> "" Then
                gXmlBuilder.CreateElement("SerialNumber", SerialNumber)
            Else
                If LotNumber <> "" Then
                    gXmlBuilder.CreateElement("LotNumber", LotNumber)
                End If
            End If
            If ServiceDate <> "" Then
                Dim sTemp As String
                ' QBFormatDate returns "" for a date it cannot format, and then no ServiceDate
                ' element is written.
                sTemp = gXmlBuilder.QBFormatDate(ServiceDate)
                If sTemp <> "" Then
                    gXmlBuilder.CreateElement("ServiceDate", gXmlBuilder.QBFormatDate(ServiceDate))
                End If
            End If
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")

                If SalesTaxCodeRef_ListID <> "" Then
                    gXmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                    gXmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If
                gXmlBuilder.EndAggregate("SalesTaxCodeRef")
            End If
            'Note in QBXML V4.0 - this looks like the old QBPOS
            If Other1 <> "" Then
                gXmlBuilder.CreateElement("Other1", Other1)
            End If
            If Other2 <> "" Then
                gXmlBuilder.CreateElement("Other2", Other2)
            End If

            'Link
            If LinkToTxn_TxnID <> "" And LinkToTxn_TxnLineID <> "" Then
                ' A link needs both the transaction ID and the line ID. With only one of them no
                ' LinkToTxn is written.
                gXmlBuilder.OpenAggregateOnly("LinkToTxn", "", "", "")
                gXmlBuilder.CreateElement("TxnID", LinkToTxn_TxnID)
                gXmlBuilder.CreateElement("TxnLineID", LinkToTxn_TxnLineID)
                gXmlBuilder.EndAggregate("LinkToTxn")
            End If

            'Custom
            'new custom code
            CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, _
                                  CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, _
                                  CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
            'end custom code
            For position As Integer = 1 To gCustomFieldList.Count
                ' CustomFieldsListMaker above fills the global gCustomFieldList, so it has to run
                ' before this loop. Each entry is written as a data extension inside this line.
                BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
            Next

            ' Closes the aggregate opened at the top. An exception before this point leaves it
            ' open in gXmlBuilder.
            gXmlBuilder.EndAggregate("InvoiceLineAdd")

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXmlAddRq. " & TableNameQB, gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one InvoiceLineMod aggregate. Unlike the add, the ItemRef here does not depend on the
    ''' link fields, and InventorySiteLocation items are also excluded from the Quantity, Rate and
    ''' Amount checks.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try

            Dim dTemp As Decimal
            Dim ItemType As Enumerations.qbTableName = Enumerations.qbTableName.None
            gXmlBuilder.OpenAggregateOnly("InvoiceLineMod", "", "", "")
            ' Without TxnLineID the element is left out. CheckBeforeSend_ModRq reports that case
            ' beforehand.
            If TxnLineID <> "" Then gXmlBuilder.CreateElement("TxnLineID", TxnLineID)

            If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("ItemRef", "", "", "")
                If ItemRef_ListID <> "" Then
                    gXmlBuilder.CreateElement("ListID", ItemRef_ListID)
                    ItemType = CheckItemType(ItemRef_ListID, "")
                End If
                If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                    gXmlBuilder.CreateElement("FullName", ItemRef_FullName)
                    ItemType = CheckItemType("", ItemRef_FullName)
                End If
                gXmlBuilder.EndAggregate("ItemRef")
            End If

            If Desc <> "" Then gXmlBuilder.CreateElement("Desc", Desc)
            'See if item is a summary item
            If ItemType <> Enumerations.qbTableName.ItemSalesTax _
                    And ItemType <> Enumerations.qbTableName.ItemSubtotal Then
                'Not mandatory. Not used for Inventory Site Locations or sales tax item
                '			 'Not in 3.0
                'Need to check to see which one is filled in
                If Rate <> "" Or Amount <> "" Then
                    ' Quantity goes out only when Rate or Amount is also filled; a Quantity on its
                    ' own is not sent in a mod.
                    If Quantity <> "" Then
                        If Decimal.TryParse(Quantity, dTemp) = True Then
                            gXmlBuilder.CreateElement("Quantity", gXmlBuilder.QBFormatDecimal(Decimal.Parse(Quantity)))
                        End If
                    End If
                End If
            End If
            If UnitOfMeasure <> "" Then gXmlBuilder.CreateElement("UnitOfMeasure", UnitOfMeasure)
            'See if item is a summary item
            If ItemType <> Enumerations.qbTableName.ItemSalesTax _
                    And ItemType <> Enumerations.qbTableName.ItemSubtotal Then

                'Note mandatory. Not used for Inventory Site Locations or sales tax item
                'Need to check to see which one is filled in
                If Rate <> "" Then
                    ' Same precedence as in the add. RatePercent is tried only when Rate is empty.
                    If Decimal.TryParse(Rate, dTemp) = True Then
                        gXmlBuilder.CreateElement("Rate", gXmlBuilder.QBFormatPrice(Decimal.Parse(Rate)))
                    End If
                Else
                    If RatePercent <> "" Then
                        If Decimal.TryParse(RatePercent, dTemp) = True Then
                            gXmlBuilder.CreateElement("RatePercent", gXmlBuilder.QBFormatPrice(Decimal.Parse(RatePercent)))
                        End If
                    End If
                End If
            End If
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then gXmlBuilder.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then gXmlBuilder.CreateElement("FullName", ClassRef_FullName)
                gXmlBuilder.EndAggregate("ClassRef")
            End If
            ' Only the exact string "0.00" is skipped here. "0.00000" is still sent, unlike in the
            ' add.
            If ItemType <> Enumerations.qbTableName.ItemSubtotal Then
                'Not mandatory. Not used for Inventory Site Locations
                If Amount <> "" And Amount <> "0.00" Then
                    'Not mandatory if updating using Rate and Quantiy
                    If Not (Rate <> "" And Quantity <> "") Then
                        ' When both Rate and Quantity are filled, Amount is left out. Example:
                        ' Rate 2.50, Quantity 4, Amount 10.00 sends only Rate and Quantity.
                        If Decimal.TryParse(Amount, dTemp) = True Then
                            gXmlBuilder.CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                        End If
                    End If
                End If
            End If
            If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("InventorySiteRef", "", "", "")
                If InvSiteRef_ListID <> "" Then gXmlBuilder.CreateElement("ListID", InvSiteRef_ListID)
                If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then gXmlBuilder.CreateElement("FullName", InvSiteRef_FullName)
                gXmlBuilder.EndAggregate("InventorySiteRef")
            End If


            '		 'Not in QBPOSv5
            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                If InvSiteLocRef_ListID <> "" Then gXmlBuilder.CreateElement("ListID", InvSiteLocRef_ListID)
                If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then gXmlBuilder.CreateElement("FullName", InvSiteLocRef_FullName)
                gXmlBuilder.EndAggregate("InventorySiteLocationRef")
            End If
            'See if item is a serial item
            If SerialNumber <> "" Then
                gXmlBuilder.CreateElement("SerialNumber", SerialNumber)
            Else
                If LotNumber <> "" Then gXmlBuilder.CreateElement("LotNumber", LotNumber)
            End If
            'Not mandatory for Service Date
            If ServiceDate <> "" Then
                If gXmlBuilder.QBFormatDate(ServiceDate) <> "" Then gXmlBuilder.CreateElement("ServiceDate", gXmlBuilder.QBFormatDate(ServiceDate))
            End If
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                gXmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then gXmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then gXmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                gXmlBuilder.EndAggregate("SalesTaxCodeRef")
            End If
            'Note in QBXML V4.0 - this looks like the old QBPOS
            If Other1 <> "" Then gXmlBuilder.CreateElement("Other1", Other1)
            If Other2 <> "" Then gXmlBuilder.CreateElement("Other2", Other2)

            ' The mod writes no LinkToTxn and no custom field data.
            gXmlBuilder.EndAggregate("InvoiceLineMod")

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXml_ModRq. " & TableNameQB, gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' True when any of the fifteen custom fields is non-empty. A value made only of spaces counts
    ''' as data.
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean
        If CustomField1 <> "" Or CustomField2 <> "" Or CustomField3 <> "" Or _
           CustomField4 <> "" Or CustomField5 <> "" Or CustomField6 <> "" Or _
           CustomField7 <> "" Or CustomField8 <> "" Or CustomField9 <> "" Or _
           CustomField10 <> "" Or CustomField11 <> "" Or CustomField12 <> "" Or _
           CustomField13 <> "" Or CustomField14 <> "" Or CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function


#End Region


#Region "Functions specific to this RET Class"


#End Region


End Class
