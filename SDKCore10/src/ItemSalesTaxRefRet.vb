''' <summary>
''' Holds one tax item reference of an ItemSalesTaxGroup. SetDataFromDB fills it from a database
''' row, CheckBeforeSend_AddRq validates it, and the two builders append it to the shared
''' gXmlBuilder as an ItemSalesTaxRef aggregate. The group calls a builder for each entry in its
''' list, first sorting by SeqNum when gSortRecordsBySeqNum is set. Every method catches its own
''' errors and logs them rather than rethrowing.
''' </summary>
Public Class ItemSalesTaxRefRet
    ''' <summary>
    ''' Used as the qbXML aggregate tag name.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSalesTaxRef"
    Public Const TableNameDB As String = "itemsalestaxrefret"

    'Primary key 
    Public ItemSalesTaxRef_ListID As String = ""
    ''' <summary>
    ''' Written into the XML only when ItemSalesTaxRef_ListID is blank, while validation accepts
    ''' either one.
    ''' </summary>
    Public ItemSalesTaxRef_FullName As String = ""
    'Foreing key
    Public PARENT_IDKEY As String = ""
    ' Other Fields
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr must expose Item by column name. A DBNull column becomes "", or -1 for SeqNum. A failed
    ''' read before SeqNum goes to the log and to NewError with an empty key, and the fields after
    ''' it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr.Item("ItemSalesTaxRef_ListID")
            If IsDBNull(dr.Item("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr.Item("ItemSalesTaxRef_FullName")
            If IsDBNull(dr.Item("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr.Item("PARENT_IDKEY")
            ' A bad SeqNum is only logged. It does not go to NewError and does not stop the other
            ' fields, which are already read.
            Try
                ' For example "7" becomes 7. Text that is not a whole number throws, and SeqNum
                ' keeps its earlier value, which is -1 on a new object, so the group's sort puts
                ' it last.
                If IsDBNull(dr.Item("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr.Item("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when ListID or FullName is set, else the one message. It does not check SeqNum or
    ''' PARENT_IDKEY.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strErrorList As String = ""
            'mandatory fields
            If ItemSalesTaxRef_ListID = "" And ItemSalesTaxRef_FullName = "" Then strErrorList += "To add an ItemSalesTaxRef record, you need to enter the ListID or the FullName."

            Return strErrorList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "CheckBeforeSend_AddRq", ex.Message, "")
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Errors are caught here and not passed back, so the group's loop moves on to the next entry
    ''' and its BuildXml_AddRq still returns "".
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            Dim X As XMLBLDR = gXmlBuilder

            ' The whole aggregate is left out when both references are blank.
            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                X.OpenAggregateOnly(TableNameQB)
                ' With ListID A1 and FullName State, the aggregate holds only ListID A1. With
                ' ListID blank, it holds only FullName State.
                If ItemSalesTaxRef_ListID <> "" Then X.CreateElement("ListID", ItemSalesTaxRef_ListID)
                ' ListID takes priority, so only one of ListID or FullName is ever sent.
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then X.CreateElement("FullName", ItemSalesTaxRef_FullName)
                X.EndAggregate(TableNameQB)

            End If

            ' Clears only the local reference, so gXmlBuilder itself stays set for the caller.
            X = Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same aggregate as BuildXml_AddRq.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim X As XMLBLDR = gXmlBuilder

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                X.OpenAggregateOnly(TableNameQB)
                If ItemSalesTaxRef_ListID <> "" Then X.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then X.CreateElement("FullName", ItemSalesTaxRef_FullName)
                X.EndAggregate(TableNameQB)

            End If

            X = Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSalesTaxRefRet", gMyName)
            NewError("ItemSalesTaxRefRet", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
