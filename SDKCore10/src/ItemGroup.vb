''' <summary>
''' Holds one item group as strings, with its lines in itemGroupLineRetList, and moves it from a
''' database row to request XML. SetDataFromDB fills the fields, turning DBNull into an empty
''' string, which means "not set" everywhere in the class. CheckBeforeSend_AddRq and
''' CheckBeforeSend_ModRq return an error text, empty when the record passes. BuildXml_AddRq and
''' BuildXml_ModRq append only non-empty fields to the shared gXmlBuilder, then let each line append
''' itself. Every method logs through glog and NewError, tagged with gIDKEYUpdating, which
''' SetDataFromDB sets to this record's ListID.
''' </summary>
Public Class ItemGroup
    ''' <summary>
    ''' Lines are written after the header fields by both BuildXml functions.
    ''' SortItemGroupLineRetBySeqNum swaps in a new list object, so a reference to the old list held
    ''' elsewhere keeps the old order.
    ''' </summary>
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    ''' <summary>
    ''' Must be non-empty for CheckBeforeSend_ModRq to pass. BuildXml_ModRq writes it first.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required by CheckBeforeSend_ModRq together with ListID.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Kept as raw text and passed through QBFormatBoolean only when the XML is built.
    ''' </summary>
    Public IsActive As String = ""
    Public BarCodeValue As String = ""
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public SpecialItemType As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are loaded only when gSDKDBVer &gt; 7. Otherwise they keep
    ''' their earlier values, which are empty on a new instance.
    ''' </summary>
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
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case by SetDataFromDB.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so each column named here must exist in the
    ''' row. A missing column throws and jumps to Catch, which leaves every later field at its
    ''' earlier value. The error is not rethrown, so callers learn of it only through NewError.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            ' Set before the other fields are read, so any error from here on is tagged with this
            ' record's key. If reading ListID itself fails, the tag is still the previous record's
            ' key.
            gIDKEYUpdating = ListID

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

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_ListID")) Then
                UnitOfMeasureSetRef_ListID = ""
            Else
                UnitOfMeasureSetRef_ListID = dr("UnitOfMeasureSetRef_ListID")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_FullName")) Then
                UnitOfMeasureSetRef_FullName = ""
            Else
                UnitOfMeasureSetRef_FullName = dr("UnitOfMeasureSetRef_FullName")
            End If

            If IsDBNull(dr("ItemDesc")) Then
                ItemDesc = ""
            Else
                ItemDesc = dr("ItemDesc")
            End If

            If IsDBNull(dr("IsPrintItemsInGroup")) Then
                IsPrintItemsInGroup = ""
            Else
                IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            End If

            If IsDBNull(dr("SpecialItemType")) Then
                SpecialItemType = ""
            Else
                SpecialItemType = dr("SpecialItemType")
            End If

            ' When gSDKDBVer is 7 or lower, none of the CustomField columns are read, so the row
            ' does not need to contain them.
            If gSDKDBVer > 7 Then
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
                ' Lower-cased so that values such as "ADD" and "Add" are both stored as "add".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Name is the only field this check requires. A non-empty return means failure, either because
    ''' of the validation message or because of an exception message from Catch.
    ''' </summary>
    Function CheckBeforeSend_AddRq() As String
        Try
            Dim tmpStrErr As String = ""

            'Validate Required Field

            If Name = "" Then
                tmpStrErr = tmpStrErr & "To add an ItemGroup record, you need to enter a name."
            End If

            Return tmpStrErr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Messages are joined with no separator. If both ListID and EditSequence are missing, the two
    ''' sentences come back run together in one string.
    ''' </summary>
    Function CheckBeforeSend_ModRq() As String
        Try
            Dim tmpStrErr As String = ""

            If ListID = "" Then
                tmpStrErr = tmpStrErr & "To update an ItemGroup record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                tmpStrErr = tmpStrErr & "To update an ItemGroup record, you have to provide a valid EditSequence."
            End If

            Return tmpStrErr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes into the shared gXmlBuilder and does not open or close the outer request aggregate,
    ''' so the caller must do both. Returns "" on success. On an exception it returns the message,
    ''' and the builder may already hold part of the record.
    ''' </summary>
    Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Not Name = "" Then .CreateElement("Name", Name)

                If Not BarCodeValue = "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If

                If Not IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If Not ItemDesc = "" Then .CreateElement("ItemDesc", ItemDesc)

                ' ListID takes priority over FullName. With ListID "A" and FullName "Each", only
                ' ListID is written. With only FullName "Each", FullName is written. If both are
                ' empty, the aggregate is omitted.
                If Not UnitOfMeasureSetRef_ListID = "" Or Not UnitOfMeasureSetRef_FullName = "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef")
                    If Not UnitOfMeasureSetRef_ListID = "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If (Not UnitOfMeasureSetRef_FullName = "" And UnitOfMeasureSetRef_ListID = "") Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                If Not IsPrintItemsInGroup = "" Then .CreateElement("IsPrintItemsInGroup", .QBFormatBoolean(IsPrintItemsInGroup))

                If Not ExternalGUID = "" Then .CreateElement("ExternalGUID", ExternalGUID)

                ' Sorts before the loop so that lines are emitted in SeqNum order, with new lines
                ' at the end.
                If gSortRecordsBySeqNum Then SortItemGroupLineRetBySeqNum()

                ' Each line appends its own elements to the same gXmlBuilder, after the header
                ' fields. Its return value is ignored here, so a failing line does not stop the
                ' rest.
                For Each lineRet As ItemGroupLineRet In itemGroupLineRetList
                    lineRet.BuildXml_AddRq()
                Next

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same layout as BuildXml_AddRq, but it starts with ListID and EditSequence and never writes
    ''' ExternalGUID. Return values follow the same convention.
    ''' </summary>
    Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If Not ListID = "" Then .CreateElement("ListID", ListID)
                If Not EditSequence = "" Then .CreateElement("EditSequence", EditSequence)
                If Not Name = "" Then .CreateElement("Name", Name)

                If Not BarCodeValue = "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If

                If Not IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If Not ItemDesc = "" Then .CreateElement("ItemDesc", ItemDesc)

                ' Follows the same ListID-over-FullName rule as in BuildXml_AddRq.
                If Not UnitOfMeasureSetRef_ListID = "" Or Not UnitOfMeasureSetRef_FullName = "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef")
                    If Not UnitOfMeasureSetRef_ListID = "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If (Not UnitOfMeasureSetRef_FullName = "" And UnitOfMeasureSetRef_ListID = "") Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                If Not IsPrintItemsInGroup = "" Then .CreateElement("IsPrintItemsInGroup", .QBFormatBoolean(IsPrintItemsInGroup))

                If gSortRecordsBySeqNum Then SortItemGroupLineRetBySeqNum()

                ' Lines use their modify form here, and the order is again set by the optional
                ' sort above.
                For Each lineRet As ItemGroupLineRet In itemGroupLineRetList
                    lineRet.BuildXml_ModRq()
                Next

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is a stable sort on SeqNum. The list is then rebuilt in two passes: existing lines
    ''' first, then lines with SeqNum -1 or TxnLineID "-1". For example, SeqNums 3, -1, 1 with real
    ''' TxnLineIDs sort to -1, 1, 3, and the passes produce 1, 3, -1.
    ''' </summary>
    Private Sub SortItemGroupLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ItemGroupLineRet)
            sortedList = itemGroupLineRetList.OrderBy(Function(ItemGroupLineRet) ItemGroupLineRet.SeqNum).ToList()

            ' Reassigns the field rather than clearing it. sortedList is a separate list built by
            ' ToList, so both passes still read every line.
            itemGroupLineRetList = New List(Of ItemGroupLineRet) 'Clear original list for use with sorted list
            For Each Obj As ItemGroupLineRet In sortedList
                'Add data records first
                If Obj.SeqNum <> -1 And Obj.TxnLineID <> "-1" Then itemGroupLineRetList.Add(Obj)
            Next
            ' The second pass uses the exact negation of the first pass's condition. Each line
            ' therefore lands in exactly one pass and none is lost or duplicated.
            For Each Obj As ItemGroupLineRet In sortedList
                'Add new records last
                If Obj.SeqNum = -1 Or Obj.TxnLineID = "-1" Then itemGroupLineRetList.Add(Obj)
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemGroupLineRetBySeqNum. ItemGroup: " & gIDKEYUpdating, gMyName)
            NewError("ItemGroup", "SortItemGroupLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
