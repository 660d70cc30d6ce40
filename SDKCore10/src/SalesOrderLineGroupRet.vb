' Represents a group line on a sales order: the item group reference, quantity, total, fifteen
' custom fields, parent keys, and a list of child SalesOrderLineRet objects that each instance
' creates for itself. SetDataFromDB fills it from a database row, mapping nulls to empty strings
' and choosing the description column by gDatabaseSchema.DbType. For sending,
' CheckBeforeSend_AddRq appends a message to the caller's string when no item group is referenced.
' BuildXml_AddRq writes a SalesOrderLineGroupAdd aggregate through the shared gXmlBuilder. Each
' method logs errors and passes them to NewError under TableNameQB.
Imports Enumerations

Public Class SalesOrderLineGroupRet
    ''' <summary>
    ''' The constructor creates this list empty, so each group starts with its own child list and
    ''' callers can add lines without creating it first.
    ''' </summary>
    Public salesOrderLineRetList As List(Of SalesOrderLineRet)
    Public Const TableNameQB As String = "SalesOrderLineGroupRet"
    Public Const TableNameDB As String = "salesorderlinegroupret"
    Public TxnLineID As String
    Public ItemGroupRef_ListID As String
    Public ItemGroupRef_FullName As String
    Public Desc As String
    Public Quantity As String
    Public IsPrintItemsInGroup As String
    Public TotalAmount As String
    ''' <summary>
    ''' CustomField1 to CustomField15 are only loaded from the row; BuildXml_AddRq does not read
    ''' them and writes custom data from gCustomFieldList instead.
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
    Public PARENT_IDKEY As String
    Public GroupPARENT_IDKEY As String
    ''' <summary>
    ''' Stays -1 until a non-null SeqNum is parsed from the row.
    ''' </summary>
    Public SeqNum As Integer
    Sub New()
        salesOrderLineRetList = New List(Of SalesOrderLineRet)
        TxnLineID = ""
        ItemGroupRef_ListID = ""
        ItemGroupRef_FullName = ""
        Desc = ""
        Quantity = ""
        IsPrintItemsInGroup = ""
        TotalAmount = ""
        CustomField1 = ""
        CustomField2 = ""
        CustomField3 = ""
        CustomField4 = ""
        CustomField5 = ""
        CustomField6 = ""
        CustomField7 = ""
        CustomField8 = ""
        CustomField9 = ""
        CustomField10 = ""
        CustomField11 = ""
        CustomField12 = ""
        CustomField13 = ""
        CustomField14 = ""
        CustomField15 = ""
        PARENT_IDKEY = ""
        GroupPARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Reads columns in declaration order inside one Try, so a failure partway leaves earlier
    ''' fields updated and later ones unchanged. Unlike the other loaders shown, it passes a fourth,
    ''' empty argument to NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("ItemGroupRef_ListID")) = True Then
                ItemGroupRef_ListID = ""
            Else
                ItemGroupRef_ListID = dr("ItemGroupRef_ListID")
            End If
            If IsDBNull(dr("ItemGroupRef_FullName")) = True Then
                ItemGroupRef_FullName = ""
            Else
                ItemGroupRef_FullName = dr("ItemGroupRef_FullName")
            End If
            ' SQL Server and Pervasive read Desc, while MySQL, SQLBase and Oracle read
            ' Description. Any other DbType leaves Desc unchanged.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) = True Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.PervasiveSQL
                    If IsDBNull(dr("Desc")) = True Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.SQLBase
                    If IsDBNull(dr("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) = True Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select
            If IsDBNull(dr("Quantity")) = True Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("IsPrintItemsInGroup")) = True Then
                IsPrintItemsInGroup = ""
            Else
                IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            End If
            If IsDBNull(dr("TotalAmount")) = True Then
                TotalAmount = ""
            Else
                TotalAmount = dr("TotalAmount")
            End If
            ' The fifteen custom columns are read one by one; a lookup that throws on any of them
            ' stops loading before PARENT_IDKEY, GroupPARENT_IDKEY and SeqNum.
            If IsDBNull(dr("CustomField1")) = True Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If
            If IsDBNull(dr("CustomField2")) = True Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If
            If IsDBNull(dr("CustomField3")) = True Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If
            If IsDBNull(dr("CustomField4")) = True Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If
            If IsDBNull(dr("CustomField5")) = True Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If
            If IsDBNull(dr("CustomField6")) = True Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If
            If IsDBNull(dr("CustomField7")) = True Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If
            If IsDBNull(dr("CustomField8")) = True Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If
            If IsDBNull(dr("CustomField9")) = True Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If
            If IsDBNull(dr("CustomField10")) = True Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If
            If IsDBNull(dr("CustomField11")) = True Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If
            If IsDBNull(dr("CustomField12")) = True Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If
            If IsDBNull(dr("CustomField13")) = True Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If
            If IsDBNull(dr("CustomField14")) = True Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If
            If IsDBNull(dr("CustomField15")) = True Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            If IsDBNull(dr("GroupPARENT_IDKEY")) = True Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            End If
            ' A SeqNum that Integer.Parse rejects, such as "abc", is only logged; NewError is not
            ' called and SeqNum keeps its prior value.
            Try
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrderLineGroupRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Appends to BeforeSend instead of replacing it, so messages from earlier checks stay, and
    ''' nothing is appended when either reference is set. It never clears BeforeSend, so the caller
    ''' decides what an empty or non-empty result means.
    ''' </summary>
    Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' The check fails only when both are empty: ListID "" with FullName "Group A" passes.
            If ItemGroupRef_ListID = "" And ItemGroupRef_FullName = "" Then BeforeSend &= "To add an SalesOrderLineGroupRet, you need to enter either ItemGroupRef_ListID or ItemGroupRef_FullName."
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesOrderLineGroupRet", gMyName, False)
            ' An exception message also lands in BeforeSend, so it appears in the same text as
            ' validation failures.
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens and closes one SalesOrderLineGroupAdd aggregate at whatever point the shared
    ''' gXmlBuilder has reached. Only ItemGroupRef, Quantity and the custom data entries are written
    ''' from this object.
    ''' </summary>
    Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("SalesOrderLineGroupAdd", "", "", "")
                ' ItemGroupRef is written only when at least one reference is set. This method
                ' does not reject the case where both are empty; it just omits the element, and
                ' CheckBeforeSend_AddRq is what reports it.
                If ItemGroupRef_ListID <> "" Or ItemGroupRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemGroupRef", "", "", "")
                    If ItemGroupRef_ListID <> "" Then .CreateElement("ListID", ItemGroupRef_ListID)
                    ' ListID takes precedence: with ListID "A" and FullName "B", only a ListID
                    ' element holding "A" is written, and FullName appears only when ListID is
                    ' empty.
                    If ItemGroupRef_FullName <> "" And ItemGroupRef_ListID = "" Then .CreateElement("FullName", ItemGroupRef_FullName)
                    .EndAggregate("ItemGroupRef")
                End If
                ' Quantity is parsed with Decimal.Parse and then formatted by QBFormatDecimal. An
                ' empty Quantity omits the element, while text that Decimal.Parse rejects, such as
                ' "2 pcs", throws into the catch, which logs and reports it.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))

                ' Positions run from 1 to Count while the list index is position - 1, so the first
                ' entry is sent with position 1; an empty gCustomFieldList writes nothing.
                For position As Integer = 1 To gCustomFieldList.Count
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next
                .EndAggregate("SalesOrderLineGroupAdd")
            End With
        Catch ex As Exception
            ' The log entry and NewError use the name BuildXmlAddRq, without the underscore.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesOrderLineGroupRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
End Class
