Imports System.Data.SqlClient
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10
Imports LSSchedulerServerController.Module_Controller
Imports LSEmailNotification.Module_EmailNotification

Partial Public Class Employees
#Region "Constructors/Initializing"

#End Region
#Region "Devs Region, SpecialNeed, enhancement needed, etc"

#End Region
#Region "Tablename QB"
#End Region
#Region "Main Functions"

#End Region

#Region "QB Xml Rq and Rs"

#End Region
#Region "QB Xml Parse Functions"
    ''' <summary>
    ''' Parses an employee add, modify or query response and appends one Employee per EmployeeRet to
    ''' _employeeList. Nothing is returned; failures are logged and recorded, and the list keeps
    ''' whatever was added before the failure.
    ''' </summary>
    Private Sub WalkEmployeeQueryRs(ByVal _employeeList As List(Of Employee), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        ' Loading, the status conversion and the loop all sit inside this one handler. A malformed
        ' document or a status that will not convert ends in the Catch below, and no later
        ' employee is read.
        Try
            ' A new XmlDocument is built on every call, so no document content carries over
            ' between calls. Apart from the list and the logging, the only value this method
            ' writes is gResponseNode.
            Dim docQbXml As New XmlDocument
            ' In Visual Basic a Nothing string compares equal to "", so passing Nothing also falls
            ' back to gResponse.
            If _Response <> "" Then
                ' LoadXml throws an XmlException for text that is not well-formed XML. The handler
                ' below catches it, so nothing is appended for that response.
                docQbXml.LoadXml(_Response)
            Else
                ' gResponse is read as it stands at call time, so a caller that relies on this
                ' fallback must already have stored the response text there.
                docQbXml.LoadXml(gResponse)
            End If
            Dim responseNodes As XmlNodeList
            ' If both _AddRs and _ModRs are True, the add response is used and _ModRs is ignored.
            If _AddRs Then
                ' GetElementsByTagName matches by element name anywhere in the document, in
                ' document order. For example, with _AddRs False and _ModRs True the modify branch
                ' runs and only EmployeeModRs elements are collected.
                responseNodes = docQbXml.GetElementsByTagName("EmployeeAddRs")
            ElseIf _ModRs Then
                responseNodes = docQbXml.GetElementsByTagName("EmployeeModRs")
            Else
                ' The query response is the default when neither flag is set. A call that passes
                ' only the list and the response text gets this branch.
                responseNodes = docQbXml.GetElementsByTagName("EmployeeQueryRs")
            End If
            ' When the expected response element is absent, gResponseNode keeps its previous value
            ' and nothing is added.
            If responseNodes.Count > 0 Then
                ' Only the first matching response element is taken as gResponseNode.
                gResponseNode = responseNodes.Item(0)
                ' gStatusCode is not set here, so it must already hold the status for this
                ' response. A negative value skips all parsing, and a value that cannot be
                ' converted throws into the handler below.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    Dim items As XmlNodeList
                    ' The leading // searches the whole document, not only gResponseNode, so every
                    ' EmployeeRet in the loaded XML is walked.
                    items = gResponseNode.SelectNodes("//EmployeeRet")
                    ' Employees are appended in document order; an empty result adds nothing.
                    For i As Integer = 0 To items.Count - 1
                        ' Items are taken by index within 0 to Count - 1, so each node handed to
                        ' WalkEmployeeRet is an existing EmployeeRet element.
                        Dim _Node As XmlNode = items.Item(i)
                        ' WalkEmployeeRet has its own handler, so one bad employee does not stop
                        ' the rest from being read.
                        WalkEmployeeRet(_Node, _employeeList)
                    Next
                End If
            End If

        Catch ex As Exception
            ' The exception is logged and recorded but not rethrown, so callers cannot tell a
            ' failed parse from an empty result by the list alone.
            glog.LogEntry(gError, "Error Parsing Employee Table." & ex.Message, gMyName, False)
            ' NewError records the failure against TableNameQB under this method's name. This
            ' record is kept apart from the log entry written just above it.
            NewError(TableNameQB, "WalkEmployeeQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a single Employee from one EmployeeRet node. The record is added only after every
    ''' field has been read, so an exception part way through drops that employee entirely.
    ''' </summary>
    Private Sub WalkEmployeeRet(ByVal EmployeeRet As XmlNode, ByVal _employeeList As List(Of Employee))
        ' Any exception while reading this one EmployeeRet is caught here, including one from
        ' DateTimeFromQBToDB or from a property assignment. It does not reach WalkEmployeeQueryRs,
        ' which goes on to the next employee.
        Try
            ' A Nothing node adds no record.
            If EmployeeRet Is Nothing Then Exit Sub
            ' myItem is filled through the With block below and is added to the caller's list only
            ' at the very end.
            Dim myItem As New Employee
            Dim _AdditionalContact As New AdditionalContact
            Dim _AdditionalNote As New AdditionalNotesRet
            Dim Earning As New Earnings
            With myItem
                ' ListID is read first because the additional contact, note and earnings rows
                ' below copy it into PARENT_IDKEY. If it is missing, those rows carry the
                ' property's default value as their parent key.
                If EmployeeRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    ' Every path here starts with ./, so it looks only at direct children of this
                    ' EmployeeRet and never at another employee's elements. An empty element gives
                    ' an empty InnerText, which is still assigned.
                    .ListID = EmployeeRet.SelectSingleNode("./ListID").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' The raw timestamp text is passed through DateTimeFromQBToDB before it is
                    ' stored. If that call throws, the whole employee is dropped.
                    .TimeCreated = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    ' EditSequence is kept exactly as the text received, with no parsing.
                    .EditSequence = EmployeeRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Name") IsNot Nothing Then
                    ' Name is copied as its own element. FirstName, MiddleName, LastName and
                    ' Suffix below are read separately, so Name is not built from them here.
                    .Name = EmployeeRet.SelectSingleNode("./Name").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    ' IsActive is assigned straight from the element text, as are the other
                    ' flag-like fields further down.
                    .IsActive = EmployeeRet.SelectSingleNode("./IsActive").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Salutation") IsNot Nothing Then
                    .Salutation = EmployeeRet.SelectSingleNode("./Salutation").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./FirstName") IsNot Nothing Then
                    .FirstName = EmployeeRet.SelectSingleNode("./FirstName").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./MiddleName") IsNot Nothing Then
                    .MiddleName = EmployeeRet.SelectSingleNode("./MiddleName").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./LastName") IsNot Nothing Then
                    .LastName = EmployeeRet.SelectSingleNode("./LastName").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Suffix") IsNot Nothing Then
                    .Suffix = EmployeeRet.SelectSingleNode("./Suffix").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./JobTitle") IsNot Nothing Then
                    .JobTitle = EmployeeRet.SelectSingleNode("./JobTitle").InnerText
                End If
                ' Each nested field is read only when its parent element exists; an absent element
                ' leaves the property at its default.
                If EmployeeRet.SelectSingleNode("./SupervisorRef") IsNot Nothing Then
                    ' Only the ListID and FullName children of SupervisorRef are read. The outer
                    ' check lets an employee with no supervisor skip both lookups.
                    If EmployeeRet.SelectSingleNode("./SupervisorRef/ListID") IsNot Nothing Then
                        .SupervisorRef_ListID = EmployeeRet.SelectSingleNode("./SupervisorRef/ListID").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./SupervisorRef/FullName") IsNot Nothing Then
                        .SupervisorRef_FullName = EmployeeRet.SelectSingleNode("./SupervisorRef/FullName").InnerText
                    End If
                End If
                ' TargetBonus is taken as text, with no numeric parsing here.
                If EmployeeRet.SelectSingleNode("./TargetBonus") IsNot Nothing Then
                    .TargetBonus = EmployeeRet.SelectSingleNode("./TargetBonus").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Department") IsNot Nothing Then
                    .Department = EmployeeRet.SelectSingleNode("./Department").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Description") IsNot Nothing Then
                    .Description = EmployeeRet.SelectSingleNode("./Description").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeeAddress") IsNot Nothing Then
                    ' Only Addr1, Addr2, City, State and PostalCode are read from EmployeeAddress.
                    ' Any other child of that element is not copied.
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr1") IsNot Nothing Then
                        .EmployeeAddress_Addr1 = EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr1").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr2") IsNot Nothing Then
                        .EmployeeAddress_Addr2 = EmployeeRet.SelectSingleNode("./EmployeeAddress/Addr2").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/City") IsNot Nothing Then
                        .EmployeeAddress_City = EmployeeRet.SelectSingleNode("./EmployeeAddress/City").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/State") IsNot Nothing Then
                        .EmployeeAddress_State = EmployeeRet.SelectSingleNode("./EmployeeAddress/State").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeeAddress/PostalCode") IsNot Nothing Then
                        .EmployeeAddress_PostalCode = EmployeeRet.SelectSingleNode("./EmployeeAddress/PostalCode").InnerText
                    End If
                End If
                If EmployeeRet.SelectSingleNode("./PrintAs") IsNot Nothing Then
                    .PrintAs = EmployeeRet.SelectSingleNode("./PrintAs").InnerText
                End If
                ' The phone-type fields are single optional elements. Each is copied as text when
                ' present and left at its default when absent.
                If EmployeeRet.SelectSingleNode("./Phone") IsNot Nothing Then
                    .Phone = EmployeeRet.SelectSingleNode("./Phone").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Mobile") IsNot Nothing Then
                    .Mobile = EmployeeRet.SelectSingleNode("./Mobile").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Pager") IsNot Nothing Then
                    .Pager = EmployeeRet.SelectSingleNode("./Pager").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./PagerPIN") IsNot Nothing Then
                    .PagerPIN = EmployeeRet.SelectSingleNode("./PagerPIN").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./AltPhone") IsNot Nothing Then
                    .AltPhone = EmployeeRet.SelectSingleNode("./AltPhone").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Fax") IsNot Nothing Then
                    .Fax = EmployeeRet.SelectSingleNode("./Fax").InnerText
                End If
                'Personal Data - START
                If Preferences.IsPersonalDataAccessAllowed Then
                    ' SSN is read only when Preferences.IsPersonalDataAccessAllowed is True.
                    ' Otherwise the property stays at its default even if the XML carries the
                    ' element.
                    If EmployeeRet.SelectSingleNode("./SSN") IsNot Nothing Then
                        .SSN = EmployeeRet.SelectSingleNode("./SSN").InnerText
                    End If
                End If
                'Personal Data - END
                If EmployeeRet.SelectSingleNode("./Email") IsNot Nothing Then
                    ' Email sits after the personal data block, so it is copied whenever present,
                    ' whatever the preference says.
                    .Email = EmployeeRet.SelectSingleNode("./Email").InnerText
                End If
                'AdditionalContact - Start
                Dim _AdditionalContactList As XmlNodeList
                ' AdditionalContactRef can repeat, and each occurrence becomes its own row linked
                ' to this employee.
                _AdditionalContactList = EmployeeRet.SelectNodes("./AdditionalContactRef")
                ' With no AdditionalContactRef elements the loop body never runs, and
                ' additionalContactList gets nothing from this employee. Two such elements, for
                ' example, give two rows, both with PARENT_IDKEY equal to this employee's ListID.
                For a As Integer = 0 To _AdditionalContactList.Count - 1
                    ' A new object is made for each entry, so every list item holds its own values
                    ' rather than the last one read.
                    _AdditionalContact = New AdditionalContact
                    Dim _AdditionalContactLine As XmlNode = _AdditionalContactList.Item(a)
                    ' ContactName and ContactValue are each optional. A contact element with
                    ' neither still produces a row that carries only PARENT_IDKEY.
                    If _AdditionalContactLine.SelectSingleNode("./ContactName") IsNot Nothing Then
                        _AdditionalContact.ContactName = _AdditionalContactLine.SelectSingleNode("./ContactName").InnerText
                    End If
                    If _AdditionalContactLine.SelectSingleNode("./ContactValue") IsNot Nothing Then
                        _AdditionalContact.ContactValue = _AdditionalContactLine.SelectSingleNode("./ContactValue").InnerText
                    End If
                    ' Links the contact row to the employee by ListID, which must already have
                    ' been read.
                    _AdditionalContact.PARENT_IDKEY = .ListID
                    ' Rows are appended in the order the elements appear in the XML.
                    .additionalContactList.Add(_AdditionalContact)
                Next
                'AdditionalContact - End

                If EmployeeRet.SelectSingleNode("./EmergencyContacts") IsNot Nothing Then
                    ' Primary and secondary contacts are read independently, so either may be
                    ' present without the other.
                    If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact") IsNot Nothing Then
                        ' Each path is spelled out again from EmployeeRet rather than from a saved
                        ' node, so every lookup starts from the employee element.
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactName") IsNot Nothing Then
                            .EmergContactPrimaryName = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactName").InnerText
                        End If
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactValue") IsNot Nothing Then
                            .EmergContactPrimaryValue = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/ContactValue").InnerText
                        End If
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/Relation") IsNot Nothing Then
                            .EmergContactPrimaryRelation = EmployeeRet.SelectSingleNode("./EmergencyContacts/PrimaryContact/Relation").InnerText
                        End If
                    End If
                    ' The secondary contact is read the same way as the primary one, but fills the
                    ' EmergContactSecondary properties.
                    If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact") IsNot Nothing Then
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactName") IsNot Nothing Then
                            .EmergContactSecondaryName = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactName").InnerText
                        End If
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactValue") IsNot Nothing Then
                            .EmergContactSecondaryValue = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/ContactValue").InnerText
                        End If
                        If EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/Relation") IsNot Nothing Then
                            .EmergContactSecondaryRelation = EmployeeRet.SelectSingleNode("./EmergencyContacts/SecondaryContact/Relation").InnerText
                        End If
                    End If
                End If
                ' EmployeeType, PartOrFullTime, Exempt, KeyEmployee and Gender are copied as the
                ' text received.
                If EmployeeRet.SelectSingleNode("./EmployeeType") IsNot Nothing Then
                    .EmployeeType = EmployeeRet.SelectSingleNode("./EmployeeType").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./PartOrFullTime") IsNot Nothing Then
                    .PartOrFullTime = EmployeeRet.SelectSingleNode("./PartOrFullTime").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Exempt") IsNot Nothing Then
                    .Exempt = EmployeeRet.SelectSingleNode("./Exempt").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./KeyEmployee") IsNot Nothing Then
                    .KeyEmployee = EmployeeRet.SelectSingleNode("./KeyEmployee").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Gender") IsNot Nothing Then
                    .Gender = EmployeeRet.SelectSingleNode("./Gender").InnerText
                End If
                ' Each of the five hire, service, release and birth dates below is converted
                ' through DateTimeFromQBToDB, the same as TimeCreated and TimeModified.
                If EmployeeRet.SelectSingleNode("./HiredDate") IsNot Nothing Then
                    .HiredDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./HiredDate").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./OriginalHireDate") IsNot Nothing Then
                    .OriginalHireDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./OriginalHireDate").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./AdjustedServiceDate") IsNot Nothing Then
                    .AdjustedServiceDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./AdjustedServiceDate").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./ReleasedDate") IsNot Nothing Then
                    .ReleasedDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./ReleasedDate").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./BirthDate") IsNot Nothing Then
                    .BirthDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./BirthDate").InnerText)
                End If
                If EmployeeRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then
                    .AccountNumber = EmployeeRet.SelectSingleNode("./AccountNumber").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Notes") IsNot Nothing Then
                    .Notes = EmployeeRet.SelectSingleNode("./Notes").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./USCitizen") IsNot Nothing Then
                    ' USCitizen and the fields after it up to MilitaryStatus are outside the
                    ' personal data check, so they are copied whenever present.
                    .USCitizen = EmployeeRet.SelectSingleNode("./USCitizen").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Ethnicity") IsNot Nothing Then
                    .Ethnicity = EmployeeRet.SelectSingleNode("./Ethnicity").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./Disabled") IsNot Nothing Then
                    .Disabled = EmployeeRet.SelectSingleNode("./Disabled").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./DisabilityDesc") IsNot Nothing Then
                    .DisabilityDesc = EmployeeRet.SelectSingleNode("./DisabilityDesc").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./OnFile") IsNot Nothing Then
                    .OnFile = EmployeeRet.SelectSingleNode("./OnFile").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./WorkAuthExpireDate") IsNot Nothing Then
                    ' Unlike the dates above, WorkAuthExpireDate is stored as the text received,
                    ' without going through DateTimeFromQBToDB.
                    .WorkAuthExpireDate = EmployeeRet.SelectSingleNode("./WorkAuthExpireDate").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./USVeteran") IsNot Nothing Then
                    .USVeteran = EmployeeRet.SelectSingleNode("./USVeteran").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./MilitaryStatus") IsNot Nothing Then
                    .MilitaryStatus = EmployeeRet.SelectSingleNode("./MilitaryStatus").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./BillingRateRef") IsNot Nothing Then
                    ' As with SupervisorRef, only the ListID and FullName children of
                    ' BillingRateRef are read.
                    If EmployeeRet.SelectSingleNode("./BillingRateRef/ListID") IsNot Nothing Then
                        .BillingRateRef_ListID = EmployeeRet.SelectSingleNode("./BillingRateRef/ListID").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./BillingRateRef/FullName") IsNot Nothing Then
                        .BillingRateRef_FullName = EmployeeRet.SelectSingleNode("./BillingRateRef/FullName").InnerText
                    End If
                End If
                If EmployeeRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    ' ExternalGUID is copied as text; no format check is made here.
                    .ExternalGUID = EmployeeRet.SelectSingleNode("./ExternalGUID").InnerText
                End If
                'AdditionalNotesRet -start
                Dim _AdditionalNotesRets As XmlNodeList
                ' Each AdditionalNotesRet becomes its own note row under this employee.
                _AdditionalNotesRets = EmployeeRet.SelectNodes("./AdditionalNotesRet")
                ' With no AdditionalNotesRet elements there are no iterations and no note rows for
                ' this employee.
                For f As Integer = 0 To _AdditionalNotesRets.Count - 1
                    _AdditionalNote = New AdditionalNotesRet
                    Dim _AdditionalNotesRet As XmlNode = _AdditionalNotesRets.Item(f)
                    If _AdditionalNotesRet.SelectSingleNode("./NoteID") IsNot Nothing Then
                        ' NoteID and DateNote are both stored as text. Unlike the employee dates,
                        ' DateNote is not passed through DateTimeFromQBToDB.
                        _AdditionalNote.NoteID = _AdditionalNotesRet.SelectSingleNode("./NoteID").InnerText
                    End If
                    If _AdditionalNotesRet.SelectSingleNode("./DateNote") IsNot Nothing Then
                        _AdditionalNote.DateNote = _AdditionalNotesRet.SelectSingleNode("./DateNote").InnerText
                    End If
                    If _AdditionalNotesRet.SelectSingleNode("./Note") IsNot Nothing Then
                        ' The Note element is stored in the Notes property.
                        _AdditionalNote.Notes = _AdditionalNotesRet.SelectSingleNode("./Note").InnerText
                    End If
                    ' Links the note row to the employee by ListID.
                    _AdditionalNote.PARENT_IDKEY = .ListID
                    ' Notes go into AdditionalNotesRetList in document order.
                    .AdditionalNotesRetList.Add(_AdditionalNote)
                Next f
                'AdditionalNotesRet -end
                'EmployeePayrollInfo - start
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/PayPeriod") IsNot Nothing Then
                    ' SelectSingleNode returns Nothing when EmployeePayrollInfo itself is absent.
                    ' The payroll reads therefore skip cleanly without a separate check on the
                    ' parent element.
                    .PayPeriod = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/PayPeriod").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef") IsNot Nothing Then
                    ' ClassRef is read only under EmployeePayrollInfo, and its ListID and FullName
                    ' are each optional.
                    If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/ListID") IsNot Nothing Then
                        .ClassRef_ListID = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/ListID").InnerText
                    End If
                    If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/FullName") IsNot Nothing Then
                        .ClassRef_FullName = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClassRef/FullName").InnerText
                    End If
                End If
                ' ClearEarnings is stored as given. The Earnings lines below are still collected
                ' whatever its value.
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClearEarnings") IsNot Nothing Then
                    .ClearEarnings = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/ClearEarnings").InnerText
                End If
                Dim _EarningList As XmlNodeList
                ' Earnings can repeat, and each line becomes its own row in earningsList.
                _EarningList = EmployeeRet.SelectNodes("./EmployeePayrollInfo/Earnings")
                ' The Earnings path matches only elements directly under EmployeePayrollInfo. With
                ' none, earningsList gets nothing from this employee.
                For n As Integer = 0 To _EarningList.Count - 1
                    ' Creating a new Earnings object for each line keeps each row's Rate,
                    ' RatePercent and wage reference separate.
                    Earning = New Earnings
                    Dim _EarningLine As XmlNode = _EarningList.Item(n)
                    ' Inside an Earnings line the paths start from that line node, so
                    ' PayrollItemWageRef, Rate and RatePercent come from this line only.
                    If _EarningLine.SelectSingleNode("./PayrollItemWageRef") IsNot Nothing Then
                        If _EarningLine.SelectSingleNode("./PayrollItemWageRef/ListID ") IsNot Nothing Then
                            Earning.PayrollItemWageRef_ListID = _EarningLine.SelectSingleNode("./PayrollItemWageRef/ListID").InnerText
                        End If
                        If _EarningLine.SelectSingleNode("./PayrollItemWageRef/FullName") IsNot Nothing Then
                            Earning.PayrollItemWageRef_FullName = _EarningLine.SelectSingleNode("./PayrollItemWageRef/FullName").InnerText
                        End If
                    End If
                    ' Rate and RatePercent are read independently, and both are kept if both
                    ' appear; no choice between them is made here.
                    If _EarningLine.SelectSingleNode("./Rate") IsNot Nothing Then
                        Earning.Rate = _EarningLine.SelectSingleNode("./Rate").InnerText
                    End If
                    If _EarningLine.SelectSingleNode("./RatePercent") IsNot Nothing Then
                        Earning.RatePercent = _EarningLine.SelectSingleNode("./RatePercent").InnerText
                    End If
                    ' SeqNum is the zero-based position among this employee's Earnings lines; the
                    ' third line gets 2. It restarts at 0 for every employee.
                    Earning.SeqNum = n
                    ' Links the earnings row to the employee by ListID.
                    Earning.PARENT_IDKEY = .ListID
                    .earningsList.Add(Earning)
                Next n
                'EmployeePayrollInfo - end
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/IsUsingTimeDataToCreatePaychecks") IsNot Nothing Then
                    ' IsUsingTimeDataToCreatePaychecks and UseTimeDataToCreatePaychecks are
                    ' separate elements stored in separate properties, and either or both may be
                    ' present.
                    .IsUsingTimeDataToCreatePaychecks = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/IsUsingTimeDataToCreatePaychecks").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/UseTimeDataToCreatePaychecks") IsNot Nothing Then
                    .UseTimeDataToCreatePaychecks = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/UseTimeDataToCreatePaychecks").InnerText
                End If
                'EmployeePayrollInfo:Sick - start
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursAvailable") IsNot Nothing Then
                    ' The SickHours fields go into the SH_ properties as text. Each is checked on
                    ' its own, so a partial SickHours block leaves the missing ones at their
                    ' defaults.
                    .SH_HoursAvailable = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursAvailable").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/AccrualPeriod") IsNot Nothing Then
                    .SH_AccrualPeriod = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/AccrualPeriod").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursAccrued") IsNot Nothing Then
                    .SH_HoursAccrued = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursAccrued").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/MaximumHours") IsNot Nothing Then
                    .SH_MaximumHours = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/MaximumHours").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/IsResettingHoursEachNewYear") IsNot Nothing Then
                    ' IsResettingHoursEachNewYear is stored as the text received, like the other
                    ' flags.
                    .SH_IsResettingHoursEachNewYear = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/IsResettingHoursEachNewYear").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursUsed") IsNot Nothing Then
                    .SH_HoursUsed = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/HoursUsed").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/AccrualStartDate") IsNot Nothing Then
                    ' Only the accrual start date goes through DateTimeFromQBToDB; the other hour fields are
                    ' stored as given.
                    .SH_AccrualStartDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/SickHours/AccrualStartDate").InnerText)
                End If
                'EmployeePayrollInfo:Sick - end
                'EmployeePayrollInfo:Vacation - start
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursAvailable") IsNot Nothing Then
                    ' VacationHours is read the same way as SickHours, into the VH_ properties.
                    ' Here too AccrualStartDate is the only field converted.
                    .VH_HoursAvailable = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursAvailable").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/AccrualPeriod") IsNot Nothing Then
                    .VH_AccrualPeriod = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/AccrualPeriod").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursAccrued") IsNot Nothing Then
                    .VH_HoursAccrued = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursAccrued").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/MaximumHours") IsNot Nothing Then
                    .VH_MaximumHours = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/MaximumHours").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/IsResettingHoursEachNewYear") IsNot Nothing Then
                    .VH_IsResettingHoursEachNewYear = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/IsResettingHoursEachNewYear").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursUsed") IsNot Nothing Then
                    .VH_HoursUsed = EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/HoursUsed").InnerText
                End If
                If EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/AccrualStartDate") IsNot Nothing Then
                    .VH_AccrualStartDate = DateTimeFromQBToDB(EmployeeRet.SelectSingleNode("./EmployeePayrollInfo/VacationHours/AccrualStartDate").InnerText)
                End If
                'EmployeePayrollInfo:Vacation - end
                Dim _CustomFieldList As XmlNodeList
                ' Only DataExtRet elements directly under this EmployeeRet are collected, so
                ' DataExtRet elements nested deeper inside it are not passed on.
                _CustomFieldList = EmployeeRet.SelectNodes("./DataExtRet")
                ' SelectNodes returns an empty list rather than Nothing when there are no
                ' DataExtRet elements, so this call is made even for employees without custom
                ' data.
                If _CustomFieldList IsNot Nothing Then
                    ' The fifteen custom field properties are passed in order to be filled from
                    ' the DataExtRet elements for this table.
                    SetCustomFieldByTableNameQB(TableNameQB, _CustomFieldList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10,
                           .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If
            End With
            ' Reached only when every step above succeeded.
            _employeeList.Add(myItem)

        Catch ex As Exception
            ' The failure is logged and recorded, and the employee is not added.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' Recording under this method's name keeps a failed employee apart from a failed
            ' response load, which WalkEmployeeQueryRs records under its own name.
            NewError(TableNameQB, "WalkEmployeeRet", ex.Message, "")
        End Try
    End Sub
#End Region
#Region "Other Functions"

#End Region
#Region "Delegates"
    ''' <summary>
    ''' Handlers of this type take no arguments, so whoever raises it can pass no detail with the
    ''' event.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' The status is passed as a single string.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    ''' <summary>
    ''' The two counts give records sent so far and the total to send.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Same count pair as RecordEventEventHandler, for child rows.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Carries only the table name, as a string.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
#End Region

End Class
