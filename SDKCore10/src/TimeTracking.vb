' Holds one time-tracking record as plain strings and turns it into XML request fragments.
' SetDataFromDB fills the fields from a data row and records TxnID in the global gIDKEYUpdating,
' which every error message in the class then reports. CheckBeforeSend_AddRq or
' CheckBeforeSend_ModRq returns the validation text for its request, and BuildXml_AddRq or
' BuildXml_ModRq appends elements to the shared gXmlBuilder. Each of these four returns an empty
' string on success and message text otherwise. An empty string in any field means "not set"
' throughout.
Imports System.Xml.XPath
Imports Microsoft.VisualBasic
''' <summary>
''' Every field is a String, including Rate, Duration and the flags, so no type or format checking
''' happens here. TimeCreated, TimeModified, TxnNumber, Rate, UserData and Operation are loaded but
''' are never written into either XML request.
''' </summary>
Public Class TimeTracking
    Public TxnID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public TxnNumber As String
    Public TxnDate As String
    Public EntityRef_ListID As String
    Public EntityRef_FullName As String
    Public CustomerRef_ListID As String
    Public CustomerRef_FullName As String
    Public ItemServiceRef_ListID As String
    Public ItemServiceRef_FullName As String
    Public Rate As String
    Public Duration As String
    Public ClassRef_ListID As String
    Public ClassRef_FullName As String
    Public PayrollItemWageRef_ListID As String
    Public PayrollItemWageRef_FullName As String
    Public Notes As String
    Public IsBillable As String
    Public IsBilled As String
    Public BillableStatus As String            ' out 5.0
    Public ExternalGUID As String
    Public UserData As String
    Public Operation As String

    ''' <summary>
    ''' Starting every field at "" rather than Nothing lets the later `= ""` and `&lt;&gt; ""` tests
    ''' treat unset fields uniformly.
    ''' </summary>
    Public Sub New()
        TxnID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        TxnNumber = ""
        TxnDate = ""
        EntityRef_ListID = ""
        EntityRef_FullName = ""
        CustomerRef_ListID = ""
        CustomerRef_FullName = ""
        ItemServiceRef_ListID = ""
        ItemServiceRef_FullName = ""
        Rate = ""
        Duration = ""
        ClassRef_ListID = ""
        ClassRef_FullName = ""
        PayrollItemWageRef_ListID = ""
        PayrollItemWageRef_FullName = ""
        Notes = ""
        IsBillable = ""
        IsBilled = ""
        BillableStatus = ""
        ExternalGUID = ""
        UserData = ""
        Operation = ""
    End Sub

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so a row lacking any listed column throws. A
    ''' DBNull value becomes "". Values are copied in a fixed order, so on an exception the fields
    ''' before the failing column hold the new row's values and the rest keep their previous ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set straight after TxnID so that a failure on any later column is logged against
            ' this record. A failure while reading TxnID itself is reported under whatever id an
            ' earlier record left there.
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
            If IsDBNull(dr("EntityRef_ListID")) Then
                EntityRef_ListID = ""
            Else
                EntityRef_ListID = dr("EntityRef_ListID")
            End If
            If IsDBNull(dr("EntityRef_FullName")) Then
                EntityRef_FullName = ""
            Else
                EntityRef_FullName = dr("EntityRef_FullName")
            End If
            If IsDBNull(dr("CustomerRef_ListID")) Then
                CustomerRef_ListID = ""
            Else
                CustomerRef_ListID = dr("CustomerRef_ListID")
            End If
            If IsDBNull(dr("CustomerRef_FullName")) Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = dr("CustomerRef_FullName")
            End If
            If IsDBNull(dr("ItemServiceRef_ListID")) Then
                ItemServiceRef_ListID = ""
            Else
                ItemServiceRef_ListID = dr("ItemServiceRef_ListID")
            End If
            If IsDBNull(dr("ItemServiceRef_FullName")) Then
                ItemServiceRef_FullName = ""
            Else
                ItemServiceRef_FullName = dr("ItemServiceRef_FullName")
            End If
            If IsDBNull(dr("Rate")) Then
                Rate = ""
            Else
                Rate = dr("Rate")
            End If
            If IsDBNull(dr("Duration")) Then
                Duration = ""
            Else
                Duration = dr("Duration")
            End If
            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("PayrollItemWageRef_ListID")) Then
                PayrollItemWageRef_ListID = ""
            Else
                PayrollItemWageRef_ListID = dr("PayrollItemWageRef_ListID")
            End If
            If IsDBNull(dr("PayrollItemWageRef_FullName")) Then
                PayrollItemWageRef_FullName = ""
            Else
                PayrollItemWageRef_FullName = dr("PayrollItemWageRef_FullName")
            End If
            If IsDBNull(dr("Notes")) Then
                Notes = ""
            Else
                Notes = dr("Notes")
            End If
            If IsDBNull(dr("IsBillable")) Then
                IsBillable = ""
            Else
                IsBillable = dr("IsBillable")
            End If
            If IsDBNull(dr("IsBilled")) Then
                IsBilled = ""
            Else
                IsBilled = dr("IsBilled")
            End If
            If IsDBNull(dr("BillableStatus")) Then    'out 5.0
                BillableStatus = ""
            Else
                BillableStatus = dr("BillableStatus")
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
                ' Operation is lower-cased on load, so callers comparing it should use lower-case
                ' values.
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' Errors are not rethrown. The caller cannot tell from this Sub whether the load
            ' completed.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#Region "BUILDXML"
    ''' <summary>
    ''' Messages are concatenated with no separator. For example, empty Duration and TxnDate give
    ''' "...enter a duration.To add a TimeTracking, you need to enter a TxnDate." A return of "" is
    ''' the only signal that the record passed.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim tempError As String = ""
            ' Either an EntityRef ListID or a FullName is enough. The builder later prefers ListID
            ' when both are set.
            If EntityRef_ListID = "" And EntityRef_FullName = "" Then tempError &= "To add a TimeTracking, you need to enter a EntityRef ListID or FullName."
            If Duration = "" Then tempError &= "To add a TimeTracking, you need to enter a duration."
            If TxnDate = "" Then tempError &= "To add a TimeTracking, you need to enter a TxnDate."
            Return tempError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned in place of validation text, so a caller that only
            ' tests for "" also treats this as a failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs TxnID, EditSequence and an EntityRef, but not Duration or TxnDate. An update
    ''' that leaves those empty simply omits them from the XML.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim tempError As String = ""
            If TxnID = "" Then tempError &= "To update a TimeTracking record, you have to provide a valid TxnID."
            If EditSequence = "" Then tempError &= "To update a TimeTracking record, you have to provide a valid EditSequence."
            If EntityRef_ListID = "" And EntityRef_FullName = "" Then tempError &= "To update a TimeTracking, you need to enter a EntityRef ListID or FullName."
            Return tempError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to the shared gXmlBuilder in a fixed order: TxnDate, EntityRef,
    ''' CustomerRef, ItemServiceRef, Duration, ClassRef, PayrollItemWageRef, Notes, the billable
    ''' element, then ExternalGUID. It opens no enclosing aggregate, and if an exception occurs
    ''' partway, the elements already written remain in the builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' QBFormatDate runs twice. If it yields "" for an unparseable date, TxnDate is
                ' silently omitted instead of failing.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                ' Every reference aggregate follows the same rule: it opens only if ListID or
                ' FullName is set, and it gets exactly one child, with ListID taking precedence.
                ' For example, ListID "A1" with FullName "Smith" emits only ListID A1.
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    ' Only the EntityRef FullName is trimmed. The other reference FullNames are
                    ' sent as stored.
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName.Trim)
                    .EndAggregate("EntityRef")
                End If
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ItemServiceRef_ListID <> "" Or ItemServiceRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemServiceRef", "", "", "")
                    If ItemServiceRef_ListID <> "" Then .CreateElement("ListID", ItemServiceRef_ListID)
                    If ItemServiceRef_FullName <> "" And ItemServiceRef_ListID = "" Then .CreateElement("FullName", ItemServiceRef_FullName)
                    .EndAggregate("ItemServiceRef")
                End If
                If Duration <> "" Then .CreateElement("Duration", Duration)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" And PayrollItemWageRef_ListID = "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                If Notes <> "" Then .CreateElement("Notes", Notes)

                ' out 5.0
                ' IsBillable

                Dim bstringValue As String = "NotBillable"
                ' gQBVersion is compared with the decimal 5, so for any version above 5 one
                ' BillableStatus element is always written, and for 5 or lower one IsBillable
                ' element is always written. The later mapping is: IsBillable true and IsBilled
                ' true gives HasBeenBilled; IsBillable true and IsBilled false gives Billable.
                If gQBVersion > 5D Then
                    If .QBFormatBoolean(IsBillable) = 1 Then
                        If .QBFormatBoolean(IsBilled) = 1 Then
                            bstringValue = "HasBeenBilled"
                        Else
                            bstringValue = "Billable"
                        End If
                    Else
                        ' When IsBillable is not true, only an exact, case-sensitive "Billable"
                        ' survives. A stored "HasBeenBilled" or "billable" with IsBillable empty
                        ' is sent as NotBillable.
                        If BillableStatus = "Billable" Then
                            bstringValue = "Billable"
                        Else
                            bstringValue = "NotBillable"
                        End If
                    End If
                    .CreateElement("BillableStatus", bstringValue)
                Else
                    ' IsBillable is written even when empty, with whatever QBFormatBoolean returns
                    ' for "". IsBilled and BillableStatus are ignored on this path.
                    .CreateElement("IsBillable", .QBFormatBoolean(IsBillable))
                End If

                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes TxnID and EditSequence first, then the same optional elements as BuildXml_AddRq,
    ''' using the same ListID-over-FullName rule for each reference. Like that method, it returns ""
    ''' on success and leaves partial output in gXmlBuilder on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Both identifiers are written only when non-empty. Their presence is enforced by
                ' CheckBeforeSend_ModRq, not here.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)

                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    ' EntityRef FullName is trimmed here too, matching the add request.
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName.Trim)
                    .EndAggregate("EntityRef")
                End If
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ItemServiceRef_ListID <> "" Or ItemServiceRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemServiceRef", "", "", "")
                    If ItemServiceRef_ListID <> "" Then .CreateElement("ListID", ItemServiceRef_ListID)
                    If ItemServiceRef_FullName <> "" And ItemServiceRef_ListID = "" Then .CreateElement("FullName", ItemServiceRef_FullName)
                    .EndAggregate("ItemServiceRef")
                End If
                If Duration <> "" Then .CreateElement("Duration", Duration)
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If PayrollItemWageRef_ListID <> "" Or PayrollItemWageRef_FullName <> "" Then
                    .OpenAggregateOnly("PayrollItemWageRef", "", "", "")
                    If PayrollItemWageRef_ListID <> "" Then .CreateElement("ListID", PayrollItemWageRef_ListID)
                    If PayrollItemWageRef_FullName <> "" And PayrollItemWageRef_ListID = "" Then .CreateElement("FullName", PayrollItemWageRef_FullName)
                    .EndAggregate("PayrollItemWageRef")
                End If
                ' Unlike the add request, ExternalGUID is never written for an update.
                If Notes <> "" Then .CreateElement("Notes", Notes)

                ' out 5.0
                ' IsBillable
                ' v5.0
                If BillableStatus <> "" Then .CreateElement("BillableStatus", BillableStatus)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. TimeTracking: " & gIDKEYUpdating, gMyName, False)
            NewError("TimeTracking", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region
End Class
