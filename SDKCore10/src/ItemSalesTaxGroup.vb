''' <summary>
''' Holds one tax group record: plain string fields filled from a database row, the child tax
''' references in itemSalesTaxRefRetList, and methods that check the fields and write them through
''' the shared gXmlBuilder for add and modify requests.
''' </summary>
Public Class ItemSalesTaxGroup
    ''' <summary>
    ''' Child references, written after the group's own elements in both build methods and reordered
    ''' in place by SortItemSalesTaxRefRetBySeqNum.
    ''' </summary>
    Public itemSalesTaxRefRetList As New List(Of ItemSalesTaxRefRet)
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    Public IsActive As String = ""
    Public ItemDesc As String = ""
    Public ExternalGUID As String = ""
    ' Other Fields
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' The row is late bound, so any object with an Item accessor keyed by column name works; a
    ''' DBNull column becomes "" so the build methods can treat "" as absent. If a column is
    ''' missing, the catch logs it and fields not yet read keep their earlier values; nothing is
    ''' rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ListID")) Then ListID = "" Else ListID = dr.Item("ListID")
            ' Set right after ListID so the error logs in every method of this class name the
            ' record being processed.
            gIDKEYUpdating = ListID
            If IsDBNull(dr.Item("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr.Item("TimeCreated")
            If IsDBNull(dr.Item("TimeModified")) Then TimeModified = "" Else TimeModified = dr.Item("TimeModified")
            If IsDBNull(dr.Item("EditSequence")) Then EditSequence = "" Else EditSequence = dr.Item("EditSequence")
            If IsDBNull(dr.Item("Name")) Then Name = "" Else Name = dr.Item("Name")
            If IsDBNull(dr.Item("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr.Item("BarCodeValue")
            If IsDBNull(dr.Item("IsActive")) Then IsActive = "" Else IsActive = dr.Item("IsActive")
            If IsDBNull(dr.Item("ItemDesc")) Then ItemDesc = "" Else ItemDesc = dr.Item("ItemDesc")
            If IsDBNull(dr.Item("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr.Item("ExternalGUID")
            If IsDBNull(dr.Item("UserData")) Then UserData = "" Else UserData = dr.Item("UserData")
            ' Lowercased so callers can compare the operation without caring about case.
            If IsDBNull(dr.Item("Operation")) Then Operation = "" Else Operation = LCase(dr.Item("Operation"))

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' An empty return means the record can be sent; each failed rule appends its message with no
    ''' separator between messages.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strErrorList As String = ""
            'mandatory fields
            If Name = "" Then strErrorList += "To add an ItemSalesTaxGroup record, you need to enter a name."

            Return strErrorList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned so the caller sees a non-empty result and treats the
            ' record as failed.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A modify needs both ListID and EditSequence; if both are empty the two messages are joined
    ''' into one string.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim strErrorList As String = ""
            'mandatory fields
            If ListID = "" Then strErrorList += "To update an ItemSalesTaxGroup record, you have to provide a valid ListID."
            If EditSequence = "" Then strErrorList += "To update an ItemSalesTaxGroup record, you have to provide a valid EditSequence."
            Return strErrorList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Writes into the global builder rather than a new one, so the caller must open the enclosing
    ''' request element before this call and close it afterwards. Empty fields are skipped, so no
    ''' empty elements are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim X As XMLBLDR = gXmlBuilder
            'Name
            If Name <> "" Then X.CreateElement("Name", Name)
            ' BarCodeValue is wrapped in its own BarCode aggregate, opened and closed only when a
            ' value exists.
            If BarCodeValue <> "" Then
                X.OpenAggregateOnly("BarCode")
                X.CreateElement("BarCodeValue", BarCodeValue)
                X.EndAggregate("BarCode")
            End If
            'IsActive
            If IsActive <> "" Then X.CreateElement("IsActive", X.QBFormatBoolean(IsActive))
            'ItemDesc
            If ItemDesc <> "" Then X.CreateElement("ItemDesc", ItemDesc)
            If ExternalGUID <> "" Then X.CreateElement("ExternalGUID", ExternalGUID)
            If gSortRecordsBySeqNum = True Then SortItemSalesTaxRefRetBySeqNum()
            ' Each child builds its own part; its returned error string is not checked here.
            For Each l In itemSalesTaxRefRetList
                l.BuildXml_AddRq()
            Next
            ' Clears only the local reference; the shared gXmlBuilder stays in use for the caller.
            X = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Unlike the add request, ListID and EditSequence are written first, ahead of Name.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim X As XMLBLDR = gXmlBuilder
            'ListID
            If ListID <> "" Then X.CreateElement("ListID", ListID)

            'EditSequence
            If EditSequence <> "" Then X.CreateElement("EditSequence", EditSequence)

            'Name
            If Name <> "" Then X.CreateElement("Name", Name)
            If BarCodeValue <> "" Then
                X.OpenAggregateOnly("BarCode")
                X.CreateElement("BarCodeValue", BarCodeValue)
                X.EndAggregate("BarCode")
            End If
            'IsActive
            If IsActive <> "" Then X.CreateElement("IsActive", X.QBFormatBoolean(IsActive))
            'ItemDesc
            If ItemDesc <> "" Then X.CreateElement("ItemDesc", ItemDesc)

            If gSortRecordsBySeqNum = True Then SortItemSalesTaxRefRetBySeqNum()
            For Each l In itemSalesTaxRefRetList
                l.BuildXml_ModRq()
            Next

            X = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Sorts ascending by SeqNum, then moves the entries whose SeqNum is -1 to the end. Example:
    ''' SeqNums 3, -1, 1 sort to -1, 1, 3 and end as 1, 3, -1. OrderBy keeps equal SeqNums in their
    ''' original order.
    ''' </summary>
    Private Sub SortItemSalesTaxRefRetBySeqNum()
        Try
            Dim _sortedItemSalesTaxRefRetList As List(Of ItemSalesTaxRefRet)
            _sortedItemSalesTaxRefRetList = itemSalesTaxRefRetList.OrderBy(Function(ItemSalesTaxRefRet) ItemSalesTaxRefRet.SeqNum).ToList()

            ' Replaces the field with a new list, so later loops over itemSalesTaxRefRetList see
            ' the new order.
            itemSalesTaxRefRetList = New List(Of ItemSalesTaxRefRet)
            For Each r In _sortedItemSalesTaxRefRetList
                If r.SeqNum <> -1 Then itemSalesTaxRefRetList.Add(r)
            Next
            ' A second pass over the sorted copy appends the -1 entries in the order they had
            ' there.
            For Each r In _sortedItemSalesTaxRefRetList
                If r.SeqNum = -1 Then itemSalesTaxRefRetList.Add(r)
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemSalesTaxRefRetBySeqNum. ItemSalesTaxGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemSalesTaxGroup", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
