''' <summary>
''' Holds one inventory transfer transaction as strings and turns it into XML request content for
''' add and modify requests. SetDataFromDB fills the fields from a database row, the CheckBeforeSend
''' functions return validation text, and the BuildXml functions write elements into the shared
''' gXmlBuilder before handing each entry of transferInventoryLineRetList its matching build call.
''' An empty string means "not set" everywhere, so unset fields are left out of the XML.
''' SetDataFromDB stores TxnID in the global gIDKEYUpdating, and every method's error handler logs
''' that key and reports it through NewError. The functions return the exception message instead of
''' throwing, so a non-empty return is the only sign that something failed.
''' </summary>
Public Class TransferInventory
    Public TxnID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public TxnNumber As String
    Public TxnDate As String
    Public RefNumber As String
    Public FromInvSiteRef_ListID As String
    Public FromInvSiteRef_FullName As String
    Public ToInvSiteRef_ListID As String
    Public ToInvSiteRef_FullName As String
    Public FromInvSiteLocRef_ListID As String
    Public FromInvSiteLocRef_FullName As String
    Public ToInvSiteLocRef_ListID As String
    Public ToInvSiteLocRef_FullName As String
    Public Memo As String
    Public ExternalGUID As String
    ''' <summary>
    ''' Line items of the transfer, written after the header fields by both BuildXml functions.
    ''' SortTransferInventoryLineRetBySeqNum may replace this list with a reordered one.
    ''' </summary>
    Public transferInventoryLineRetList As New List(Of TransferInventoryLineRet)
    Public UserData As String
    ''' <summary>
    ''' SetDataFromDB stores this value lowercased. No method in this class reads it.
    ''' </summary>
    Public Operation As String
    ''' <summary>
    ''' Every string field starts as "" so that the emptiness checks in the Check and Build
    ''' functions treat a fresh instance as having nothing set.
    ''' </summary>
    Public Sub New()

        TxnID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        TxnNumber = ""
        TxnDate = ""
        RefNumber = ""
        FromInvSiteRef_ListID = ""
        FromInvSiteRef_FullName = ""
        ToInvSiteRef_ListID = ""
        ToInvSiteRef_FullName = ""
        FromInvSiteLocRef_ListID = ""
        FromInvSiteLocRef_FullName = ""
        ToInvSiteLocRef_ListID = ""
        ToInvSiteLocRef_FullName = ""
        Memo = ""
        ExternalGUID = ""
        UserData = ""
        Operation = ""

    End Sub
    ''' <summary>
    ''' Reads each column by name through late binding, one column at a time in the order written.
    ''' If a column is missing or cannot be converted, the handler catches the exception. Fields
    ''' read before the failure keep their new values, and later fields keep whatever they held
    ''' before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set right after TxnID so that errors raised by the rest of this load, and by later
            ' calls on this object, report this transaction's ID. Because the key is global, it
            ' reflects the last record loaded.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("FromInvSiteRef_ListID")) Then
                FromInvSiteRef_ListID = ""
            Else
                FromInvSiteRef_ListID = dr("FromInvSiteRef_ListID")
            End If
            If IsDBNull(dr("FromInvSiteRef_FullName")) Then
                FromInvSiteRef_FullName = ""
            Else
                FromInvSiteRef_FullName = dr("FromInvSiteRef_FullName")
            End If
            If IsDBNull(dr("ToInvSiteRef_ListID")) Then
                ToInvSiteRef_ListID = ""
            Else
                ToInvSiteRef_ListID = dr("ToInvSiteRef_ListID")
            End If
            If IsDBNull(dr("ToInvSiteRef_FullName")) Then
                ToInvSiteRef_FullName = ""
            Else
                ToInvSiteRef_FullName = dr("ToInvSiteRef_FullName")
            End If
            If IsDBNull(dr("FromInvSiteLocRef_ListID")) Then
                FromInvSiteLocRef_ListID = ""
            Else
                FromInvSiteLocRef_ListID = dr("FromInvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("FromInvSiteLocRef_FullName")) Then
                FromInvSiteLocRef_FullName = ""
            Else
                FromInvSiteLocRef_FullName = dr("FromInvSiteLocRef_FullName")
            End If
            If IsDBNull(dr("ToInvSiteLocRef_ListID")) Then
                ToInvSiteLocRef_ListID = ""
            Else
                ToInvSiteLocRef_ListID = dr("ToInvSiteLocRef_ListID")
            End If
            If IsDBNull(dr("ToInvSiteLocRef_FullName")) Then
                ToInvSiteLocRef_FullName = ""
            Else
                ToInvSiteLocRef_FullName = dr("ToInvSiteLocRef_FullName")
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' LCase normalises the value, so a column holding "Add" is stored as "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: SetDataFromDB. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    ''' <summary>
    ''' Checks the two site references an add request needs, taking either the ListID or the
    ''' FullName as enough. Messages are joined with no separator, so if both sites are missing the
    ''' result is two sentences run together. An empty result means both checks passed.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim sReturn As String = ""

            If FromInvSiteRef_ListID = "" And FromInvSiteRef_FullName = "" Then

                sReturn &= "To add a TransferInventory, you need to enter an FromInventorySiteRef ListID or FullName."

            End If
            If ToInvSiteRef_ListID = "" And ToInvSiteRef_FullName = "" Then

                sReturn &= "To add a TransferInventory, you need to enter an ToInventorySiteRef ListID or FullName."

            End If
            Return sReturn

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". " & "Method: CheckBeforeSend_AddRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Checks the header fields a modify request needs, then gives each line item the running
    ''' message string. The two header messages are appended back to back, like those in
    ''' CheckBeforeSend_AddRq.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try
            Dim sReturn As String = ""

            If TxnID = "" Then

                sReturn &= "To update a TransferInventory record, you have to provide a valid TxnID."

            End If
            If EditSequence = "" Then

                sReturn &= "To update a TransferInventory record, you have to provide a valid EditSequence."

            End If
            For Each lineItem In transferInventoryLineRetList

                lineItem.CheckBeforeSend_ModRq(sReturn)

            Next
            Return sReturn

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Writes only the inner elements, in a fixed order: date, reference number, from-site,
    ''' to-site, memo, external GUID, then the lines. The enclosing request aggregate is not opened
    ''' or closed here, so the caller must do that around this call. Returns "" on success.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try
            With gXmlBuilder

                If TxnDate <> "" Then
                    ' QBFormatDate is called twice, once to test its output and once to write it.
                    ' If formatting returns "", the TxnDate element is skipped.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If
                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If
                ' The aggregate is opened only when at least one identifier is present, so an
                ' empty FromInventorySiteRef element is never written.
                If FromInvSiteRef_ListID <> "" Or FromInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteRef", "", "", "")
                    If FromInvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", FromInvSiteRef_ListID)
                    End If
                    ' ListID takes precedence. If both ListID and FullName are set, only ListID is
                    ' written, so a FullName that disagrees with the ListID is silently ignored.
                    If FromInvSiteRef_FullName <> "" And FromInvSiteRef_ListID = "" Then
                        .CreateElement("FullName", FromInvSiteRef_FullName)
                    End If
                    .EndAggregate("FromInventorySiteRef")
                End If
                If ToInvSiteRef_ListID <> "" Or ToInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteRef", "", "", "")
                    If ToInvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", ToInvSiteRef_ListID)
                    End If
                    If ToInvSiteRef_FullName <> "" And ToInvSiteRef_ListID = "" Then
                        .CreateElement("FullName", ToInvSiteRef_FullName)
                    End If
                    .EndAggregate("ToInventorySiteRef")
                End If
                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If
                ' Sorting replaces the field itself, so the line order stays changed after this
                ' call, including for any later build.
                If gSortRecordsBySeqNum Then
                    SortTransferInventoryLineRetBySeqNum()
                End If
                For Each lineItem In transferInventoryLineRetList

                    lineItem.BuildXml_AddRq()

                Next

            End With

            Return ""

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXmlAddRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Same layout as BuildXml_AddRq, except that TxnID and EditSequence come first and
    ''' ExternalGUID is not written. Lines are built with their modify form.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try
            With gXmlBuilder

                If TxnID <> "" Then
                    .CreateElement("TxnID", TxnID)
                End If
                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If
                If TxnDate <> "" Then
                    ' As in the add request, the date is written only when QBFormatDate returns a
                    ' non-empty result.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If
                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If
                If FromInvSiteRef_ListID <> "" Or FromInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("FromInventorySiteRef", "", "", "")
                    If FromInvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", FromInvSiteRef_ListID)
                    End If
                    ' FullName is written only when ListID is empty, the same rule as in the add
                    ' request.
                    If FromInvSiteRef_FullName <> "" And FromInvSiteRef_ListID = "" Then
                        .CreateElement("FullName", FromInvSiteRef_FullName)
                    End If
                    .EndAggregate("FromInventorySiteRef")
                End If
                If ToInvSiteRef_ListID <> "" Or ToInvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ToInventorySiteRef", "", "", "")
                    If ToInvSiteRef_ListID <> "" Then
                        .CreateElement("ListID", ToInvSiteRef_ListID)
                    End If
                    If ToInvSiteRef_FullName <> "" And ToInvSiteRef_ListID = "" Then
                        .CreateElement("FullName", ToInvSiteRef_FullName)
                    End If
                    .EndAggregate("ToInventorySiteRef")
                End If
                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                ' Reorders the lines in place before they are written, as in BuildXml_AddRq.
                If gSortRecordsBySeqNum Then
                    SortTransferInventoryLineRetBySeqNum()
                End If
                For Each lineItem In transferInventoryLineRetList

                    lineItem.BuildXml_ModRq()

                Next

            End With

            Return ""

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXml_ModRq. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Orders the lines by SeqNum, then moves any line marked -1 in SeqNum or TxnLineID to the end.
    ''' Both groups keep their sorted relative order. For example, SeqNums 3, -1, 1 sort to -1, 1,
    ''' 3. The first pass keeps 1 and 3, and the second appends -1, giving 1, 3, -1.
    ''' </summary>
    Private Sub SortTransferInventoryLineRetBySeqNum()

        Try
            Dim sortedList As New List(Of TransferInventoryLineRet)
            ' LINQ Order By is a stable sort, so lines with equal SeqNum keep their original
            ' relative order.
            sortedList = (From c In transferInventoryLineRetList Order By c.SeqNum).ToList
            ' The field is rebuilt from sortedList, so anything holding a reference to the old
            ' list no longer sees the lines the BuildXml functions write.
            transferInventoryLineRetList = New List(Of TransferInventoryLineRet)

            For Each lineItem In sortedList
                ' This test and the one in the second loop are exact complements, so each line
                ' lands in exactly one pass and none is lost or duplicated.
                If lineItem.SeqNum <> -1 And lineItem.TxnLineID <> "-1" Then
                    transferInventoryLineRetList.Add(lineItem)
                End If
            Next

            For Each lineItem In sortedList
                ' Lines matched here are appended after all normally numbered lines, in the same
                ' order they had after sorting.
                If lineItem.SeqNum = -1 Or lineItem.TxnLineID = "-1" Then
                    transferInventoryLineRetList.Add(lineItem)
                End If
            Next
        Catch ex As Exception
            ' Logged and reported like the other handlers, but nothing is returned. The caller
            ' goes on to build whatever list the field holds at that point.
            glog.LogEntry(gError, ex.Message & ". " & "Method: SortTransferInventoryLineRetBySeqNum. TransferInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("TransferInventory", "SortTransferInventoryLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
End Class
