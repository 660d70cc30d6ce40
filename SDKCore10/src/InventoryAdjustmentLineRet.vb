''' <summary>
''' Holds one inventory adjustment line as strings. It loads the line from a database row, checks it
''' before an add, and writes it as an add or modify XML aggregate through the shared gXmlBuilder.
''' SetDataFromDB fills every field, turning database nulls into empty strings and a null SeqNum
''' into -1. CheckBeforeSend_AddRq appends problems to a string the caller owns. The two build
''' methods write elements only for non-empty fields, at the builder's current position, so the line
''' lands inside whatever the caller has already opened. Every method catches its own exceptions,
''' logs them through glog and records them with NewError instead of rethrowing.
''' </summary>
Public Class InventoryAdjustmentLineRet
    ''' <summary>
    ''' Passed as the table argument of every NewError call in this class.
    ''' </summary>
    Public Const TableNameQB As String = "InventoryAdjustmentLineRet"
    ''' <summary>
    ''' Lowercase table name used on the database side.
    ''' </summary>
    Public Const TableNameDB As String = "inventoryadjustmentlineret"

    Public TxnLineID As String = "" ' type GIDTYPE 
    Public ItemRef_ListID As String = "" ' type IDTYPE 
    Public ItemRef_FullName As String = "" ' type STRTYPE 
    Public SerialNumber As String = "" ' type STRTYPE 
    Public LotNumber As String = "" ' type STRTYPE 
    ''' <summary>
    ''' Written to XML unchanged, not run through Decimal.Parse like the other quantity fields, so
    ''' its text goes out exactly as stored.
    ''' </summary>
    Public CountAdjustment As String = "" ' type QUANTYPE 
    Public NewQuantity As String = "" ' type QUANTYPE 
    Public QuantityDifference As String = "" ' type QUANTYPE 
    Public NewValue As String = "" ' type AMTTYPE 
    Public ValueDifference As String = "" ' type AMTTYPE 
    ''' <summary>
    ''' BuildXml_AddRq compares this with "add" and "remove", ignoring case. For example, "Add"
    ''' produces AddSerialNumber, while any other text, such as "Added", writes neither element.
    ''' </summary>
    Public SerialNumberAddedOrRemoved As String = "" ' type LOOKUPTYPE 
    Public InvSiteLocRef_ListID As String = "" ' type IDTYPE 
    Public InvSiteLocRef_FullName As String = "" ' type STRTYPE 
    ''' <summary>
    ''' Besides choosing the Select Case branch in BuildXml_AddRq, this value is used verbatim as
    ''' the name of the inner XML aggregate there.
    ''' </summary>
    Public InventoryAdjustmentLineType As String = "" ' type LOOKUPTYPE 

    'FOR DB
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks a line with no sequence number, and SetDataFromDB also sets -1 for a database null.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late bound as Object, so dr.Item works on any row type with a string indexer, such as
    ''' a DataRow, and a missing column throws. Mapping each null to "" lets later tests like
    ''' &lt;&gt; "" treat absent and null values alike.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = dr.Item("TxnLineID")
            End If
            If IsDBNull(dr.Item("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr.Item("ItemRef_ListID")
            End If
            If IsDBNull(dr.Item("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr.Item("ItemRef_FullName")
            End If
            If IsDBNull(dr.Item("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = dr.Item("SerialNumber")
            End If
            If IsDBNull(dr.Item("LotNumber")) Then
                LotNumber = ""
            Else
                LotNumber = dr.Item("LotNumber")
            End If
            If IsDBNull(dr.Item("CountAdjustment")) Then
                CountAdjustment = ""
            Else
                CountAdjustment = dr.Item("CountAdjustment")
            End If
            If IsDBNull(dr.Item("NewQuantity")) Then
                NewQuantity = ""
            Else
                NewQuantity = dr.Item("NewQuantity")
            End If
            If IsDBNull(dr.Item("QuantityDifference")) Then
                QuantityDifference = ""
            Else
                QuantityDifference = dr.Item("QuantityDifference")
            End If
            If IsDBNull(dr.Item("NewValue")) Then
                NewValue = ""
            Else
                NewValue = dr.Item("NewValue")
            End If
            If IsDBNull(dr.Item("ValueDifference")) Then
                ValueDifference = ""
            Else
                ValueDifference = dr.Item("ValueDifference")
            End If
            If IsDBNull(dr.Item("SerialNumberAddedOrRemoved")) Then
                SerialNumberAddedOrRemoved = ""
            Else
                SerialNumberAddedOrRemoved = dr.Item("SerialNumberAddedOrRemoved")
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr.Item("InvSiteLocRef_ListID")
            End If
            If IsDBNull(dr.Item("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr.Item("InvSiteLocRef_FullName")
            End If
            If IsDBNull(dr.Item("InventoryAdjustmentLineType")) Then
                InventoryAdjustmentLineType = ""
            Else
                InventoryAdjustmentLineType = dr.Item("InventoryAdjustmentLineType")
            End If
            'FOR DB

            If IsDBNull(dr.Item("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr.Item("PARENT_IDKEY")
            End If

            ' SeqNum has its own Try, so a value Integer.Parse rejects is only logged. SeqNum
            ' keeps its previous value, and the NewError report made by the outer Catch is
            ' skipped.
            Try
                If IsDBNull(dr.Item("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr.Item("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            ' An exception here ends the load at the failing column. Fields read before it keep
            ' their new values, and fields after it keep their old ones.
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. InventoryAdjustmentLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Appends messages to BeforeSend instead of returning a result, so several lines can report
    ''' into one string. If nothing is appended, this line passed both checks.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' Either item reference is enough here; when both are set, the build methods send only
            ' the ListID.
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend += "To add an InventoryAdjustmentLineRet, you need to enter a ItemRef ListID or FullName. TxnLineID: " + TxnLineID
            End If

            ' The empty Then branch makes this an allow-list of four type names, matched
            ' case-sensitively, so "quantityadjustment" or an empty value fails.
            If InventoryAdjustmentLineType = "QuantityAdjustment" Or
           InventoryAdjustmentLineType = "ValueAdjustment" Or
           InventoryAdjustmentLineType = "SerialNumberAdjustment" Or
           InventoryAdjustmentLineType = "LotNumberAdjustment" Then
            Else
                BeforeSend += "To add an InventoryAdjustmentLineRet, you need to enter an InventoryAdjustmentLineType value. Which can be: QuantityAdjustment, ValueAdjustment, SerialNumberAdjustment or LotNumberAdjustment. "
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. InventoryAdjustmentLineRet", gMyName, False)
            ' The exception text is appended as well, so a failure inside the check still shows up
            ' to the caller as a problem.
            BeforeSend += ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Decimal.Parse throws on non-numeric text, which lands in the Catch below. The type field
    ''' decides which sub-elements can be written.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("InventoryAdjustmentLineAdd")

                'NOT REQUERED OR REQUIRED
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    ' ListID takes priority: with ListID "X" and FullName "Y", only ListID "X" is
                    ' written.
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                ' Opened with the type string itself and closed by the matching EndAggregate after
                ' the Select Case, so the wrapper name follows whatever type is set. This method
                ' does not check that value; CheckBeforeSend_AddRq does.
                .OpenAggregateOnly(InventoryAdjustmentLineType)

                Select Case InventoryAdjustmentLineType
                    Case "QuantityAdjustment"
                        ' NewQuantity wins over QuantityDifference. With NewQuantity "5" and
                        ' QuantityDifference "2", only NewQuantity is written, formatted by
                        ' QBFormatDecimal.
                        If NewQuantity <> "" Then
                            .CreateElement("NewQuantity", .QBFormatDecimal(Decimal.Parse(NewQuantity)))
                        ElseIf QuantityDifference <> "" Then
                            .CreateElement("QuantityDifference", .QBFormatDecimal(Decimal.Parse(QuantityDifference)))
                        End If
                        'NOT REQUERED OR REQUIRED
                        If SerialNumber <> "" Then
                            .CreateElement("SerialNumber", SerialNumber)
                        ElseIf LotNumber <> "" Then
                            .CreateElement("LotNumber", LotNumber)
                        End If
                        'NOT REQUERED OR REQUIRED
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    Case "ValueAdjustment"
                        'NOT REQUERED OR REQUIRED
                        If NewQuantity <> "" Then
                            .CreateElement("NewQuantity", .QBFormatDecimal(Decimal.Parse(NewQuantity)))
                        ElseIf QuantityDifference <> "" Then
                            .CreateElement("QuantityDifference", .QBFormatDecimal(Decimal.Parse(QuantityDifference)))
                        End If
                        'NOT REQUERED OR REQUIRED
                        If NewValue <> "" Then
                            ' Money values go through QBFormatDecimalTotal, while quantities use
                            ' QBFormatDecimal.
                            .CreateElement("NewValue", .QBFormatDecimalTotal(Decimal.Parse(NewValue)))
                        ElseIf ValueDifference <> "" Then
                            .CreateElement("ValueDifference", .QBFormatDecimalTotal(Decimal.Parse(ValueDifference)))
                        End If
                    Case "SerialNumberAdjustment"
                        'NOT REQUERED OR REQUIRED
                        If LCase(SerialNumberAddedOrRemoved) = "add" Then
                            .CreateElement("AddSerialNumber", SerialNumber)
                        ElseIf LCase(SerialNumberAddedOrRemoved) = "remove" Then
                            .CreateElement("RemoveSerialNumber", SerialNumber)
                        End If
                        'NOT REQUERED OR REQUIRED
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    Case "LotNumberAdjustment"
                        'NOT REQUERED OR REQUIRED
                        If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                        'NOT REQUERED OR REQUIRED
                        If CountAdjustment <> "" Then .CreateElement("CountAdjustment", CountAdjustment)

                        'NOT REQUERED OR REQUIRED
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                End Select

                .EndAggregate(InventoryAdjustmentLineType)

                .EndAggregate("InventoryAdjustmentLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. InventoryAdjustmentLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the add request, the modify request has no type wrapper and does not look at
    ''' InventoryAdjustmentLineType. All its elements sit directly under InventoryAdjustmentLineMod.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("InventoryAdjustmentLineMod")

                'NOT REQUERED OR REQUIRED
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                'NOT REQUERED OR REQUIRED
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                'NOT REQUERED OR REQUIRED
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                Else
                    If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                    'NOT REQUERED OR REQUIRED
                    If CountAdjustment <> "" Then .CreateElement("CountAdjustment", CountAdjustment)
                End If
                'NOT REQUERED OR REQUIRED
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef")
                    ' Unlike ItemRef, the site location writes both ListID and FullName when both
                    ' are set.
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                'NOT REQUERED OR REQUIRED
                If QuantityDifference <> "" Then .CreateElement("QuantityDifference", .QBFormatDecimal(Decimal.Parse(QuantityDifference)))
                'NOT REQUERED OR REQUIRED
                If ValueDifference <> "" Then .CreateElement("ValueDifference", .QBFormatDecimalTotal(Decimal.Parse(ValueDifference)))

                .EndAggregate("InventoryAdjustmentLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. InventoryAdjustmentLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
