''' <summary>
''' Holds one component line of a build assembly transaction, loads it from a database row and
''' writes it out as a nested XML aggregate. SetDataFromDB fills the public fields from a row.
''' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq then appends a message to the caller's string
''' when the item reference is empty. BuildXml_AddRq or BuildXml_ModRq writes the line into the
''' shared gXmlBuilder. Each of these five methods logs failures through glog and NewError instead
''' of rethrowing, so callers see problems only there or in the BeforeSend text.
''' </summary>
Public Class ItemInventoryAssemblyLineRet
    ''' <summary>
    ''' Used as the element name of the aggregate that both XML builders open and close.
    ''' </summary>
    Public Const TableNameQB As String = "ItemInventoryAssemblyLine"
    Public Const TableNameDB As String = "iteminventoryassemblylineret"
    Public ItemInventoryRef_ListID As String = "" 'Quickbooks ListID of the item used in the build assembly transaction
    Public ItemInventoryRef_FullName As String = "" 'Quickbooks FullName of the item used in the build assembly transaction
    Public Quantity As String = "" 'quantity of this line item to assemble or disassemble within the build assembly transaction.
    'internal fields
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence was loaded, and it stays -1 when the row holds a null SeqNum.
    ''' </summary>
    Public SeqNum As Int32 = -1
    Public Sub New()
    End Sub
    ''' <summary>
    ''' dr is late-bound and read by column name. If a column is missing, the code jumps to the
    ''' outer catch, so fields assigned before it keep their new values and later ones keep their
    ''' old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ItemInventoryRef_ListID")) Then ItemInventoryRef_ListID = "" Else ItemInventoryRef_ListID = CStr(dr("ItemInventoryRef_ListID"))
            If IsDBNull(dr("ItemInventoryRef_FullName")) Then ItemInventoryRef_FullName = "" Else ItemInventoryRef_FullName = CStr(dr("ItemInventoryRef_FullName"))
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = CStr(dr("Quantity"))
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = CStr(dr("PARENT_IDKEY"))
            ' A SeqNum that fails Int32.Parse, such as "2.5", is only logged here: SeqNum keeps
            ' its previous value and NewError is not called.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Int32.Parse(CStr(dr("SeqNum")))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemInventoryAssemblyLineRet", gMyName, False)
            NewError("ItemInventoryAssemblyLineRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' Either identifier is enough, and only both being empty adds the message. The text is
            ' appended without a separator, so several checks build up in one string.
            If ItemInventoryRef_ListID = "" And ItemInventoryRef_FullName = "" Then
                BeforeSend = BeforeSend & "To update an ItemInventoryAssemblyLineRet, you need to enter a ItemInventoryRef ListID or FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemInventoryAssemblyLineRet", gMyName, False)
            ' Appending the exception text makes BeforeSend non-empty, so the caller sees the
            ' check as failed.
            BeforeSend = BeforeSend & ex.Message
            NewError("ItemInventoryAssemblyLineRet", "CheckBeforeSend_ModRq", ex.Message, "")

        End Try
    End Sub
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If ItemInventoryRef_ListID = "" And ItemInventoryRef_FullName = "" Then
                BeforeSend = BeforeSend & "To add an ItemInventoryAssemblyLineRet, you need to enter a ItemInventoryRef ListID or FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemInventoryAssemblyLineRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError("ItemInventoryAssemblyLineRet", "CheckBeforeSend_AddRq", ex.Message, "")

        End Try
    End Sub
    Public Sub BuildXml_AddRq()
        Try
            ' Writes into the shared global builder, so the caller must already have opened the
            ' enclosing request for this aggregate to nest inside it.
            Dim MyXml As XMLBLDR = gXmlBuilder
            MyXml.OpenAggregateOnly(TableNameQB, "", "", "")
            If ItemInventoryRef_ListID <> "" Or ItemInventoryRef_FullName <> "" Then
                MyXml.OpenAggregateOnly("ItemInventoryRef", "", "", "")
                If ItemInventoryRef_ListID <> "" Then MyXml.CreateElement("ListID", ItemInventoryRef_ListID)
                ' When both identifiers are set, only ListID is sent: ListID "A" with FullName "B"
                ' yields just a ListID element of "A".
                If ItemInventoryRef_FullName <> "" And ItemInventoryRef_ListID = "" Then MyXml.CreateElement("FullName", ItemInventoryRef_FullName) 'send by fullname only if listid is blank
                MyXml.EndAggregate("ItemInventoryRef")
            End If
            ' Quantity is parsed as a Decimal and reformatted by QBFormatDecimal. An empty
            ' Quantity leaves the element out.
            If Quantity <> "" Then MyXml.CreateElement("Quantity", MyXml.QBFormatDecimal(Decimal.Parse(Quantity)))

            MyXml.EndAggregate(TableNameQB)
            ' Clearing MyXml drops only this local reference, and the content already written
            ' stays in gXmlBuilder.
            MyXml = Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemInventoryAssemblyLineRet", gMyName, False)
            NewError("ItemInventoryAssemblyLineRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Emits the same elements in the same order as BuildXml_AddRq, and only the logged method name
    ''' differs.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim MyXml As XMLBLDR = gXmlBuilder
            MyXml.OpenAggregateOnly(TableNameQB, "", "", "")
            If ItemInventoryRef_ListID <> "" Or ItemInventoryRef_FullName <> "" Then
                MyXml.OpenAggregateOnly("ItemInventoryRef", "", "", "")
                If ItemInventoryRef_ListID <> "" Then MyXml.CreateElement("ListID", ItemInventoryRef_ListID)
                If ItemInventoryRef_FullName <> "" And ItemInventoryRef_ListID = "" Then MyXml.CreateElement("FullName", ItemInventoryRef_FullName) 'send by fullname only if listid is blank
                MyXml.EndAggregate("ItemInventoryRef")
            End If
            If Quantity <> "" Then MyXml.CreateElement("Quantity", MyXml.QBFormatDecimal(Decimal.Parse(Quantity)))

            MyXml.EndAggregate(TableNameQB)
            MyXml = Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemInventoryAssemblyLineRet", gMyName, False)
            NewError("ItemInventoryAssemblyLineRet", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
End Class
