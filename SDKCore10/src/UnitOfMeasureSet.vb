''' <summary>
''' Models a unit-of-measure set and its two child lists, related units and default units.
''' SetDataFromDB loads the scalar fields from a database row. CheckBeforeSend_AddRq gathers
''' messages for missing required values. BuildXml_AddRq writes the record into the shared
''' gXmlBuilder, optionally sorting the children by SeqNum first. BuildXml_AddRq skips empty values
''' rather than rejecting them, so the required-field checks exist only in CheckBeforeSend_AddRq.
''' This class never adds entries to the child lists itself; it only validates, sorts and serializes
''' them.
''' </summary>
Public Class UnitOfMeasureSet
#Region "Constructor"
    Public Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        UnitOfMeasureType = ""
        BaseUnitName = ""
        BaseUnitAbbreviation = ""
        UserData = ""
        Operation = ""
    End Sub
#End Region


#Region "Member Fields"
    ''' <summary>
    ''' The sort methods replace these lists with new instances, so a reference taken to a list
    ''' before sorting keeps the old order.
    ''' </summary>
    Public relatedUnitRetList As New List(Of RelatedUnitRet)
    Public defaultUnitRetList As New List(Of DefaultUnitRet)

    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public UnitOfMeasureType As String
    Public BaseUnitName As String
    Public BaseUnitAbbreviation As String
    Public UserData As String
    Public Operation As String
#End Region

    ''' <summary>
    ''' Uses the same null-to-empty pattern for every column. It stops at the first failing column,
    ''' leaving the later fields unchanged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' The key is stored right after ListID is read, so any later error in this class is
            ' logged against this record. If reading ListID itself fails, the previous key is
            ' logged instead.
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
            If IsDBNull(dr("UnitOfMeasureType")) Then
                UnitOfMeasureType = ""
            Else
                UnitOfMeasureType = dr("UnitOfMeasureType")
            End If
            If IsDBNull(dr("BaseUnitName")) Then
                BaseUnitName = ""
            Else
                BaseUnitName = dr("BaseUnitName")
            End If
            If IsDBNull(dr("BaseUnitAbbreviation")) Then
                BaseUnitAbbreviation = ""
            Else
                BaseUnitAbbreviation = dr("BaseUnitAbbreviation")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Operation is the only field normalized on load: "Add" is stored as "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when nothing is missing. Otherwise it returns the concatenated messages, or the
    ''' exception text if an exception occurs, so any non-empty result means the record should not
    ''' be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ErrMessage As String = ""

            ' Messages are appended without separators. With Name and BaseUnitName both empty, the
            ' result is two sentences run together with no space between them.
            If Name = "" Then ErrMessage &= "To add an UnitOfMeasureSet record, you need to enter a name."
            If UnitOfMeasureType = "" Then ErrMessage &= "To add an UnitOfMeasureSet record, you need to enter an UnitOfMeasureType."
            If BaseUnitName = "" Then ErrMessage &= "To add an UnitOfMeasureSet record, you need to enter a BaseUnitName."
            If BaseUnitAbbreviation = "" Then ErrMessage &= "To add an UnitOfMeasureSet record, you need to enter a BaseUnitAbbreviation."

            ' The accumulated message is passed to each child's own check, first for every related
            ' unit and then for every default unit.
            For Each relatedUnit As RelatedUnitRet In relatedUnitRetList
                relatedUnit.CheckBeforeSend_AddRq(ErrMessage)
            Next

            For Each defaultUnit As DefaultUnitRet In defaultUnitRetList
                defaultUnit.CheckBeforeSend_AddRq(ErrMessage)
            Next

            Return ErrMessage
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes its elements in this order: Name, IsActive, UnitOfMeasureType, the BaseUnit
    ''' aggregate, the related units and then the default units. Fields left as "" produce no
    ''' element. It returns "" on success and the exception text on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim xmlBuilder As XMLBLDR = gXmlBuilder
            If Name <> "" Then xmlBuilder.CreateElement("Name", Name)
            If IsActive <> "" Then xmlBuilder.CreateElement("IsActive", IsActive)
            If UnitOfMeasureType <> "" Then xmlBuilder.CreateElement("UnitOfMeasureType", UnitOfMeasureType)
            ' The aggregate is opened if either part is present. With only BaseUnitName set, it
            ' contains just a Name element.
            If BaseUnitName <> "" Or BaseUnitAbbreviation <> "" Then
                xmlBuilder.OpenAggregateOnly("BaseUnit", "", "", "")
                If BaseUnitName <> "" Then xmlBuilder.CreateElement("Name", BaseUnitName)
                If BaseUnitAbbreviation <> "" Then xmlBuilder.CreateElement("Abbreviation", BaseUnitAbbreviation)
                xmlBuilder.EndAggregate("BaseUnit")
            End If

            ' Without the flag, the children are written in whatever order their lists already
            ' hold.
            If gSortRecordsBySeqNum Then SortRelatedUnitRetBySeqNum()
            For Each relatedUnit As RelatedUnitRet In relatedUnitRetList
                relatedUnit.BuildXml_AddRq()
            Next

            If gSortRecordsBySeqNum Then SortDefaultUnitRetBySeqNum()
            For Each defaultUnit As DefaultUnitRet In defaultUnitRetList
                defaultUnit.BuildXml_AddRq()
            Next

            ' This clears only the local variable; gXmlBuilder still refers to the builder that
            ' received the elements.
            xmlBuilder = Nothing

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Sorts ascending by SeqNum and then moves the entries whose SeqNum is -1 to the end. For
    ''' example, SeqNums 3, -1, 1 sort to -1, 1, 3. The first pass keeps 1 and 3, and the second
    ''' pass appends -1, giving 1, 3, -1. Other negative values stay at the front.
    ''' </summary>
    Private Sub SortDefaultUnitRetBySeqNum()
        Try
            Dim SortedpmLines As New List(Of DefaultUnitRet)
            SortedpmLines = (From p As DefaultUnitRet In defaultUnitRetList
                             Order By p.SeqNum).ToList

            defaultUnitRetList = New List(Of DefaultUnitRet)

            For Each li As DefaultUnitRet In SortedpmLines
                If li.SeqNum <> -1 Then
                    defaultUnitRetList.Add(li)
                End If
            Next

            For Each li As DefaultUnitRet In SortedpmLines
                If li.SeqNum = -1 Then
                    defaultUnitRetList.Add(li)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: " & "SortDefaultUnitRetBySeqNum" & ". UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SortDefaultUnitRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same ordering rule as SortDefaultUnitRetBySeqNum to the related units: ascending
    ''' SeqNum, with -1 entries appended last.
    ''' </summary>
    Private Sub SortRelatedUnitRetBySeqNum()
        Try
            Dim SortedpmLines As New List(Of RelatedUnitRet)
            SortedpmLines = (From p As RelatedUnitRet In relatedUnitRetList
                             Order By p.SeqNum).ToList

            relatedUnitRetList = New List(Of RelatedUnitRet)

            For Each li As RelatedUnitRet In SortedpmLines
                If li.SeqNum <> -1 Then
                    relatedUnitRetList.Add(li)
                End If
            Next

            For Each li As RelatedUnitRet In SortedpmLines
                If li.SeqNum = -1 Then
                    relatedUnitRetList.Add(li)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: " & "SortRelatedUnitRetBySeqNum" & ". UnitOfMeasureSet: " & gIDKEYUpdating, gMyName, False)
            NewError("UnitOfMeasureSet", "SortRelatedUnitRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
