' Holds one to-do record as strings, filled from a database row, checked, and then written as XML
' elements into the shared gXmlBuilder. A caller runs SetDataFromDB first, which also sets the
' global gIDKEYUpdating that every method's error handler puts into its log text. The caller then
' runs the CheckBeforeSend method for an add or a modify, and then the matching BuildXml method.
' Every function returns an empty string on success and a message otherwise, and every handler
' logs through glog and NewError instead of rethrowing.
Option Strict Off
Option Explicit On
Imports SDKCore10.Module_SDKCore
Public Class ToDo

#Region "PROPERTIES"
    ''' <summary>
    ''' Every field is text and starts as "". The builders treat "" as absent and write no element
    ''' for it.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Notes As String = ""
    Public Type As String = ""
    Public Priority As String = ""
    ''' <summary>
    ''' IsActive and IsDone keep the raw text from the row and are converted by QBFormatBoolean only
    ''' when the XML is built.
    ''' </summary>
    Public IsActive As String = ""
    Public IsDone As String = ""
    ''' <summary>
    ''' ReminderDate is reformatted by QBFormatDate at build time. If that yields "", the date is
    ''' left out, while ReminderTime is written exactly as stored.
    ''' </summary>
    Public ReminderDate As String = ""
    Public ReminderTime As String = ""
    ''' <summary>
    ''' Of the four reference pairs (Customer, Employee, Lead, Vendor), the builders write at most
    ''' one, and within it ListID takes precedence over FullName.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public EmployeeRef_ListID As String = ""
    Public EmployeeRef_FullName As String = ""
    Public LeadRef_ListID As String = ""
    Public LeadRef_FullName As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = ""
#End Region

    ''' <summary>
    ''' dr is declared as Object, so dr("Column") is late-bound, which Option Strict Off allows. A
    ''' missing column throws partway through, so fields read before it hold the new values and
    ''' later fields keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("Type")) Then Type = "" Else Type = dr("Type")
            If IsDBNull(dr("Priority")) Then Priority = "" Else Priority = dr("Priority")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("IsDone")) Then IsDone = "" Else IsDone = dr("IsDone")
            If IsDBNull(dr("ReminderDate")) Then ReminderDate = "" Else ReminderDate = dr("ReminderDate")
            If IsDBNull(dr("ReminderTime")) Then ReminderTime = "" Else ReminderTime = dr("ReminderTime")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("EmployeeRef_ListID")) Then EmployeeRef_ListID = "" Else EmployeeRef_ListID = dr("EmployeeRef_ListID")
            If IsDBNull(dr("EmployeeRef_FullName")) Then EmployeeRef_FullName = "" Else EmployeeRef_FullName = dr("EmployeeRef_FullName")
            If IsDBNull(dr("LeadRef_ListID")) Then LeadRef_ListID = "" Else LeadRef_ListID = dr("LeadRef_ListID")
            If IsDBNull(dr("LeadRef_FullName")) Then LeadRef_FullName = "" Else LeadRef_FullName = dr("LeadRef_FullName")
            If IsDBNull(dr("VendorRef_ListID")) Then VendorRef_ListID = "" Else VendorRef_ListID = dr("VendorRef_ListID")
            If IsDBNull(dr("VendorRef_FullName")) Then VendorRef_FullName = "" Else VendorRef_FullName = dr("VendorRef_FullName")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Operation is the only field changed on load: it is lower-cased, so "ADD" is stored
            ' as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ToDo: " & gIDKEYUpdating, gMyName, False)
            Call NewError("ToDo", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Checks before an add. Notes is the only required value, so the result is "" or the single
    ''' Notes message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sError As String = ""
            If Notes = "" Then sError = sError & "To add a ToDo record, you need to enter Notes."

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            Call NewError("ToDo", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned so the caller gets a non-empty string and treats the
            ' record as not ready.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Both tests run independently, and the messages are joined with no separator. With ListID and
    ''' EditSequence both empty, the result is the two sentences back to back.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sError As String = ""
            If ListID = "" Then sError = sError & "To update a ToDo record, you have to provide a valid ListID."
            If EditSequence = "" Then sError = sError & "To update a ToDo record, you have to provide a valid EditSequence."

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            Call NewError("ToDo", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements for an add to the shared gXmlBuilder in exactly the order of the statements
    ''' below. Anything written before an exception stays in the builder, and the error text is
    ''' returned.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                'Required element, required value

                If Notes <> "" Then .CreateElement("Notes", Notes)

                ' Values are passed through QBFormatBoolean, so the stored text need not already
                ' be in the form the request expects.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Type <> "" Then .CreateElement("Type", Type)
                If Priority <> "" Then .CreateElement("Priority", Priority)
                'Aggregate
                '--Choice
                If (CustomerRef_ListID <> "" Or CustomerRef_FullName <> "") Then
                    ' Reached only when a customer value exists. The nested Else chain means a
                    ' later reference is written only if every earlier one is empty. Example:
                    ' CustomerRef_FullName "A" together with VendorRef_ListID "V1" produces only a
                    ' CustomerRef holding FullName "A".
                    .OpenAggregateOnly("CustomerRef", "", "", "")

                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    ' FullName is written only when ListID is empty. With both set, the aggregate
                    ' holds just the ListID.
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)

                    .EndAggregate("CustomerRef")
                Else
                    If (EmployeeRef_ListID <> "" Or EmployeeRef_FullName <> "") Then
                        .OpenAggregateOnly("EmployeeRef", "", "", "")

                        ' Same rule as for the customer: ListID wins, and FullName is used only on
                        ' its own.
                        If EmployeeRef_ListID <> "" Then .CreateElement("ListID", EmployeeRef_ListID)
                        If EmployeeRef_FullName <> "" And EmployeeRef_ListID = "" Then .CreateElement("FullName", EmployeeRef_FullName)

                        .EndAggregate("EmployeeRef")
                    Else
                        If (LeadRef_ListID <> "" Or LeadRef_FullName <> "") Then
                            .OpenAggregateOnly("LeadRef", "", "", "")

                            ' Same ListID-over-FullName rule for the lead reference.
                            If LeadRef_ListID <> "" Then .CreateElement("ListID", LeadRef_ListID)
                            If LeadRef_FullName <> "" And LeadRef_ListID = "" Then .CreateElement("FullName", LeadRef_FullName)

                            .EndAggregate("LeadRef")
                        Else
                            If (VendorRef_ListID <> "" Or VendorRef_FullName <> "") Then
                                .OpenAggregateOnly("VendorRef", "", "", "")

                                ' Last in the chain, so the vendor reference is written only when
                                ' the customer, employee and lead pairs are all empty.
                                If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                                If VendorRef_FullName <> "" And VendorRef_ListID = "" Then .CreateElement("FullName", VendorRef_FullName)

                                .EndAggregate("VendorRef")
                            End If
                        End If
                    End If

                End If

                ' IsDone comes after the reference aggregate, following the statement order above.
                If IsDone <> "" Then .CreateElement("IsDone", .QBFormatBoolean(IsDone))
                If ReminderDate <> "" Then
                    ' QBFormatDate is called twice, once to test the result and once to write it.
                    ' A date it cannot format produces no element rather than an empty one.
                    If .QBFormatDate(ReminderDate) <> "" Then .CreateElement("ReminderDate", .QBFormatDate(ReminderDate))
                End If
                ' ReminderTime is copied unformatted.
                If ReminderTime <> "" Then .CreateElement("ReminderTime", ReminderTime)
            End With
            ' An empty string tells the caller the elements were written without an exception.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            Call NewError("ToDo", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same as BuildXml_AddRq, but first writes ListID and EditSequence. Each of those is written
    ''' only when non-empty, so if CheckBeforeSend_ModRq was not run, a missing identifier is simply
    ''' left out.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                'Required element, required value
                If ListID <> "" Then .CreateElement("ListID", ListID)
                'Required element, required value
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                'Required element, optional value

                If Notes <> "" Then .CreateElement("Notes", Notes)

                ' From here on the elements, formatting and reference choice are the same as in
                ' the add builder.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If Type <> "" Then .CreateElement("Type", Type)
                If Priority <> "" Then .CreateElement("Priority", Priority)
                'Aggregate
                '--Choice
                If (CustomerRef_ListID <> "" Or CustomerRef_FullName <> "") Then
                    ' Same Customer-then-Employee-then-Lead-then-Vendor precedence as in the add
                    ' request.
                    .OpenAggregateOnly("CustomerRef", "", "", "")

                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)

                    .EndAggregate("CustomerRef")
                Else
                    If (EmployeeRef_ListID <> "" Or EmployeeRef_FullName <> "") Then
                        .OpenAggregateOnly("EmployeeRef", "", "", "")

                        If EmployeeRef_ListID <> "" Then .CreateElement("ListID", EmployeeRef_ListID)
                        If EmployeeRef_FullName <> "" And EmployeeRef_ListID = "" Then .CreateElement("FullName", EmployeeRef_FullName)

                        .EndAggregate("EmployeeRef")
                    Else
                        If (LeadRef_ListID <> "" Or LeadRef_FullName <> "") Then
                            .OpenAggregateOnly("LeadRef", "", "", "")

                            If LeadRef_ListID <> "" Then .CreateElement("ListID", LeadRef_ListID)
                            If LeadRef_FullName <> "" And LeadRef_ListID = "" Then .CreateElement("FullName", LeadRef_FullName)

                            .EndAggregate("LeadRef")
                        Else
                            If (VendorRef_ListID <> "" Or VendorRef_FullName <> "") Then
                                .OpenAggregateOnly("VendorRef", "", "", "")

                                If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                                If VendorRef_FullName <> "" And VendorRef_ListID = "" Then .CreateElement("FullName", VendorRef_FullName)

                                .EndAggregate("VendorRef")
                            End If
                        End If
                    End If

                End If
                If IsDone <> "" Then .CreateElement("IsDone", .QBFormatBoolean(IsDone))
                If ReminderDate <> "" Then
                    ' A date that QBFormatDate turns into "" is dropped here as well.
                    If .QBFormatDate(ReminderDate) <> "" Then .CreateElement("ReminderDate", .QBFormatDate(ReminderDate))
                End If
                If ReminderTime <> "" Then .CreateElement("ReminderTime", ReminderTime)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ToDo: " & gIDKEYUpdating, gMyName, False)
            Call NewError("ToDo", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the other functions, the error text is returned as the failure signal.
            Return ex.Message
        End Try
    End Function

End Class
