''' <summary>
''' Carries one price level record, with its per-item entries, from a database row into add and
''' modify XML requests. SetDataFromDB fills the fields and puts ListID in the shared
''' gIDKEYUpdating, which later error messages quote. CheckBeforeSend_AddRq or CheckBeforeSend_ModRq
''' returns accumulated validation text, and BuildXml_AddRq or BuildXml_ModRq writes elements into
''' the shared gXmlBuilder. The check and build methods also walk priceLevelPerItemRetList and hand
''' each item to that item's matching method. Each method catches its own errors, passes them to
''' glog.LogEntry and NewError, and returns the message instead of throwing.
''' </summary>
Public Class PriceLevel

#Region "CUSTOM CODE"

#End Region

    ''' <summary>
    ''' Filled outside this class. The build methods write its entries only when
    ''' PriceLevelFixedPercentage is empty, and sorting replaces this list with a new instance.
    ''' </summary>
    Public priceLevelPerItemRetList As New List(Of PriceLevelPerItemRet)

    Public ListID As String = "" 'IDTYPE
    Public TimeCreated As String = "" 'DATETIMETYPE
    Public TimeModified As String = "" 'DATETIMETYPE
    Public EditSequence As String = "" 'STRTYPE
    Public Name As String = "" 'STR50TYPE
    Public IsActive As String = "" 'BOOLTYPE
    Public PriceLevelType As String = "" 'ENUMTYPE
    ''' <summary>
    ''' Kept as text and parsed with Decimal.Parse only when the XML is built, so a non-numeric
    ''' value fails there rather than on load.
    ''' </summary>
    Public PriceLevelFixedPercentage As String = "" 'PERCENTTYPE
    Public CurrencyRef_ListID As String = "" 'IDTYPE
    Public CurrencyRef_FullName As String = "" 'STR64TYPE
    Public UserData As String = "" 'STRTYPE
    ''' <summary>
    ''' Stored lowercased by SetDataFromDB, so "Add" becomes "add".
    ''' </summary>
    Public Operation As String = "" 'enumTxnOperation


    Public Sub SetDataFromDB(ByRef dr) 'TABLE QB: PriceLevel
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")

            ' Set right after ListID is read, so errors from later steps and from the other
            ' methods quote this record's ID. If reading ListID itself fails, the previous
            ' record's ID is still in place.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("PriceLevelType")) Then PriceLevelType = "" Else PriceLevelType = dr("PriceLevelType")
            If IsDBNull(dr("PriceLevelFixedPercentage")) Then PriceLevelFixedPercentage = "" Else PriceLevelFixedPercentage = dr("PriceLevelFixedPercentage")

            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")

            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PriceLevel: " & gIDKEYUpdating, gMyName, False)
            NewError("PriceLevel", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try 'try
    End Sub 'SetDataFromDB


    ''' <summary>
    ''' Messages are joined with no separator, so an empty result means no check added anything. A
    ''' caught exception returns its own message, which a caller sees the same way as validation
    ''' text.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sError As String = ""
            If Name = "" Then sError = sError & "To add a PriceLevel record, you need to enter a name."

            For Each li As PriceLevelPerItemRet In priceLevelPerItemRetList
                ' Each item's own add check is given the same sError string.
                li.CheckBeforeSend_AddRq(sError)
            Next

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PriceLevel: " & gIDKEYUpdating, gMyName, False)
            NewError("PriceLevel", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try 'try
    End Function 'CheckBeforeSend_AddRq


    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sError As String = ""
            ' The two tests run independently, so a record missing both values gets two sentences
            ' joined back to back.
            If ListID = "" Then sError = sError & "To update a PriceLevel record, you have to provide a valid ListID."
            If EditSequence = "" Then sError = sError & "To update a PriceLevel record, you have to provide a valid EditSequence."

            For Each li As PriceLevelPerItemRet In priceLevelPerItemRetList
                li.CheckBeforeSend_ModRq(sError)
            Next

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. PriceLevel: " & gIDKEYUpdating, gMyName, False)
            NewError("PriceLevel", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try 'try
    End Function 'CheckBeforeSend_ModRq


    ''' <summary>
    ''' Writes child elements straight into whatever gXmlBuilder currently has open, with no
    ''' enclosing aggregate of its own, and returns "" on success.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                ' A fixed percentage excludes the per-item list and CurrencyRef, so when it is set
                ' neither is written. For example, "10.5" parses to 10.5 and is formatted by
                ' QBFormatDecimal. A value like "abc" throws, and the Name and IsActive elements
                ' already written stay in the builder.
                If PriceLevelFixedPercentage <> "" Then
                    .CreateElement("PriceLevelFixedPercentage", .QBFormatDecimal(Decimal.Parse(PriceLevelFixedPercentage)))

                Else
                    If priceLevelPerItemRetList.Count > 0 Then
                        If gSortRecordsBySeqNum Then
                            SortPriceLevelPerItemRetBySeqNum()
                        End If
                        For Each li As PriceLevelPerItemRet In priceLevelPerItemRetList
                            li.BuildXml_AddRq()
                        Next
                    End If 'priceLevelPerItemRetList

                    If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                        .OpenAggregateOnly("CurrencyRef", "", "", "")
                        If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                        ' ListID takes priority: when both currency values are set, only ListID is
                        ' written, and FullName is written only when ListID is empty.
                        If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                        .EndAggregate("CurrencyRef")
                    End If 'CurrencyRef_ListID
                End If 'PriceLevelFixedPercentage
            End With 'gXmlBuilder

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PriceLevel: " & gIDKEYUpdating, gMyName, False)
            NewError("PriceLevel", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try 'try
    End Function 'BuildXml_AddRq


    ''' <summary>
    ''' Same layout as BuildXml_AddRq, except that ListID and EditSequence come first and the items
    ''' use their modify builder.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If PriceLevelFixedPercentage <> "" Then
                    .CreateElement("PriceLevelFixedPercentage", .QBFormatDecimal(Decimal.Parse(PriceLevelFixedPercentage)))

                Else
                    If priceLevelPerItemRetList.Count > 0 Then
                        If gSortRecordsBySeqNum Then
                            SortPriceLevelPerItemRetBySeqNum()
                        End If
                        For Each li As PriceLevelPerItemRet In priceLevelPerItemRetList
                            li.BuildXml_ModRq()
                        Next
                    End If 'priceLevelPerItemRetList

                    If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                        .OpenAggregateOnly("CurrencyRef", "", "", "")
                        If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                        If CurrencyRef_FullName <> "" And CurrencyRef_ListID = "" Then .CreateElement("FullName", CurrencyRef_FullName)
                        .EndAggregate("CurrencyRef")
                    End If 'CurrencyRef_ListID
                End If 'PriceLevelFixedPercentage
            End With 'gXmlBuilder

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. PriceLevel: " & gIDKEYUpdating, gMyName, False)
            NewError("PriceLevel", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try 'try
    End Function 'BuildXml_ModRq


    Private Sub SortPriceLevelPerItemRetBySeqNum()
        Try
            Dim sortedList As New List(Of PriceLevelPerItemRet) 'stores a sorted list by SeqNum
            ' LINQ Order By keeps items with equal SeqNums in their original order. It puts -1
            ' (unset) ahead of real numbers, so the two loops below move those items to the end.
            sortedList = (From li In priceLevelPerItemRetList Order By li.SeqNum).ToList

            priceLevelPerItemRetList = New List(Of PriceLevelPerItemRet)
            For Each li As PriceLevelPerItemRet In sortedList
                ' For example, SeqNums 3, -1, 1, -1 sort to -1, -1, 1, 3. This loop adds 1 and 3,
                ' then the next loop adds both -1 items in their original order, giving 1, 3, -1,
                ' -1.
                If li.SeqNum <> -1 Then priceLevelPerItemRetList.Add(li)
            Next

            For Each li As PriceLevelPerItemRet In sortedList
                If li.SeqNum = -1 Then priceLevelPerItemRetList.Add(li)
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortPriceLevelPerItemRetBySeqNum. PriceLevel", gMyName, False)
            NewError("PriceLevel", "SortPriceLevelPerItemRetBySeqNum", ex.Message, "")
        End Try 'try
    End Sub 'SortPriceLevelPerItemRetBySeqNum

End Class 'PriceLevel
