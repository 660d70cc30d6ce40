' Holds one employee record as text fields, loads it from a database row, checks it, and writes it
' as add or modify request XML. SetDataFromDB fills the fields from a row and sets the global
' gIDKEYUpdating, which every method here then uses to name the record in its error log.
' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq returns an empty string when nothing was
' reported. BuildXml_AddRq or BuildXml_ModRq then appends child elements to the shared
' gXmlBuilder. Throughout, an empty string means "not set" and keeps the matching element out of
' the output. The contact, note and earnings lists write their own elements into that same builder
' while the build runs.
Option Explicit On
Imports System.Collections.Generic

''' <summary>
''' There is no constructor. A new Employee starts with every scalar field set to "" and all three
''' lists empty. Callers and SetDataFromDB set the public fields directly.
''' </summary>
Public Class Employee
    '   https://developer.intuit.com/app/developer/qbdesktop/docs/api-reference/qbdesktop/employee
    '   https://developer.intuit.com/app/developer/qbdesktop/docs/api-reference/qbdesktop/BOC/Employee
    Public additionalContactList As List(Of AdditionalContact) = New List(Of AdditionalContact)
    ''' <summary>
    ''' Each note writes its own elements through gXmlBuilder, in list order, right after the Notes
    ''' element.
    ''' </summary>
    Public AdditionalNotesRetList As List(Of AdditionalNotesRet) = New List(Of AdditionalNotesRet)
    ''' <summary>
    ''' This list is not filled by SetDataFromDB. Both CheckBeforeSend methods check it. It is
    ''' written inside the payroll aggregate only when ClearEarnings is empty. SortEarningsBySeqNum
    ''' replaces it with a new, reordered list.
    ''' </summary>
    Public earningsList As List(Of Earnings) = New List(Of Earnings)
    ''' <summary>
    ''' Every scalar field is a String, so numbers, dates and flags stay as text until a builder
    ''' formats them. Every builder test compares against "", so "" is the one value that leaves an
    ''' element out.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' This is sent back unchanged in a modify request. CheckBeforeSend_ModRq reports it when it is
    ''' empty.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' When written, this passes through QBFormatBoolean, so any conversion of the stored text
    ''' happens there and not on load.
    ''' </summary>
    Public IsActive As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    Public JobTitle As String = ""
    ''' <summary>
    ''' When both SupervisorRef parts are set, the builders write only ListID. FullName is written
    ''' only when ListID is empty.
    ''' </summary>
    Public SupervisorRef_ListID As String = ""
    Public SupervisorRef_FullName As String = ""
    ''' <summary>
    ''' When set, this text must parse with Decimal.Parse under the current culture. A value such as
    ''' "n/a" throws inside the builder and ends that build.
    ''' </summary>
    Public TargetBonus As String = ""
    Public Department As String = ""
    Public Description As String = ""
    ''' <summary>
    ''' These address parts are written together inside one EmployeeAddress aggregate, and only the
    ''' non-empty ones appear there.
    ''' </summary>
    Public EmployeeAddress_Addr1 As String = ""
    Public EmployeeAddress_Addr2 As String = ""
    Public EmployeeAddress_City As String = ""
    Public EmployeeAddress_State As String = ""
    Public EmployeeAddress_PostalCode As String = ""
    Public EmployeeAddress_Country As String = ""
    Public PrintAs As String = ""
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public PagerPIN As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    ''' <summary>
    ''' This is always loaded. It is written only when Preferences.IsPersonalDataAccessAllowed is
    ''' True.
    ''' </summary>
    Public SSN As String = ""
    Public Email As String = ""
    ''' <summary>
    ''' A contact is written only when both its Name and Value are set. A Relation on its own never
    ''' produces output.
    ''' </summary>
    Public EmergContactPrimaryName As String = ""
    Public EmergContactPrimaryValue As String = ""
    Public EmergContactPrimaryRelation As String = ""
    Public EmergContactSecondaryName As String = ""
    Public EmergContactSecondaryValue As String = ""
    Public EmergContactSecondaryRelation As String = ""
    Public EmployeeType As String = ""
    Public Gender As String = ""
    ''' <summary>
    ''' The date fields hold text and go through QBFormatDate when written. When QBFormatDate
    ''' returns "", the element is dropped without any message.
    ''' </summary>
    Public HiredDate As String = ""
    Public ReleasedDate As String = ""
    Public BirthDate As String = ""
    Public AccountNumber As String = ""
    Public Notes As String = ""
    Public BillingRateRef_ListID As String = ""
    Public BillingRateRef_FullName As String = ""
    Public PartOrFullTime As String = ""
    ''' <summary>
    ''' Exempt, KeyEmployee, USCitizen, Disabled, OnFile and USVeteran are written exactly as
    ''' stored. Unlike IsActive, they do not go through QBFormatBoolean.
    ''' </summary>
    Public Exempt As String = ""
    Public KeyEmployee As String = ""
    Public OriginalHireDate As String = ""
    Public AdjustedServiceDate As String = ""
    Public USCitizen As String = ""
    Public Ethnicity As String = ""
    Public Disabled As String = ""
    Public DisabilityDesc As String = ""
    Public OnFile As String = ""
    Public WorkAuthExpireDate As String = ""
    Public USVeteran As String = ""
    Public MilitaryStatus As String = ""
    ''' <summary>
    ''' PayPeriod through the VH_ fields are written only inside the payroll aggregate. That
    ''' aggregate exists only when personal data access is allowed.
    ''' </summary>
    Public PayPeriod As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' When this is non-empty, it takes the place of the earnings list in the output. The flag is
    ''' written and no earnings lines are.
    ''' </summary>
    Public ClearEarnings As String = ""
    Public IsUsingTimeDataToCreatePaychecks As String = ""
    Public UseTimeDataToCreatePaychecks As String = ""
    ''' <summary>
    ''' The SH_ fields build the SickHours aggregate, and the VH_ fields build VacationHours in the
    ''' same way. Any one non-empty field opens its aggregate.
    ''' </summary>
    Public SH_HoursAvailable As String = ""
    Public SH_AccrualPeriod As String = ""
    Public SH_HoursAccrued As String = ""
    Public SH_MaximumHours As String = ""
    Public SH_IsResettingHoursEachNewYear As String = ""
    Public SH_HoursUsed As String = ""
    Public SH_AccrualStartDate As String = ""
    Public VH_HoursAvailable As String = ""
    Public VH_AccrualPeriod As String = ""
    Public VH_HoursAccrued As String = ""
    Public VH_MaximumHours As String = ""
    Public VH_IsResettingHoursEachNewYear As String = ""
    Public VH_HoursUsed As String = ""
    Public VH_AccrualStartDate As String = ""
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
    ''' <summary>
    ''' In the add request this is written last, outside the personal-data check.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' SetDataFromDB stores this in lower case, so a row value of "Mod" is held as "mod".
    ''' </summary>
    Public Operation As String = ""
    '+   SetDataFromDB  : setting all properties in the object with values from the IDataReader
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Each column is read by name through late binding on dr. The row object therefore only
        ' needs a default indexer that takes a column name. DBNull becomes "". Any other value is
        ' converted to its String form on assignment.
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' This is set right after ListID so that a failure on any later column names this
            ' record in the log. Errors in the other methods are named the same way. The value
            ' lives outside this class, so loading another Employee overwrites it.
            gIDKEYUpdating = ListID
            ' If reading a column throws, for example because the row has no such column, the
            ' remaining assignments are skipped. Fields already assigned keep their new values,
            ' and later fields keep whatever they held before.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")

            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("Suffix")) Then Suffix = "" Else Suffix = dr("Suffix")
            If IsDBNull(dr("JobTitle")) Then JobTitle = "" Else JobTitle = dr("JobTitle")
            If IsDBNull(dr("SupervisorRef_ListID")) Then SupervisorRef_ListID = "" Else SupervisorRef_ListID = dr("SupervisorRef_ListID")
            If IsDBNull(dr("SupervisorRef_FullName")) Then SupervisorRef_FullName = "" Else SupervisorRef_FullName = dr("SupervisorRef_FullName")
            If IsDBNull(dr("TargetBonus")) Then TargetBonus = "" Else TargetBonus = dr("TargetBonus")
            If IsDBNull(dr("Department")) Then Department = "" Else Department = dr("Department")
            If IsDBNull(dr("Description")) Then Description = "" Else Description = dr("Description")
            If IsDBNull(dr("EmployeeAddress_Addr1")) Then EmployeeAddress_Addr1 = "" Else EmployeeAddress_Addr1 = dr("EmployeeAddress_Addr1")
            If IsDBNull(dr("EmployeeAddress_Addr2")) Then EmployeeAddress_Addr2 = "" Else EmployeeAddress_Addr2 = dr("EmployeeAddress_Addr2")
            If IsDBNull(dr("EmployeeAddress_City")) Then EmployeeAddress_City = "" Else EmployeeAddress_City = dr("EmployeeAddress_City")
            If IsDBNull(dr("EmployeeAddress_State")) Then EmployeeAddress_State = "" Else EmployeeAddress_State = dr("EmployeeAddress_State")
            If IsDBNull(dr("EmployeeAddress_PostalCode")) Then EmployeeAddress_PostalCode = "" Else EmployeeAddress_PostalCode = dr("EmployeeAddress_PostalCode")
            If IsDBNull(dr("EmployeeAddress_Country")) Then EmployeeAddress_Country = "" Else EmployeeAddress_Country = dr("EmployeeAddress_Country")
            If IsDBNull(dr("PrintAs")) Then PrintAs = "" Else PrintAs = dr("PrintAs")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("PagerPIN")) Then PagerPIN = "" Else PagerPIN = dr("PagerPIN")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            ' SSN is loaded whatever the personal-data preference says. The preference is only
            ' checked when the XML is built.
            If IsDBNull(dr("SSN")) Then SSN = "" Else SSN = dr("SSN")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("EmergContactPrimaryName")) Then EmergContactPrimaryName = "" Else EmergContactPrimaryName = dr("EmergContactPrimaryName")
            If IsDBNull(dr("EmergContactPrimaryValue")) Then EmergContactPrimaryValue = "" Else EmergContactPrimaryValue = dr("EmergContactPrimaryValue")
            If IsDBNull(dr("EmergContactPrimaryRelation")) Then EmergContactPrimaryRelation = "" Else EmergContactPrimaryRelation = dr("EmergContactPrimaryRelation")
            If IsDBNull(dr("EmergContactSecondaryName")) Then EmergContactSecondaryName = "" Else EmergContactSecondaryName = dr("EmergContactSecondaryName")
            If IsDBNull(dr("EmergContactSecondaryValue")) Then EmergContactSecondaryValue = "" Else EmergContactSecondaryValue = dr("EmergContactSecondaryValue")
            If IsDBNull(dr("EmergContactSecondaryRelation")) Then EmergContactSecondaryRelation = "" Else EmergContactSecondaryRelation = dr("EmergContactSecondaryRelation")
            If IsDBNull(dr("EmployeeType")) Then EmployeeType = "" Else EmployeeType = dr("EmployeeType")
            If IsDBNull(dr("Gender")) Then Gender = "" Else Gender = dr("Gender")
            If IsDBNull(dr("HiredDate")) Then HiredDate = "" Else HiredDate = dr("HiredDate")
            If IsDBNull(dr("ReleasedDate")) Then ReleasedDate = "" Else ReleasedDate = dr("ReleasedDate")
            If IsDBNull(dr("BirthDate")) Then BirthDate = "" Else BirthDate = dr("BirthDate")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("BillingRateRef_ListID")) Then BillingRateRef_ListID = "" Else BillingRateRef_ListID = dr("BillingRateRef_ListID")
            If IsDBNull(dr("BillingRateRef_FullName")) Then BillingRateRef_FullName = "" Else BillingRateRef_FullName = dr("BillingRateRef_FullName")
            If IsDBNull(dr("PartOrFullTime")) Then PartOrFullTime = "" Else PartOrFullTime = dr("PartOrFullTime")
            If IsDBNull(dr("Exempt")) Then Exempt = "" Else Exempt = dr("Exempt")
            If IsDBNull(dr("KeyEmployee")) Then KeyEmployee = "" Else KeyEmployee = dr("KeyEmployee")
            If IsDBNull(dr("OriginalHireDate")) Then OriginalHireDate = "" Else OriginalHireDate = dr("OriginalHireDate")
            If IsDBNull(dr("AdjustedServiceDate")) Then AdjustedServiceDate = "" Else AdjustedServiceDate = dr("AdjustedServiceDate")
            If IsDBNull(dr("USCitizen")) Then USCitizen = "" Else USCitizen = dr("USCitizen")
            If IsDBNull(dr("Ethnicity")) Then Ethnicity = "" Else Ethnicity = dr("Ethnicity")
            If IsDBNull(dr("Disabled")) Then Disabled = "" Else Disabled = dr("Disabled")
            If IsDBNull(dr("DisabilityDesc")) Then DisabilityDesc = "" Else DisabilityDesc = dr("DisabilityDesc")
            If IsDBNull(dr("OnFile")) Then OnFile = "" Else OnFile = dr("OnFile")
            If IsDBNull(dr("WorkAuthExpireDate")) Then WorkAuthExpireDate = "" Else WorkAuthExpireDate = dr("WorkAuthExpireDate")
            If IsDBNull(dr("USVeteran")) Then USVeteran = "" Else USVeteran = dr("USVeteran")
            If IsDBNull(dr("MilitaryStatus")) Then MilitaryStatus = "" Else MilitaryStatus = dr("MilitaryStatus")
            If IsDBNull(dr("PayPeriod")) Then PayPeriod = "" Else PayPeriod = dr("PayPeriod")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            ' This is loaded as plain text. Any non-empty value, whatever it says, stops the
            ' earnings lines from being written.
            If IsDBNull(dr("ClearEarnings")) Then ClearEarnings = "" Else ClearEarnings = dr("ClearEarnings")
            If IsDBNull(dr("IsUsingTimeDataToCreatePaychecks")) Then IsUsingTimeDataToCreatePaychecks = "" Else IsUsingTimeDataToCreatePaychecks = dr("IsUsingTimeDataToCreatePaychecks")
            If IsDBNull(dr("UseTimeDataToCreatePaychecks")) Then UseTimeDataToCreatePaychecks = "" Else UseTimeDataToCreatePaychecks = dr("UseTimeDataToCreatePaychecks")
            ' These are the sick-hours columns. The VH_ block below mirrors them for vacation
            ' hours.
            If IsDBNull(dr("SH_HoursAvailable")) Then SH_HoursAvailable = "" Else SH_HoursAvailable = dr("SH_HoursAvailable")
            If IsDBNull(dr("SH_AccrualPeriod")) Then SH_AccrualPeriod = "" Else SH_AccrualPeriod = dr("SH_AccrualPeriod")
            If IsDBNull(dr("SH_HoursAccrued")) Then SH_HoursAccrued = "" Else SH_HoursAccrued = dr("SH_HoursAccrued")
            If IsDBNull(dr("SH_MaximumHours")) Then SH_MaximumHours = "" Else SH_MaximumHours = dr("SH_MaximumHours")
            If IsDBNull(dr("SH_IsResettingHoursEachNewYear")) Then SH_IsResettingHoursEachNewYear = "" Else SH_IsResettingHoursEachNewYear = dr("SH_IsResettingHoursEachNewYear")
            If IsDBNull(dr("SH_HoursUsed")) Then SH_HoursUsed = "" Else SH_HoursUsed = dr("SH_HoursUsed")
            If IsDBNull(dr("SH_AccrualStartDate")) Then SH_AccrualStartDate = "" Else SH_AccrualStartDate = dr("SH_AccrualStartDate")
            If IsDBNull(dr("VH_HoursAvailable")) Then VH_HoursAvailable = "" Else VH_HoursAvailable = dr("VH_HoursAvailable")
            If IsDBNull(dr("VH_AccrualPeriod")) Then VH_AccrualPeriod = "" Else VH_AccrualPeriod = dr("VH_AccrualPeriod")
            If IsDBNull(dr("VH_HoursAccrued")) Then VH_HoursAccrued = "" Else VH_HoursAccrued = dr("VH_HoursAccrued")
            If IsDBNull(dr("VH_MaximumHours")) Then VH_MaximumHours = "" Else VH_MaximumHours = dr("VH_MaximumHours")
            If IsDBNull(dr("VH_IsResettingHoursEachNewYear")) Then VH_IsResettingHoursEachNewYear = "" Else VH_IsResettingHoursEachNewYear = dr("VH_IsResettingHoursEachNewYear")
            If IsDBNull(dr("VH_HoursUsed")) Then VH_HoursUsed = "" Else VH_HoursUsed = dr("VH_HoursUsed")
            If IsDBNull(dr("VH_AccrualStartDate")) Then VH_AccrualStartDate = "" Else VH_AccrualStartDate = dr("VH_AccrualStartDate")

            ' The fifteen custom fields are read into the object like the other columns, with
            ' DBNull becoming "".
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Operation is the only column that is changed on load rather than copied. LCase
            ' lower-cases it, so later comparisons can use lower-case text.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The error is logged and then passed to NewError with the class name, method name and
            ' record key. It is not rethrown, so the caller carries on with a partly filled
            ' object.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' This validates the record before an add request. The Employee has no required fields of its
    ''' own here, so the result depends only on the earnings lines. Each line is handed the same msg
    ''' string in list order. An empty return means nothing was reported. After an exception, the
    ''' exception message comes back instead, looking just like a validation message.
    ''' </summary>
    Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            For Each ERNG As Earnings In earningsList
                ERNG.CheckBeforeSend_AddRq(msg)
            Next
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' This validates the record before a modify request. ListID and EditSequence are both
    ''' required, and each missing one appends its own sentence with no separator. A record missing
    ''' both returns the two sentences run together. Each earnings line is then handed the same msg.
    ''' </summary>
    Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            If ListID = "" Then msg &= "To update an Employee record, you have to provide a valid ListID."
            If EditSequence = "" Then msg &= "To update an Employee record, you have to provide a valid EditSequence."
            ' Earnings lines are checked after the Employee's own fields, so any earnings text
            ' follows the ListID and EditSequence sentences.
            For Each ERNG As Earnings In earningsList
                ERNG.CheckBeforeSend_ModRq(msg)
            Next
            Return msg
        Catch ex As Exception
            ' The same log-and-report pattern as the other methods is used here, keyed by
            ' gIDKEYUpdating. The message text comes back as the return value.
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    '+   BuildXmlAddRq  
    Public Function BuildXml_AddRq() As String
        ' This writes the add-request child elements in the exact order the blocks appear below,
        ' so moving a block changes the element order in the output. It writes only child
        ' elements, inside whatever gXmlBuilder currently has open. It returns "" on success, or
        ' the exception message after logging it.
        Try
            With gXmlBuilder
                ' IsActive is the first element. QBFormatBoolean converts the stored text into the
                ' boolean form the request uses.
                If IsActive <> "" Then
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If
                If Salutation <> "" Then
                    .CreateElement("Salutation", Salutation)
                End If
                If FirstName <> "" Then
                    .CreateElement("FirstName", FirstName)
                End If
                If MiddleName <> "" Then
                    .CreateElement("MiddleName", MiddleName)
                End If
                If LastName <> "" Then
                    .CreateElement("LastName", LastName)
                End If
                If JobTitle <> "" Then
                    .CreateElement("JobTitle", JobTitle)
                End If
                ' The aggregate opens if either reference part is set. Inside it, ListID takes
                ' precedence: with both set, only ListID is written; with only FullName set,
                ' FullName is written. Each OpenAggregateOnly needs an EndAggregate with the same
                ' name, or the builder's nesting stays open.
                If SupervisorRef_ListID <> "" Or SupervisorRef_FullName <> "" Then
                    .OpenAggregateOnly("SupervisorRef", "", "", "") 'don't forget to put .EndAggregate("")
                    If SupervisorRef_ListID <> "" Then
                        .CreateElement("ListID", SupervisorRef_ListID)
                    End If
                    If SupervisorRef_FullName <> "" And SupervisorRef_ListID = "" Then
                        .CreateElement("FullName", SupervisorRef_FullName)
                    End If
                    .EndAggregate("SupervisorRef")
                End If
                If Department <> "" Then
                    .CreateElement("Department", Department)
                End If
                If Description <> "" Then
                    .CreateElement("Description", Description)
                End If
                ' Decimal.Parse follows the current culture's separators. Text that does not parse
                ' throws here, the Catch ends the build, and nothing after TargetBonus is written.
                If TargetBonus <> "" Then
                    .CreateElement("TargetBonus", .QBFormatDecimalTotal(Decimal.Parse(TargetBonus)))
                End If
                ' The aggregate is written when any of these five parts is set, and it holds only
                ' the set parts. For example, with only City set, the output is EmployeeAddress
                ' with a single City child.
                If EmployeeAddress_Addr1 <> "" Or EmployeeAddress_Addr2 <> "" Or _
                EmployeeAddress_City <> "" Or EmployeeAddress_State <> "" Or EmployeeAddress_PostalCode <> "" Then
                    .OpenAggregateOnly("EmployeeAddress", "", "", "") 'don't forget to put .EndAggregate("")
                    If EmployeeAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", EmployeeAddress_Addr1)
                    End If
                    If EmployeeAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", EmployeeAddress_Addr2)
                    End If
                    If EmployeeAddress_City <> "" Then
                        .CreateElement("City", EmployeeAddress_City)
                    End If
                    If EmployeeAddress_State <> "" Then
                        .CreateElement("State", EmployeeAddress_State)
                    End If
                    If EmployeeAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", EmployeeAddress_PostalCode)
                    End If
                    .EndAggregate("EmployeeAddress")
                End If

                If PrintAs <> "" Then
                    .CreateElement("PrintAs", PrintAs)
                End If
                If Phone <> "" Then
                    .CreateElement("Phone", Phone)
                End If
                If Mobile <> "" Then
                    .CreateElement("Mobile", Mobile)
                End If
                If Pager <> "" Then
                    .CreateElement("Pager", Pager)
                End If
                If PagerPIN <> "" Then
                    .CreateElement("PagerPIN", PagerPIN)
                End If
                If AltPhone <> "" Then
                    .CreateElement("AltPhone", AltPhone)
                End If
                If Fax <> "" Then
                    .CreateElement("Fax", Fax)
                End If
                ' SSN stays out of the request unless the preference allows personal data, even
                ' when the field holds a value.
                If Preferences.IsPersonalDataAccessAllowed = True Then
                    If SSN <> "" Then
                        .CreateElement("SSN", SSN)
                    End If
                End If
                If Email <> "" Then
                    .CreateElement("Email", Email)
                End If
                ' Each additional contact writes its own elements, in list order, between Email
                ' and EmergencyContacts.
                For Each ADC As AdditionalContact In additionalContactList
                    ADC.BuildXml_AddRq()
                Next

                ' In VB, And binds tighter than Or. This reads as (primary name and value) or
                ' (secondary name and value), so the aggregate opens when either contact
                ' qualifies. Example: only a secondary name and value set gives EmergencyContacts
                ' with just SecondaryContact inside.
                If EmergContactPrimaryName <> "" And EmergContactPrimaryValue <> "" Or
                    EmergContactSecondaryName <> "" And EmergContactSecondaryValue <> "" Then
                    .OpenAggregateOnly("EmergencyContacts", "", "", "") 'don't forget to put .EndAggregate("")
                    ' Inside the aggregate, each contact is tested again on its own. A primary
                    ' with a name but no value is skipped, while a complete secondary is still
                    ' written.
                    If EmergContactPrimaryName <> "" And EmergContactPrimaryValue <> "" Then
                        .OpenAggregateOnly("PrimaryContact", "", "", "")
                        .CreateElement("ContactName", EmergContactPrimaryName)
                        .CreateElement("ContactValue", EmergContactPrimaryValue)
                        ' Relation is optional within a contact. It is added only when non-empty,
                        ' after ContactName and ContactValue.
                        If EmergContactPrimaryRelation <> "" Then
                            .CreateElement("Relation", EmergContactPrimaryRelation)
                        End If
                        .EndAggregate("PrimaryContact")
                    End If
                    If EmergContactSecondaryName <> "" And EmergContactSecondaryValue <> "" Then
                        .OpenAggregateOnly("SecondaryContact", "", "", "")
                        .CreateElement("ContactName", EmergContactSecondaryName)
                        .CreateElement("ContactValue", EmergContactSecondaryValue)
                        If EmergContactSecondaryRelation <> "" Then
                            .CreateElement("Relation", EmergContactSecondaryRelation)
                        End If
                        .EndAggregate("SecondaryContact")
                    End If

                    .EndAggregate("EmergencyContacts")
                End If
                If EmployeeType <> "" Then
                    .CreateElement("EmployeeType", EmployeeType)
                End If
                If PartOrFullTime <> "" Then
                    .CreateElement("PartOrFullTime", PartOrFullTime)
                End If
                ' These text flags are written as stored, not normalised the way IsActive is.
                If Exempt <> "" Then
                    .CreateElement("Exempt", Exempt)
                End If
                If KeyEmployee <> "" Then
                    .CreateElement("KeyEmployee", KeyEmployee)
                End If
                If Gender <> "" Then
                    .CreateElement("Gender", Gender)
                End If
                ' QBFormatDate is called once for the test and again for the value. When it
                ' returns "", the element is left out, so a date it cannot format is dropped
                ' silently.
                If HiredDate <> "" Then
                    If .QBFormatDate(HiredDate) <> "" Then .CreateElement("HiredDate", .QBFormatDate(HiredDate))
                End If
                If OriginalHireDate <> "" Then
                    If .QBFormatDate(OriginalHireDate) <> "" Then .CreateElement("OriginalHireDate", .QBFormatDate(OriginalHireDate))
                End If
                If AdjustedServiceDate <> "" Then
                    If .QBFormatDate(AdjustedServiceDate) <> "" Then .CreateElement("AdjustedServiceDate", .QBFormatDate(AdjustedServiceDate))
                End If
                If ReleasedDate <> "" Then
                    If .QBFormatDate(ReleasedDate) <> "" Then .CreateElement("ReleasedDate", .QBFormatDate(ReleasedDate))
                End If
                If BirthDate <> "" Then
                    If .QBFormatDate(BirthDate) <> "" Then .CreateElement("BirthDate", .QBFormatDate(BirthDate))
                End If
                If USCitizen <> "" Then
                    .CreateElement("USCitizen", USCitizen)
                End If
                If Ethnicity <> "" Then
                    .CreateElement("Ethnicity", Ethnicity)
                End If
                If Disabled <> "" Then
                    .CreateElement("Disabled", Disabled)
                End If
                If DisabilityDesc <> "" Then
                    .CreateElement("DisabilityDesc", DisabilityDesc)
                End If
                If OnFile <> "" Then
                    .CreateElement("OnFile", OnFile)
                End If
                If WorkAuthExpireDate <> "" Then
                    ' The same two-call date pattern is used here as for the hire and birth dates
                    ' above.
                    If .QBFormatDate(WorkAuthExpireDate) <> "" Then .CreateElement("WorkAuthExpireDate", .QBFormatDate(WorkAuthExpireDate))
                End If
                If USVeteran <> "" Then
                    .CreateElement("USVeteran", USVeteran)
                End If
                If MilitaryStatus <> "" Then
                    .CreateElement("MilitaryStatus", MilitaryStatus)
                End If
                If AccountNumber <> "" Then
                    .CreateElement("AccountNumber", AccountNumber)
                End If
                If Notes <> "" Then
                    .CreateElement("Notes", Notes)
                End If
                ' Notes entries come right after the Notes element and before BillingRateRef.
                For Each ADN As AdditionalNotesRet In AdditionalNotesRetList
                    ADN.BuildXml_AddRq()
                Next
                ' BillingRateRef follows the same rule as SupervisorRef: ListID is written in
                ' preference to FullName.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "") 'don't forget to put .EndAggregate("")
                    If BillingRateRef_ListID <> "" Then
                        .CreateElement("ListID", BillingRateRef_ListID)
                    End If
                    If BillingRateRef_FullName <> "" And BillingRateRef_ListID = "" Then
                        .CreateElement("FullName", BillingRateRef_FullName)
                    End If
                    .EndAggregate("BillingRateRef")
                End If
                ' The payroll aggregate is opened whenever personal data access is allowed, even
                ' if every payroll field is empty; that case yields an empty EmployeePayrollInfo.
                ' When access is not allowed, no pay period, class, earnings or accrual data is
                ' written at all.
                If Preferences.IsPersonalDataAccessAllowed = True Then
                    .OpenAggregateOnly("EmployeePayrollInfo", "", "", "") 'don't forget to put .EndAggregate("")
                    If PayPeriod <> "" Then
                        .CreateElement("PayPeriod", PayPeriod)
                    End If
                    ' ClassRef uses the same ListID-over-FullName rule as the other references.
                    If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                        .OpenAggregateOnly("ClassRef", "", "", "") 'don't forget to put .EndAggregate("")
                        If ClassRef_ListID <> "" Then
                            .CreateElement("ListID", ClassRef_ListID)
                        End If
                        If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                            .CreateElement("FullName", ClassRef_FullName)
                        End If
                        .EndAggregate("ClassRef")
                    End If
                    ' The flag and the list are mutually exclusive in the output. For example,
                    ' ClearEarnings set with three earnings lines gives a ClearEarnings element
                    ' and no earnings. With ClearEarnings empty, each earnings line writes itself,
                    ' sorted first if requested.
                    If ClearEarnings <> "" Then
                        .CreateElement("ClearEarnings", .QBFormatBoolean(ClearEarnings))
                    Else
                        ' Sorting happens only when the global gSortRecordsBySeqNum is set. It
                        ' replaces earningsList, so the new order stays on the object after this
                        ' build.
                        If gSortRecordsBySeqNum Then Call SortEarningsBySeqNum()
                        For Each ERN As Earnings In earningsList
                            ERN.BuildXml_AddRq()
                        Next
                    End If
                    ' IsUsingTimeDataToCreatePaychecks is formatted as a boolean.
                    ' UseTimeDataToCreatePaychecks below is written exactly as stored.
                    If IsUsingTimeDataToCreatePaychecks <> "" Then
                        .CreateElement("IsUsingTimeDataToCreatePaychecks", .QBFormatBoolean(IsUsingTimeDataToCreatePaychecks))
                    End If
                    If UseTimeDataToCreatePaychecks <> "" Then
                        .CreateElement("UseTimeDataToCreatePaychecks", UseTimeDataToCreatePaychecks)
                    End If
                    ' Any one non-empty SH_ field opens SickHours, which then holds only the set
                    ' fields in this order. Hour values are written as stored text, and only the
                    ' reset flag goes through QBFormatBoolean.
                    If SH_HoursAvailable <> "" Or SH_AccrualPeriod <> "" Or SH_HoursAccrued <> "" Or
                        SH_MaximumHours <> "" Or SH_IsResettingHoursEachNewYear <> "" Or SH_HoursUsed <> "" Or SH_AccrualStartDate <> "" Then
                        .OpenAggregateOnly("SickHours", "", "", "") 'don't forget to put .EndAggregate("")
                        If SH_HoursAvailable <> "" Then
                            .CreateElement("HoursAvailable", SH_HoursAvailable)
                        End If
                        If SH_AccrualPeriod <> "" Then
                            .CreateElement("AccrualPeriod", SH_AccrualPeriod)
                        End If
                        If SH_HoursAccrued <> "" Then
                            .CreateElement("HoursAccrued", SH_HoursAccrued)
                        End If
                        If SH_MaximumHours <> "" Then
                            .CreateElement("MaximumHours", SH_MaximumHours)
                        End If
                        If SH_IsResettingHoursEachNewYear <> "" Then
                            .CreateElement("IsResettingHoursEachNewYear", .QBFormatBoolean(SH_IsResettingHoursEachNewYear))
                        End If
                        If SH_HoursUsed <> "" Then
                            .CreateElement("HoursUsed", SH_HoursUsed)
                        End If
                        If SH_AccrualStartDate <> "" Then
                            ' An accrual start date that QBFormatDate turns into "" is omitted,
                            ' but SickHours is still closed normally.
                            If .QBFormatDate(SH_AccrualStartDate) <> "" Then .CreateElement("AccrualStartDate", .QBFormatDate(SH_AccrualStartDate))
                        End If

                        .EndAggregate("SickHours")
                    End If

                    ' VacationHours follows the same rules as SickHours, using the VH_ fields.
                    If VH_HoursAvailable <> "" Or VH_AccrualPeriod <> "" Or VH_HoursAccrued <> "" Or
                        VH_MaximumHours <> "" Or VH_IsResettingHoursEachNewYear <> "" Or VH_HoursUsed <> "" Or VH_AccrualStartDate <> "" Then
                        .OpenAggregateOnly("VacationHours", "", "", "") 'don't forget to put .EndAggregate("")
                        If VH_HoursAvailable <> "" Then
                            .CreateElement("HoursAvailable", VH_HoursAvailable)
                        End If
                        If VH_AccrualPeriod <> "" Then
                            .CreateElement("AccrualPeriod", VH_AccrualPeriod)
                        End If
                        If VH_HoursAccrued <> "" Then
                            .CreateElement("HoursAccrued", VH_HoursAccrued)
                        End If
                        If VH_MaximumHours <> "" Then
                            .CreateElement("MaximumHours", VH_MaximumHours)
                        End If
                        If VH_IsResettingHoursEachNewYear <> "" Then
                            .CreateElement("IsResettingHoursEachNewYear", .QBFormatBoolean(VH_IsResettingHoursEachNewYear))
                        End If
                        If VH_HoursUsed <> "" Then
                            .CreateElement("HoursUsed", VH_HoursUsed)
                        End If
                        If VH_AccrualStartDate <> "" Then
                            If .QBFormatDate(VH_AccrualStartDate) <> "" Then .CreateElement("AccrualStartDate", .QBFormatDate(VH_AccrualStartDate))
                        End If
                        .EndAggregate("VacationHours")
                    End If

                    .EndAggregate("EmployeePayrollInfo")
                End If

                ' ExternalGUID is written after the payroll aggregate has closed, so it does not
                ' depend on the personal-data preference.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' An empty string means the build finished. Any exception returns its message instead.
            Return ""
        Catch ex As Exception
            ' The log and the report name this method BuildXmlAddRq, without the underscore, so
            ' that spelling is what appears in logged errors.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    '+   BuildXmlModRq 
    Public Function BuildXml_ModRq() As String
        ' This writes the modify-request child elements, block for block like BuildXml_AddRq.
        ' ListID and EditSequence come first, and child lists use their BuildXml_ModRq. The
        ' payroll aggregate is named EmployeePayrollInfoMod. It returns "" on success or the
        ' exception message.
        Try
            With gXmlBuilder
                ' This method does not reject a missing ListID or EditSequence; it simply leaves
                ' the element out. CheckBeforeSend_ModRq is what reports them missing.
                If ListID <> "" Then
                    .CreateElement("ListID", ListID) ' required property
                End If
                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence) ' required property
                End If
                If IsActive <> "" Then
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If
                If Salutation <> "" Then
                    .CreateElement("Salutation", Salutation)
                End If
                If FirstName <> "" Then
                    .CreateElement("FirstName", FirstName)
                End If
                If MiddleName <> "" Then
                    .CreateElement("MiddleName", MiddleName)
                End If
                If LastName <> "" Then
                    .CreateElement("LastName", LastName)
                End If
                If JobTitle <> "" Then
                    .CreateElement("JobTitle", JobTitle)
                End If
                ' This uses the same reference rule as the add request: with both parts set, only
                ' ListID is written.
                If SupervisorRef_ListID <> "" Or SupervisorRef_FullName <> "" Then
                    .OpenAggregateOnly("SupervisorRef", "", "", "") 'don't forget to put .EndAggregate("")
                    If SupervisorRef_ListID <> "" Then
                        .CreateElement("ListID", SupervisorRef_ListID)
                    End If
                    If SupervisorRef_FullName <> "" And SupervisorRef_ListID = "" Then
                        .CreateElement("FullName", SupervisorRef_FullName)
                    End If
                    .EndAggregate("SupervisorRef")
                End If
                If Department <> "" Then
                    .CreateElement("Department", Department)
                End If
                If Description <> "" Then
                    .CreateElement("Description", Description)
                End If
                If TargetBonus <> "" Then
                    ' As in the add request, text that Decimal.Parse cannot read throws here and
                    ' ends the build.
                    .CreateElement("TargetBonus", .QBFormatDecimalTotal(Decimal.Parse(TargetBonus)))
                End If
                ' The address aggregate appears when any of these five parts is set, and it holds
                ' only those parts.
                If EmployeeAddress_Addr1 <> "" Or EmployeeAddress_Addr2 <> "" Or
                EmployeeAddress_City <> "" Or EmployeeAddress_State <> "" Or EmployeeAddress_PostalCode <> "" Then
                    .OpenAggregateOnly("EmployeeAddress", "", "", "") 'don't forget to put .EndAggregate("")
                    If EmployeeAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", EmployeeAddress_Addr1)
                    End If
                    If EmployeeAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", EmployeeAddress_Addr2)
                    End If
                    If EmployeeAddress_City <> "" Then
                        .CreateElement("City", EmployeeAddress_City)
                    End If
                    If EmployeeAddress_State <> "" Then
                        .CreateElement("State", EmployeeAddress_State)
                    End If
                    If EmployeeAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", EmployeeAddress_PostalCode)
                    End If
                    .EndAggregate("EmployeeAddress")
                End If

                If PrintAs <> "" Then
                    .CreateElement("PrintAs", PrintAs)
                End If
                If Phone <> "" Then
                    .CreateElement("Phone", Phone)
                End If
                If Mobile <> "" Then
                    .CreateElement("Mobile", Mobile)
                End If
                If Pager <> "" Then
                    .CreateElement("Pager", Pager)
                End If
                If PagerPIN <> "" Then
                    .CreateElement("PagerPIN", PagerPIN)
                End If
                If AltPhone <> "" Then
                    .CreateElement("AltPhone", AltPhone)
                End If
                If Fax <> "" Then
                    .CreateElement("Fax", Fax)
                End If
                ' SSN is again gated by the personal-data preference.
                If Preferences.IsPersonalDataAccessAllowed = True Then
                    If SSN <> "" Then
                        .CreateElement("SSN", SSN)
                    End If
                End If
                If Email <> "" Then
                    .CreateElement("Email", Email)
                End If
                ' Contacts write themselves with their modify-request form, in list order.
                For Each ADC As AdditionalContact In additionalContactList
                    ADC.BuildXml_ModRq()
                Next

                ' Either complete contact opens EmergencyContacts, with the same And-before-Or
                ' grouping as in the add request.
                If EmergContactPrimaryName <> "" And EmergContactPrimaryValue <> "" Or
                    EmergContactSecondaryName <> "" And EmergContactSecondaryValue <> "" Then
                    .OpenAggregateOnly("EmergencyContacts", "", "", "") 'don't forget to put .EndAggregate("")
                    If EmergContactPrimaryName <> "" And EmergContactPrimaryValue <> "" Then
                        .OpenAggregateOnly("PrimaryContact", "", "", "")
                        .CreateElement("ContactName", EmergContactPrimaryName)
                        .CreateElement("ContactValue", EmergContactPrimaryValue)
                        If EmergContactPrimaryRelation <> "" Then
                            .CreateElement("Relation", EmergContactPrimaryRelation)
                        End If
                        .EndAggregate("PrimaryContact")
                    End If
                    If EmergContactSecondaryName <> "" And EmergContactSecondaryValue <> "" Then
                        .OpenAggregateOnly("SecondaryContact", "", "", "")
                        .CreateElement("ContactName", EmergContactSecondaryName)
                        .CreateElement("ContactValue", EmergContactSecondaryValue)
                        If EmergContactSecondaryRelation <> "" Then
                            .CreateElement("Relation", EmergContactSecondaryRelation)
                        End If
                        .EndAggregate("SecondaryContact")
                    End If
                    .EndAggregate("EmergencyContacts")
                End If

                If EmployeeType <> "" Then
                    .CreateElement("EmployeeType", EmployeeType)
                End If
                If PartOrFullTime <> "" Then
                    .CreateElement("PartOrFullTime", PartOrFullTime)
                End If
                If Exempt <> "" Then
                    .CreateElement("Exempt", Exempt)
                End If
                If KeyEmployee <> "" Then
                    .CreateElement("KeyEmployee", KeyEmployee)
                End If
                If Gender <> "" Then
                    .CreateElement("Gender", Gender)
                End If
                ' A date is written only when QBFormatDate returns a non-empty string.
                If HiredDate <> "" Then
                    If .QBFormatDate(HiredDate) <> "" Then .CreateElement("HiredDate", .QBFormatDate(HiredDate))
                End If
                If OriginalHireDate <> "" Then
                    If .QBFormatDate(OriginalHireDate) <> "" Then .CreateElement("OriginalHireDate", .QBFormatDate(OriginalHireDate))
                End If
                If AdjustedServiceDate <> "" Then
                    If .QBFormatDate(AdjustedServiceDate) <> "" Then .CreateElement("AdjustedServiceDate", .QBFormatDate(AdjustedServiceDate))
                End If
                If ReleasedDate <> "" Then
                    If .QBFormatDate(ReleasedDate) <> "" Then .CreateElement("ReleasedDate", .QBFormatDate(ReleasedDate))
                End If
                If BirthDate <> "" Then
                    If .QBFormatDate(BirthDate) <> "" Then .CreateElement("BirthDate", .QBFormatDate(BirthDate))
                End If
                If USCitizen <> "" Then
                    .CreateElement("USCitizen", USCitizen)
                End If
                If Ethnicity <> "" Then
                    .CreateElement("Ethnicity", Ethnicity)
                End If
                If Disabled <> "" Then
                    .CreateElement("Disabled", Disabled)
                End If
                If DisabilityDesc <> "" Then
                    .CreateElement("DisabilityDesc", DisabilityDesc)
                End If
                If OnFile <> "" Then
                    .CreateElement("OnFile", OnFile)
                End If
                If WorkAuthExpireDate <> "" Then
                    If .QBFormatDate(WorkAuthExpireDate) <> "" Then .CreateElement("WorkAuthExpireDate", .QBFormatDate(WorkAuthExpireDate))
                End If
                If USVeteran <> "" Then
                    .CreateElement("USVeteran", USVeteran)
                End If
                If MilitaryStatus <> "" Then
                    .CreateElement("MilitaryStatus", MilitaryStatus)
                End If
                If AccountNumber <> "" Then
                    .CreateElement("AccountNumber", AccountNumber)
                End If
                If Notes <> "" Then
                    .CreateElement("Notes", Notes)
                End If
                ' Each note writes its modify-request form, right after Notes.
                For Each ADN As AdditionalNotesRet In AdditionalNotesRetList
                    ADN.BuildXml_ModRq()
                Next

                ' BillingRateRef writes ListID in preference to FullName here as well.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef", "", "", "") 'don't forget to put .EndAggregate("")
                    If BillingRateRef_ListID <> "" Then
                        .CreateElement("ListID", BillingRateRef_ListID)
                    End If
                    If BillingRateRef_FullName <> "" And BillingRateRef_ListID = "" Then
                        .CreateElement("FullName", BillingRateRef_FullName)
                    End If
                    .EndAggregate("BillingRateRef")
                End If
                ' EmployeePayrollInfoMod is opened whenever personal data is allowed, even when no
                ' payroll field is set.
                If Preferences.IsPersonalDataAccessAllowed = True Then
                    .OpenAggregateOnly("EmployeePayrollInfoMod", "", "", "") 'don't forget to put .EndAggregate("")
                    If PayPeriod <> "" Then
                        .CreateElement("PayPeriod", PayPeriod)
                    End If
                    If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                        .OpenAggregateOnly("ClassRef", "", "", "") 'don't forget to put .EndAggregate("")
                        If ClassRef_ListID <> "" Then
                            .CreateElement("ListID", ClassRef_ListID)
                        End If
                        If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                            .CreateElement("FullName", ClassRef_FullName)
                        End If
                        .EndAggregate("ClassRef")
                    End If
                    ' A non-empty ClearEarnings writes only the flag. Otherwise each earnings line
                    ' writes its modify-request form, sorted first if gSortRecordsBySeqNum is set.
                    If ClearEarnings <> "" Then
                        .CreateElement("ClearEarnings", .QBFormatBoolean(ClearEarnings))
                    Else
                        If gSortRecordsBySeqNum Then Call SortEarningsBySeqNum()
                        For Each ERN As Earnings In earningsList
                            ERN.BuildXml_ModRq()
                        Next

                    End If
                    If IsUsingTimeDataToCreatePaychecks <> "" Then
                        .CreateElement("IsUsingTimeDataToCreatePaychecks", .QBFormatBoolean(IsUsingTimeDataToCreatePaychecks))
                    End If
                    If UseTimeDataToCreatePaychecks <> "" Then
                        .CreateElement("UseTimeDataToCreatePaychecks", UseTimeDataToCreatePaychecks)
                    End If
                    ' SickHours opens when any SH_ field is set and holds only those fields.
                    If SH_HoursAvailable <> "" Or SH_AccrualPeriod <> "" Or SH_HoursAccrued <> "" Or
                        SH_MaximumHours <> "" Or SH_IsResettingHoursEachNewYear <> "" Or SH_HoursUsed <> "" Or SH_AccrualStartDate <> "" Then
                        .OpenAggregateOnly("SickHours", "", "", "") 'don't forget to put .EndAggregate("")
                        If SH_HoursAvailable <> "" Then
                            .CreateElement("HoursAvailable", SH_HoursAvailable)
                        End If
                        If SH_AccrualPeriod <> "" Then
                            .CreateElement("AccrualPeriod", SH_AccrualPeriod)
                        End If
                        If SH_HoursAccrued <> "" Then
                            .CreateElement("HoursAccrued", SH_HoursAccrued)
                        End If
                        If SH_MaximumHours <> "" Then
                            .CreateElement("MaximumHours", SH_MaximumHours)
                        End If
                        If SH_IsResettingHoursEachNewYear <> "" Then
                            .CreateElement("IsResettingHoursEachNewYear", .QBFormatBoolean(SH_IsResettingHoursEachNewYear))
                        End If
                        If SH_HoursUsed <> "" Then
                            .CreateElement("HoursUsed", SH_HoursUsed)
                        End If
                        If SH_AccrualStartDate <> "" Then
                            If .QBFormatDate(SH_AccrualStartDate) <> "" Then .CreateElement("AccrualStartDate", .QBFormatDate(SH_AccrualStartDate))
                        End If
                        .EndAggregate("SickHours")
                    End If

                    ' VacationHours mirrors SickHours, using the VH_ fields.
                    If VH_HoursAvailable <> "" Or VH_AccrualPeriod <> "" Or VH_HoursAccrued <> "" Or
                        VH_MaximumHours <> "" Or VH_IsResettingHoursEachNewYear <> "" Or VH_HoursUsed <> "" Or VH_AccrualStartDate <> "" Then
                        .OpenAggregateOnly("VacationHours", "", "", "") 'don't forget to put .EndAggregate("")
                        If VH_HoursAvailable <> "" Then
                            .CreateElement("HoursAvailable", VH_HoursAvailable)
                        End If
                        If VH_AccrualPeriod <> "" Then
                            .CreateElement("AccrualPeriod", VH_AccrualPeriod)
                        End If
                        If VH_HoursAccrued <> "" Then
                            .CreateElement("HoursAccrued", VH_HoursAccrued)
                        End If
                        If VH_MaximumHours <> "" Then
                            .CreateElement("MaximumHours", VH_MaximumHours)
                        End If
                        If VH_IsResettingHoursEachNewYear <> "" Then
                            .CreateElement("IsResettingHoursEachNewYear", .QBFormatBoolean(VH_IsResettingHoursEachNewYear))
                        End If
                        If VH_HoursUsed <> "" Then
                            .CreateElement("HoursUsed", VH_HoursUsed)
                        End If
                        If VH_AccrualStartDate <> "" Then
                            If .QBFormatDate(VH_AccrualStartDate) <> "" Then .CreateElement("AccrualStartDate", .QBFormatDate(VH_AccrualStartDate))
                        End If
                        .EndAggregate("VacationHours")
                    End If
                    .EndAggregate("EmployeePayrollInfoMod")
                End If

            End With
            ' An empty string means the build finished. An exception returns its message after
            ' logging.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' This reorders earningsList by ascending SeqNum and moves the entries whose SeqNum is -1 to
    ''' the end. OrderBy is a stable sort, so entries with equal SeqNum keep their relative order.
    ''' For example, SeqNums 3, -1, 1, -1, 2 become 1, 2, 3, -1, -1, with the two -1 entries in
    ''' their original order.
    ''' </summary>
    Private Sub SortEarningsBySeqNum()
        Try
            Dim sortedEarnings As List(Of Earnings)
            ' ToList builds the sorted copy before the field is replaced, so the two passes below
            ' read from a list that no longer changes.
            sortedEarnings = earningsList.OrderBy(Function(Earnings) Earnings.SeqNum).ToList()
            ' A new list is assigned rather than clearing the old one. Any other reference to the
            ' previous list still sees the original order.
            earningsList = New List(Of Earnings)
            For Each ERN As Earnings In sortedEarnings
                ' Left in place, -1 would sort ahead of 0 and every positive SeqNum, so those
                ' entries are held back here and appended by the second pass. A value below -1,
                ' such as -5, is not held back and still comes first.
                If Not ERN.SeqNum = -1 Then earningsList.Add(ERN)
            Next
            For Each ERN As Earnings In sortedEarnings
                ' This second pass walks the same sorted copy, so the -1 entries keep the order
                ' they had among themselves.
                If ERN.SeqNum = -1 Then earningsList.Add(ERN)
            Next
        Catch ex As Exception
            ' A failure is logged and reported but not rethrown, so the build that called this
            ' continues with whatever earningsList holds at that moment.
            glog.LogEntry(gError, ex.Message & ". Method: SortEarningsBySeqNum. Employee: " & gIDKEYUpdating, gMyName, False)
            Call NewError("Employee", "SortEarningsBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
