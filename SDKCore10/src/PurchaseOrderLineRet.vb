Imports System
Imports System.Collections.Generic
Imports System.Data
Imports Enumerations
''' <summary>
''' One purchase order line. Every value is held as a string, and an empty string means the value is
''' absent; the XML builders skip absent values instead of writing empty elements.
''' </summary>
Public Class PurchaseOrderLineRet
    ''' <summary>
    ''' TableNameQB is used in log and error entries; TableNameDB is the lower-case table name for
    ''' the database.
    ''' </summary>
    Public Const TableNameQB As String = "PurchaseOrderLineRet"
    Public Const TableNameDB As String = "purchaseorderlineret"

    ''' <summary>
    ''' Required by CheckBeforeSend_ModRq, sent first in the modify request and never sent when
    ''' adding.
    ''' </summary>
    Public TxnLineID As String = ""

    ''' <summary>
    ''' Required when ItemRef.FullName is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 36 characters.
    ''' </remarks>
    Public ItemRef_ListID As String = ""

    ''' <summary>
    ''' Optional if ListID is used. Required to add or modify an item if the list ID is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 31 characters (but can store up to 159 characters).
    ''' </remarks>
    Public ItemRef_FullName As String = ""

    Public ManufacturerPartNumber As String = ""

    Public Desc As String = ""

    ''' <summary>
    ''' Quantity, Rate and Amount stay strings until the XML is built, where they are parsed as
    ''' decimals.
    ''' </summary>
    Public Quantity As String = ""

    Public UnitOfMeasure As String = ""

    Public OverrideUOMSetRef_ListID As String = ""

    Public OverrideUOMSetRef_FullName As String = ""

    Public Rate As String = ""

    ''' <summary>
    ''' Required when ClassRef.FullName is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 36 characters.
    ''' </remarks>
    Public ClassRef_ListID As String = ""

    ''' <summary>
    ''' Optional if ListID is used. Required to add or modify an item if the list ID is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 31 characters (but can store up to 159 characters).
    ''' </remarks>
    Public ClassRef_FullName As String = ""

    Public Amount As String = ""

    ''' <summary>
    ''' Required when CustomerRef.FullName is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 36 characters.
    ''' </remarks>
    Public CustomerRef_ListID As String = ""

    ''' <summary>
    ''' Optional if ListID is used. Required to add or modify an item if the list ID is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 31 characters (but can store up to 159 characters).
    ''' </remarks>
    Public CustomerRef_FullName As String = ""

    Public ServiceDate As String = ""

    ''' <summary>
    ''' Required when SalesTaxCodeRef.FullName is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 36 characters.
    ''' </remarks>
    Public SalesTaxCodeRef_ListID As String = ""

    ''' <summary>
    ''' Optional if ListID is used. Required to add or modify an item if the list ID is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 31 characters (but can store up to 159 characters).
    ''' </remarks>
    Public SalesTaxCodeRef_FullName As String = ""

    ''' <summary>
    ''' ReceivedQuantity, IsBilled and UnbilledQuantity are loaded from the database but written by
    ''' neither request builder.
    ''' </summary>
    Public ReceivedQuantity As String = ""

    Public IsBilled As String = ""

    Public Other1 As String = ""

    Public Other2 As String = ""

    Public IsManuallyClosed As String = ""

    Public UnbilledQuantity As String = ""

    ''' <summary>
    ''' Required when InvSiteLocRef.FullName is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 36 characters.
    ''' </remarks>
    Public InvSiteLocRef_ListID As String = ""

    ''' <summary>
    ''' Optional if ListID is used. Required to add or modify an item if the list ID is omitted.
    ''' </summary>
    ''' <remarks>
    ''' Maximum length is 31 characters (but can store up to 159 characters).
    ''' </remarks>
    Public InvSiteLocRef_FullName As String = ""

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
    ''' PARENT_IDKEY and GroupPARENT_IDKEY are loaded from the database and are not written into
    ''' either request.
    ''' </summary>
    Public PARENT_IDKEY As String = ""

    Public GroupPARENT_IDKEY As String = ""

    ''' <summary>
    ''' -1 is kept when the SeqNum column is null.
    ''' </summary>
    Public SeqNum As Integer = -1

#Region "Database Routines"
    ''' <summary>
    ''' SetDataFromDB
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <seealso cref="">
    ''' </seealso>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Every column is read by name from the late-bound row. A missing column throws on that
        ' line, which stops the load with earlier fields already overwritten and later fields left
        ' unchanged. A database null always becomes an empty string.
        Try
            'the order of these MUST match the field order in -->CreateSelectList
            If IsDBNull(dr.Item("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = CType(dr.Item("TxnLineID"), String)
            End If
            If IsDBNull(dr.Item("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = CType(dr.Item("ItemRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = CType(dr.Item("ItemRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("ManufacturerPartNumber")) Then
                ManufacturerPartNumber = ""
            Else
                ManufacturerPartNumber = CType(dr.Item("ManufacturerPartNumber"), String)
            End If
            ' MySQL, Oracle and Firebird rows carry the description in a "Description" column and the
            ' other databases in "Desc"; both land in Desc. If DbType matches none of these cases,
            ' Desc keeps whatever value it held before this call.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.SQLServer
                    If IsDBNull(dr.Item("Desc")) Then
                        Desc = ""
                    Else
                        Desc = CType(dr.Item("Desc"), String)
                    End If
                Case DatabaseType.PostgreSQL
                    If IsDBNull(dr.Item("Desc")) Then
                        Desc = ""
                    Else
                        Desc = CType(dr.Item("Desc"), String)
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr.Item("Description")) Then
                        Desc = ""
                    Else
                        Desc = CType(dr.Item("Description"), String)
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr.Item("Description")) Then
                        Desc = ""
                    Else
                        Desc = CType(dr.Item("Description"), String)
                    End If
                Case DatabaseType.Firebird
                    If IsDBNull(dr.Item("Description")) Then
                        Desc = ""
                    Else
                        Desc = CType(dr.Item("Description"), String)
                    End If
            End Select
            If IsDBNull(dr.Item("Quantity")) Then
                Quantity = ""
            Else
                Quantity = CType(dr.Item("Quantity"), String)
            End If
            If IsDBNull(dr.Item("UnitOfMeasure")) Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = CType(dr.Item("UnitOfMeasure"), String)
            End If
            If IsDBNull(dr.Item("OverrideUOMSetRef_ListID")) Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = CType(dr.Item("OverrideUOMSetRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("OverrideUOMSetRef_FullName")) Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = CType(dr.Item("OverrideUOMSetRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("Rate")) Then
                Rate = ""
            Else
                Rate = CType(dr.Item("Rate"), String)
            End If
            If IsDBNull(dr.Item("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = CType(dr.Item("ClassRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = CType(dr.Item("ClassRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("Amount")) Then
                Amount = ""
            Else
                Amount = CType(dr.Item("Amount"), String)
            End If
            If IsDBNull(dr.Item("CustomerRef_ListID")) Then
                CustomerRef_ListID = ""
            Else
                CustomerRef_ListID = CType(dr.Item("CustomerRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("CustomerRef_FullName")) Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = CType(dr.Item("CustomerRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("ServiceDate")) Then
                ServiceDate = ""
            Else
                ServiceDate = CType(dr.Item("ServiceDate"), String)
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = CType(dr.Item("SalesTaxCodeRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = CType(dr.Item("SalesTaxCodeRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("ReceivedQuantity")) Then
                ReceivedQuantity = ""
            Else
                ReceivedQuantity = CType(dr.Item("ReceivedQuantity"), String)
            End If
            If IsDBNull(dr.Item("IsBilled")) Then
                IsBilled = ""
            Else
                IsBilled = CType(dr.Item("IsBilled"), String)
            End If
            If IsDBNull(dr.Item("Other1")) Then
                Other1 = ""
            Else
                Other1 = CType(dr.Item("Other1"), String)
            End If
            If IsDBNull(dr.Item("Other2")) Then
                Other2 = ""
            Else
                Other2 = CType(dr.Item("Other2"), String)
            End If
            If IsDBNull(dr.Item("IsManuallyClosed")) Then
                IsManuallyClosed = ""
            Else
                IsManuallyClosed = CType(dr.Item("IsManuallyClosed"), String)
            End If
            If IsDBNull(dr.Item("UnbilledQuantity")) Then
                UnbilledQuantity = ""
            Else
                UnbilledQuantity = CType(dr.Item("UnbilledQuantity"), String)
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = CType(dr.Item("InvSiteLocRef_ListID"), String)
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = CType(dr.Item("InvSiteLocRef_FullName"), String)
            End If
            If IsDBNull(dr.Item("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = CType(dr.Item("CustomField1"), String)
            End If
            If IsDBNull(dr.Item("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = CType(dr.Item("CustomField2"), String)
            End If
            If IsDBNull(dr.Item("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = CType(dr.Item("CustomField3"), String)
            End If
            If IsDBNull(dr.Item("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = CType(dr.Item("CustomField4"), String)
            End If
            If IsDBNull(dr.Item("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = CType(dr.Item("CustomField5"), String)
            End If
            If IsDBNull(dr.Item("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = CType(dr.Item("CustomField6"), String)
            End If
            If IsDBNull(dr.Item("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = CType(dr.Item("CustomField7"), String)
            End If
            If IsDBNull(dr.Item("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = CType(dr.Item("CustomField8"), String)
            End If
            If IsDBNull(dr.Item("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = CType(dr.Item("CustomField9"), String)
            End If
            If IsDBNull(dr.Item("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = CType(dr.Item("CustomField10"), String)
            End If
            If IsDBNull(dr.Item("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = CType(dr.Item("CustomField11"), String)
            End If
            If IsDBNull(dr.Item("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = CType(dr.Item("CustomField12"), String)
            End If
            If IsDBNull(dr.Item("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = CType(dr.Item("CustomField13"), String)
            End If
            If IsDBNull(dr.Item("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = CType(dr.Item("CustomField14"), String)
            End If
            If IsDBNull(dr.Item("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = CType(dr.Item("CustomField15"), String)
            End If
            If IsDBNull(dr.Item("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CType(dr.Item("PARENT_IDKEY"), String)
            End If
            If IsDBNull(dr.Item("GroupPARENT_IDKEY")) Then
                'NOT A SUBLINE ITEM, THIS IS A ITEM GROUP. SO THERE IS NO PARENT ID FOR IT
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = CType(dr.Item("GroupPARENT_IDKEY"), String)
            End If
            ' SeqNum is parsed in its own Try so a bad value does not abort the load. The other
            ' fields are already set by this point, and SeqNum keeps its previous value when
            ' parsing fails.
            Try
                If IsDBNull(dr.Item("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' Integer.Parse accepts whole numbers only, so a value such as "3" gives 3,
                    ' while "3.0" or an empty string throws and is caught below.
                    SeqNum = Integer.Parse(CType(dr.Item("SeqNum"), String))
                End If
            Catch exm As Exception
                ' This failure is only logged; unlike the outer catch it does not call NewError,
                ' so it is not recorded as an error for the line.
                glog.LogEntry(gError, exm.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PurchaseOrderLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub   'SetDataFromDB
#End Region

#Region "For QBooks"
#Region "AddRq"
    '''    <xsd:complexType name="PurchaseOrderLineAdd">
    '''		<xsd:sequence>
    '''			<xsd:choice>
    '''				<xsd:element name="ItemRef" type="ItemRef"/>
    '''			</xsd:choice>
    '''			<xsd:element name="ManufacturerPartNumber" type="STRTYPE" minOccurs="0"/>
    '''			<xsd:element name="Desc" type="STRTYPE" minOccurs="0"/>
    '''			<xsd:element name="Quantity" type="QUANTYPE" minOccurs="0"/>
    '''			<xsd:element name="UnitOfMeasure" type="STRTYPE" minOccurs="0"/>
    '''			<xsd:element name="Rate" type="PRICETYPE" minOccurs="0"/>
    '''			<xsd:element name="ClassRef" type="ClassRef" minOccurs="0"/>
    '''			<xsd:element name="Amount" type="AMTTYPE" minOccurs="0"/>
    '''			<xsd:element name="InventorySiteLocationRef" type="InventorySiteLocationRef" minOccurs="0"/>
    '''			<xsd:element name="CustomerRef" type="CustomerRef" minOccurs="0"/>
    '''			<xsd:element name="ServiceDate" type="DATETYPE" minOccurs="0"/>
    '''			<xsd:element name="SalesTaxCodeRef" type="SalesTaxCodeRef" minOccurs="0"/>
    '''			<xsd:element name="Other1" type="STRTYPE" minOccurs="0"/>
    '''			<xsd:element name="Other2" type="STRTYPE" minOccurs="0"/>
    '''			<xsd:element name="DataExt" type="DataExt" minOccurs="0" maxOccurs="unbounded"/>
    '''		</xsd:sequence>
    '''	</xsd:complexType>
    ''' <summary>
    ''' CheckBeforeSend_AddRq
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <seealso cref="">
    ''' </seealso>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ". Method: CheckBeforeSend_AddRq. " & PurchaseOrderLineRet.TableNameQB, gMyName, False)
            ' The exception text is appended to BeforeSend, so the caller receives it together
            ' with any earlier messages.
            BeforeSend = BeforeSend & Ex.Message
            NewError(PurchaseOrderLineRet.TableNameQB, "CheckBeforeSend_AddRq", Ex.Message, "")
        End Try
    End Sub 'CheckBeforeSend_AddRq

    ''' <summary>
    ''' BuildXml_AddRq
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <seealso cref="">
    ''' </seealso>
    Public Sub BuildXml_AddRq()
        Try
            ' This default lets Quantity and Rate be written when no ItemRef is given or
            ' CheckItemType returns another type. Only an ItemSalesTax result suppresses
            ' them.
            Dim qbt As qbTableName = qbTableName.None

            ' The line is written into the shared gXmlBuilder rather than a new document. The
            ' caller is expected to have opened the enclosing aggregate and to close it
            ' afterwards.
            Dim tx As XMLBLDR = gXmlBuilder

            tx.OpenAggregateOnly("PurchaseOrderLineAdd", "", "", "")

            ' Exactly one of ListID or FullName is written, and ListID wins when both are set.
            ' CheckItemType is called with the same value that was written, so the item type
            ' follows the reference actually sent.
            If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                tx.OpenAggregateOnly("ItemRef", "", "", "")
                If ItemRef_ListID <> "" Then
                    tx.CreateElement("ListID", ItemRef_ListID)
                    qbt = CheckItemType(ItemRef_ListID, "")
                End If
                If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                    tx.CreateElement("FullName", ItemRef_FullName)
                    qbt = CheckItemType("", ItemRef_FullName)
                End If
                tx.EndAggregate("ItemRef")
            End If
            If ManufacturerPartNumber <> "" Then tx.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            If Desc <> "" Then tx.CreateElement("Desc", Desc)
            ' Quantity and Rate are left out when the item resolves to ItemSalesTax; all
            ' other fields are written regardless of item type.
            If qbt <> qbTableName.ItemSalesTax Then
                If Quantity <> "" Then
                    ' Quantity must parse with Decimal.Parse under the current culture. Otherwise
                    ' the catch below runs and nothing after this point is written, including the
                    ' closing PurchaseOrderLineAdd tag.
                    tx.CreateElement("Quantity", tx.QBFormatDecimal(Decimal.Parse(Quantity)))
                End If
            End If
            If UnitOfMeasure <> "" Then tx.CreateElement("UnitOfMeasure", UnitOfMeasure)
            If qbt <> qbTableName.ItemSalesTax Then
                If Rate <> "" Then
                    ' Rate is formatted with QBFormatPrice, while Quantity uses QBFormatDecimal
                    ' and Amount uses QBFormatDecimalTotal. Each element keeps its own formatter.
                    tx.CreateElement("Rate", tx.QBFormatPrice(Decimal.Parse(Rate)))
                End If
            End If
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                tx.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then tx.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then tx.CreateElement("FullName", ClassRef_FullName)
                tx.EndAggregate("ClassRef")
            End If
            ' Amount is not gated by item type and must also parse as a decimal.
            If Amount <> "" Then tx.CreateElement("Amount", tx.QBFormatDecimalTotal(Decimal.Parse(Amount)))
            ' InventorySiteLocationRef is written after Amount and before CustomerRef to follow
            ' the schema sequence above, even though the fields are declared in a different order.
            ' Moving a block changes the element order in the request.
            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                tx.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                If InvSiteLocRef_ListID <> "" Then tx.CreateElement("ListID", InvSiteLocRef_ListID)
                If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then tx.CreateElement("FullName", InvSiteLocRef_FullName)
                tx.EndAggregate("InventorySiteLocationRef")
            End If
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                tx.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then tx.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then tx.CreateElement("FullName", CustomerRef_FullName)
                tx.EndAggregate("CustomerRef")
            End If
            If ServiceDate <> "" Then
                ' A ServiceDate that QBFormatDate turns into an empty string is dropped without
                ' any message.
                If tx.QBFormatDate(ServiceDate) <> "" Then tx.CreateElement("ServiceDate", tx.QBFormatDate(ServiceDate))
            End If
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                tx.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then tx.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then tx.CreateElement("FullName", SalesTaxCodeRef_FullName)
                tx.EndAggregate("SalesTaxCodeRef")
            End If
            If Other1 <> "" Then tx.CreateElement("Other1", Other1)
            If Other2 <> "" Then tx.CreateElement("Other2", Other2)
            ' CustomFieldsListMaker is given this line's fifteen values just before the loop reads
            ' gCustomFieldList. Each entry then becomes one DataExt written through
            ' BuildDataExtAddLineRet.
            CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
            ' DataExt comes last in the add sequence, after Other2, so this loop has to stay after
            ' every other element.
            For position As Integer = 1 To gCustomFieldList.Count
                BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
            Next
            tx.EndAggregate("PurchaseOrderLineAdd")
            ' This clears only the local reference; gXmlBuilder still holds the shared builder and
            ' everything written into it.
            tx = Nothing
        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ". Method: BuildXmlAddRq. " & PurchaseOrderLineRet.TableNameQB, gMyName, False)
            NewError(PurchaseOrderLineRet.TableNameQB, "BuildXmlAddRq", Ex.Message, "")
        End Try
    End Sub 'BuildXml_AddRq
#End Region      'AddRq
#Region "ModRq"
    '    <xsd:complexType name="PurchaseOrderLineMod">
    '		<xsd:sequence>
    '			<xsd:element name="TxnLineID" type="IDTYPE"/>
    '			<xsd:choice minOccurs="0">
    '				<xsd:element name="ItemRef" type="ItemRef"/>
    '			</xsd:choice>
    '			<xsd:element name="ManufacturerPartNumber" type="STRTYPE" minOccurs="0"/>
    '			<xsd:element name="Desc" type="STRTYPE" minOccurs="0"/>
    '			<xsd:element name="Quantity" type="QUANTYPE" minOccurs="0"/>
    '			<xsd:element name="UnitOfMeasure" type="STRTYPE" minOccurs="0"/>
    '			<xsd:element name="Rate" type="PRICETYPE" minOccurs="0"/>
    '			<xsd:element name="ClassRef" type="ClassRef" minOccurs="0"/>
    '			<xsd:element name="Amount" type="AMTTYPE" minOccurs="0"/>
    '			<xsd:element name="InventorySiteLocationRef" type="InventorySiteLocationRef" minOccurs="0"/>
    '			<xsd:element name="CustomerRef" type="CustomerRef" minOccurs="0"/>
    '			<xsd:element name="ServiceDate" type="DATETYPE" minOccurs="0"/>
    '			<xsd:element name="SalesTaxCodeRef" type="SalesTaxCodeRef" minOccurs="0"/>
    '			<xsd:element name="IsManuallyClosed" type="BOOLTYPE" minOccurs="0"/>
    '			<xsd:element name="Other1" type="STRTYPE" minOccurs="0"/>
    '			<xsd:element name="Other2" type="STRTYPE" minOccurs="0"/>
    '		</xsd:sequence>
    '	</xsd:complexType>

    ''' <summary>
    ''' CheckBeforeSend_ModRq
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <seealso cref="">
    ''' </seealso>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            'No point in checking for EditSequence - even IF we Query-then-Update, it's more honest to ask the user to requery - 
            '  we DON'T go and query again - we ask for another Mod request, with updated EditSequence - in other words, the USER must do a query first.
            If TxnLineID = "" Then BeforeSend &= "To update a PurchaseOrderLineRet, you need to enter a TxnLineID."
        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ".Method : CheckBeforeSend_ModRq. " & PurchaseOrderLineRet.TableNameQB, gMyName, False)
            BeforeSend = BeforeSend & Ex.Message
            NewError(PurchaseOrderLineRet.TableNameQB, "CheckBeforeSend_ModRq", Ex.Message, "")
        End Try
    End Sub 'CheckBeforeSend_ModRq

    ''' <summary>
    ''' BuildXml_ModRq
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <seealso cref="">
    ''' </seealso>
    Public Sub BuildXml_ModRq()
        Try
            Dim qbt As qbTableName = qbTableName.None
            Dim tx As XMLBLDR = gXmlBuilder

            tx.OpenAggregateOnly("PurchaseOrderLineMod", "", "", "")

            ' TxnLineID is the first element the modify schema requires. It is simply omitted when
            ' empty, so CheckBeforeSend_ModRq is the only place an empty value is reported.
            If TxnLineID <> "" Then tx.CreateElement("TxnLineID", TxnLineID)

            ' ItemRef is optional when modifying; without it qbt keeps its default, so Quantity
            ' and Rate are written if set.
            If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                tx.OpenAggregateOnly("ItemRef", "", "", "")
                If ItemRef_ListID <> "" Then
                    tx.CreateElement("ListID", ItemRef_ListID)
                    qbt = CheckItemType(ItemRef_ListID, "")
                End If
                If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                    tx.CreateElement("FullName", ItemRef_FullName)
                    qbt = CheckItemType("", ItemRef_FullName)
                End If
                tx.EndAggregate("ItemRef")
            End If
            If ManufacturerPartNumber <> "" Then tx.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            If Desc <> "" Then tx.CreateElement("Desc", Desc)
            If qbt <> qbTableName.ItemSalesTax Then
                If Quantity <> "" Then
                    tx.CreateElement("Quantity", tx.QBFormatDecimal(Decimal.Parse(Quantity)))
                End If
            End If
            If UnitOfMeasure <> "" Then tx.CreateElement("UnitOfMeasure", UnitOfMeasure)
            If qbt <> qbTableName.ItemSalesTax Then
                If Rate <> "" Then
                    tx.CreateElement("Rate", tx.QBFormatPrice(Decimal.Parse(Rate)))
                End If
            End If
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                tx.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then tx.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then tx.CreateElement("FullName", ClassRef_FullName)
                tx.EndAggregate("ClassRef")
            End If
            If Amount <> "" Then tx.CreateElement("Amount", tx.QBFormatDecimalTotal(Decimal.Parse(Amount)))
            If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                tx.OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                If InvSiteLocRef_ListID <> "" Then tx.CreateElement("ListID", InvSiteLocRef_ListID)
                If InvSiteLocRef_FullName <> "" And InvSiteLocRef_ListID = "" Then tx.CreateElement("FullName", InvSiteLocRef_FullName)
                tx.EndAggregate("InventorySiteLocationRef")
            End If
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                tx.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then tx.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then tx.CreateElement("FullName", CustomerRef_FullName)
                tx.EndAggregate("CustomerRef")
            End If
            If ServiceDate <> "" Then
                If tx.QBFormatDate(ServiceDate) <> "" Then tx.CreateElement("ServiceDate", tx.QBFormatDate(ServiceDate))
            End If
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                tx.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then tx.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then tx.CreateElement("FullName", SalesTaxCodeRef_FullName)
                tx.EndAggregate("SalesTaxCodeRef")
            End If
            ' IsManuallyClosed exists only in the modify request. It is passed through
            ' QBFormatBoolean and must stay between SalesTaxCodeRef and Other1.
            If IsManuallyClosed <> "" Then tx.CreateElement("IsManuallyClosed", tx.QBFormatBoolean(IsManuallyClosed))
            If Other1 <> "" Then tx.CreateElement("Other1", Other1)
            If Other2 <> "" Then tx.CreateElement("Other2", Other2)
            ' The modify request writes no DataExt, so custom fields are sent only when a line is
            ' added.
            tx.EndAggregate("PurchaseOrderLineMod")
            tx = Nothing

        Catch Ex As Exception
            glog.LogEntry(gError, Ex.Message & ". Method: BuildXml_ModRq. " & PurchaseOrderLineRet.TableNameQB, gMyName, False)
            NewError(PurchaseOrderLineRet.TableNameQB, "BuildXml_ModRq", Ex.Message, "")
        End Try
    End Sub 'BuildXml_ModRq
#End Region      'ModRq
#End Region

#Region "More Helper Subroutines ETC"
    ''' <summary>
    ''' Returns True when any of the fifteen custom fields is non-empty. Whitespace counts as data,
    ''' so a field holding " " gives True. Every comparison is evaluated because Or does not
    ''' short-circuit.
    ''' </summary>
    Function CustomFieldsHaveData() As Boolean
        If Me.CustomField1 <> "" Or Me.CustomField2 <> "" Or Me.CustomField3 <> "" Or Me.CustomField4 <> "" Or Me.CustomField5 <> "" _
        Or Me.CustomField6 <> "" Or Me.CustomField7 <> "" Or Me.CustomField8 <> "" Or Me.CustomField9 <> "" Or Me.CustomField10 <> "" _
        Or Me.CustomField11 <> "" Or Me.CustomField12 <> "" Or Me.CustomField13 <> "" Or Me.CustomField14 <> "" Or Me.CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class        'PurchaseOrderLineRet
