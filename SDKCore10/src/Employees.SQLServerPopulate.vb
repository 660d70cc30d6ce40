Imports EnumerationsSDK10
Imports SDKDB10
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Employees

#Region "Populate Database from _employeeList"
    ''' <summary>
    ''' Writes each employee in _employeeList to SQL Server. An employee is updated when a row with
    ''' its ListID is found and inserted otherwise. When gSupportSubTablesPopulate is True, the
    ''' child tables are then rewritten in three separate passes over the whole list: contacts
    ''' first, then notes, then earnings. A failure on one employee is logged and passed to
    ''' NewError, and the loop moves on to the next employee. Setting gCancel ends the whole method
    ''' at the next check, and rows already written stay in the database.
    ''' </summary>
    Private Sub SQLServerPopulate(_employeeList As List(Of Employee))
        ' vsql holds the statement being built and is written to the log on failure. The log
        ' therefore shows the SQL text with placeholders such as @Name, never the parameter
        ' values.
        Dim vsql As String = ""
        ' This is kept apart from vsql so that the lookup text never ends up inside the UPDATE or
        ' INSERT being built. The statement text is the same for every employee; only the @ListID
        ' value changes.
        Dim vsql2 As String = ""

        ' sqlColumns and sqlValues are built in step. Each column added to one gets its
        ' matching placeholder at the same position in the other: "ListID,Name" pairs with
        ' "@ListID,@Name".
        Dim sqlColumns As String = ""
        ' sqlValues is used only by INSERT statements: the main INSERT branch and all three child
        ' passes. The UPDATE branch builds its SET list directly in vsql and never touches this
        ' variable.
        Dim sqlValues As String = ""
        ' vCount is declared once for the whole method and is only assigned when the count query
        ' runs. While the condition below stays false, vCount keeps 0 from this declaration, so
        ' every employee takes the INSERT branch and no lookup is made.
        Dim vCount As Object = 0

        ' These three totals are the second argument to ChildRecordEvent in the child passes. They
        ' sum the list sizes of every employee whose main row was written.
        Dim totaladditionalContactRetRecords As Long = 0
        ' Each total covers the whole list, not one employee. With two written employees holding 3
        ' and 2 notes, every notes row reports a total of 5, while rowCount climbs only to 3 and
        ' then to 2.
        Dim totaladditionalNotesRetRecords As Long = 0
        ' Only employees whose main row was written add to this total. If the only employee's
        ' INSERT fails and it has 3 earnings rows, the earnings pass still writes them and reports
        ' 1 of 0, 2 of 0 and 3 of 0.
        Dim totalEarningsRecords As Long = 0

        ' loop thru employeeList
        For Each employee As Employee In _employeeList
            ' Each employee has its own Try. An unparseable date, a non-boolean flag or a failed
            ' statement skips only that employee, and the loop carries on with the next one.
            Try
                ' Cancellation is checked only at the start of an employee. The employee in
                ' progress is always finished first, and everything already sent stays written.
                If gCancel = True Then
                    ' Listeners get CancelEvent before the method returns. It is the only notice
                    ' of the stop, because no RecordEvent follows for this employee.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try, so the Catch does not run and nothing
                    ' is logged. None of the three child passes runs for any employee, including
                    ' those whose main rows are already written.
                    Exit Sub
                Else
                    ' gRecordSent counts attempts, including employees that later fail. gRowsAdded
                    ' and gRowsUpdated count only statements that executed.
                    gRecordSent += 1
                End If
                ' vsql is cleared here, so a failure in the count query logs an empty statement.
                ' The count query text is held in vsql2, which is never logged.
                vsql = ""
                ' The status text is the same for every employee. Progress for each employee comes
                ' from RecordEvent further down.
                RaiseEvent StatusEvent("Sending to database: Employee")

                ' The lookup by ListID runs when gSupportUserDataField is set, when gAppendData is
                ' empty, or when gTableHasRecords is True.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' COUNT(*) always returns exactly one row. ExecuteScalar therefore gets a
                    ' number even when no employee row matches, and that 0 sends the employee to
                    ' the INSERT branch.
                    vsql2 = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
                    ' commandSQL is shared by every statement in this method. This lookup command
                    ' is replaced by the UPDATE or INSERT command that is created a few lines
                    ' below.
                    commandSQL = New SqlCommand(vsql2, oConnSQL)
                    ' AddWithValue takes its SQL type from the .NET value. Here that value is a
                    ' String, so @ListID is sent as text.
                    commandSQL.Parameters.AddWithValue("@ListID", employee.ListID)
                    ' ExecuteScalar returns the COUNT(*) result boxed in an Object. The comparison
                    ' below relies on late binding to compare it with 0.
                    vCount = commandSQL.ExecuteScalar()
                End If

                ' Any count above zero updates. The WHERE clause matches every row with this
                ' ListID, so with a count of 2 the single UPDATE changes both rows while
                ' gRowsUpdated still rises by 1.
                If vCount > 0 Then
                    ' For an employee with every field filled, the finished statement reads
                    ' "UPDATE employee Set
                    ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,...,CustomField15=@CustomField15
                    ' WHERE ListID=@ListID".
                    vsql = "UPDATE employee Set "
                    ' A fresh command for each employee means that no parameter bound for the
                    ' previous employee can carry over into this statement.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' The UPDATE sets fields in two ways. Fields converted to a date, a
                        ' boolean or a decimal, plus EditSequence and Name, join the SET list only
                        ' when non-empty, so an empty value leaves the stored column unchanged.
                        ' Every other text field is always assigned, and an empty value writes
                        ' NULL over whatever was stored.
                        If employee.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses using the current culture and throws
                            ' FormatException on text it cannot read. The Catch then skips this
                            ' employee, and no part of its row is changed.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(employee.TimeCreated))
                            ' Every SET entry, including this first one, is appended with a
                            ' leading comma. The stray comma after "Set " is removed by the
                            ' Replace once the whole list is built.
                            vsql = vsql & ",TimeCreated=@TimeCreated"
                        End If
                        ' In Visual Basic a String that is Nothing compares equal to "", so a
                        ' property left as Nothing takes the same path as an empty one here and in
                        ' every other emptiness check in this method.
                        If employee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(employee.TimeModified))
                            vsql = vsql & ",TimeModified=@TimeModified"
                        End If
                        If employee.EditSequence <> "" Then
                            ' EditSequence is kept as text. When it is empty, the stored
                            ' EditSequence stays as it was, so a row can end up with a new
                            ' TimeModified beside an older EditSequence.
                            .Parameters.AddWithValue("@EditSequence", employee.EditSequence)
                            vsql = vsql & ",EditSequence=@EditSequence"
                        End If
                        If employee.Name <> "" Then
                            ' Name is set only when it is non-empty, so an UPDATE can never blank
                            ' the stored Name.
                            .Parameters.AddWithValue("@Name", employee.Name)
                            vsql = vsql & ",Name=@Name"
                        End If
                        If employee.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case.
                            ' Text such as "1" or "0" throws, and the employee is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(employee.IsActive))
                            vsql = vsql & ",IsActive=@IsActive"
                        End If
                        ' From this point, each text field is always in the SET list. An empty
                        ' string is sent as Convert.DBNull, so a value cleared at the source is
                        ' also cleared here.
                        If employee.Salutation <> "" Then
                            ' Salutation is the first field that is appended on every path. From
                            ' here on the SET list always has entries, and the text always begins
                            ' "Set ,", which the Replace below fixes.
                            .Parameters.AddWithValue("@Salutation", employee.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        ' For each always-assigned field, the If chooses only the parameter value:
                        ' the text or Convert.DBNull. The SET entry sits after End If, so the
                        ' column is assigned in both cases.
                        vsql = vsql & ",Salutation=@Salutation"
                        If employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", employee.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        vsql = vsql & ",FirstName=@FirstName"
                        If employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", employee.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        vsql = vsql & ",MiddleName=@MiddleName"
                        If employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", employee.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        vsql = vsql & ",LastName=@LastName"
                        If employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", employee.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", Convert.DBNull)
                        End If
                        vsql = vsql & ",Suffix=@Suffix"
                        If employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", employee.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        vsql = vsql & ",JobTitle=@JobTitle"
                        ' SupervisorRef_ListID and SupervisorRef_FullName are checked separately,
                        ' so the stored pair can be half cleared. A source with only FullName
                        ' writes that name and puts NULL into SupervisorRef_ListID.
                        If employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", employee.SupervisorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SupervisorRef_ListID", Convert.DBNull)
                        End If
                        vsql = vsql & ",SupervisorRef_ListID=@SupervisorRef_ListID"
                        If employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", employee.SupervisorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SupervisorRef_FullName", Convert.DBNull)
                        End If
                        vsql = vsql & ",SupervisorRef_FullName=@SupervisorRef_FullName"
                        If employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", employee.Department)
                        Else
                            .Parameters.AddWithValue("@Department", Convert.DBNull)
                        End If
                        vsql = vsql & ",Department=@Department"
                        If employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", employee.Description)
                        Else
                            .Parameters.AddWithValue("@Description", Convert.DBNull)
                        End If
                        vsql = vsql & ",Description=@Description"
                        If employee.TargetBonus <> "" Then
                            ' Convert.ToDecimal uses the current culture's number format. Text it
                            ' cannot parse throws, and the employee is skipped.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(employee.TargetBonus))
                            ' When TargetBonus is empty, neither the parameter nor the SET entry
                            ' is added. The stored bonus is left alone rather than set to NULL,
                            ' unlike the text fields around it.
                            vsql = vsql & ",TargetBonus=@TargetBonus"
                        End If
                        ' The six address columns are independent of each other. An address that
                        ' loses Addr2 at the source has Addr2 set to NULL here while the other
                        ' five are overwritten with the new values.
                        If employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", employee.EmployeeAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"
                        If employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", employee.EmployeeAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"
                        If employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", employee.EmployeeAddress_City)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_City", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_City=@EmployeeAddress_City"
                        If employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", employee.EmployeeAddress_State)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_State", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_State=@EmployeeAddress_State"
                        If employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", employee.EmployeeAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"
                        If employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", employee.EmployeeAddress_Country)
                        Else
                            .Parameters.AddWithValue("@EmployeeAddress_Country", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeAddress_Country=@EmployeeAddress_Country"
                        If employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", employee.PrintAs)
                        Else
                            .Parameters.AddWithValue("@PrintAs", Convert.DBNull)
                        End If
                        vsql = vsql & ",PrintAs=@PrintAs"
                        If employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", employee.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        vsql = vsql & ",Phone=@Phone"
                        If employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", employee.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        vsql = vsql & ",Mobile=@Mobile"
                        If employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", employee.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        vsql = vsql & ",Pager=@Pager"
                        If employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", employee.PagerPIN)
                        Else
                            .Parameters.AddWithValue("@PagerPIN", Convert.DBNull)
                        End If
                        vsql = vsql & ",PagerPIN=@PagerPIN"
                        If employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", employee.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        vsql = vsql & ",AltPhone=@AltPhone"
                        If employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", employee.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        vsql = vsql & ",Fax=@Fax"
                        If employee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", employee.SSN)
                        Else
                            .Parameters.AddWithValue("@SSN", Convert.DBNull)
                        End If
                        vsql = vsql & ",SSN=@SSN"
                        If employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", employee.Email)
                        Else
                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        vsql = vsql & ",Email=@Email"
                        If employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", employee.EmployeeType)
                        Else
                            .Parameters.AddWithValue("@EmployeeType", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmployeeType=@EmployeeType"
                        If employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", employee.Gender)
                        Else
                            .Parameters.AddWithValue("@Gender", Convert.DBNull)
                        End If
                        vsql = vsql & ",Gender=@Gender"
                        If employee.HiredDate <> "" Then
                            ' Dates follow the same rule as TimeCreated: they are set only when
                            ' present, so an empty HiredDate never overwrites a stored one.
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(employee.HiredDate))
                            vsql = vsql & ",HiredDate=@HiredDate"
                        End If
                        ' ReleasedDate is set only when present. If the source no longer has a
                        ' release date, the stored ReleasedDate is kept rather than cleared.
                        If employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(employee.ReleasedDate))
                            vsql = vsql & ",ReleasedDate=@ReleasedDate"
                        End If
                        If employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(employee.BirthDate))
                            vsql = vsql & ",BirthDate=@BirthDate"
                        End If
                        If employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", employee.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        vsql = vsql & ",AccountNumber=@AccountNumber"
                        ' This Notes column is on the employee row itself. It is separate from the
                        ' additionalnotesret rows written in the second child pass, which come
                        ' from AdditionalNotesRetList.
                        If employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", employee.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        vsql = vsql & ",Notes=@Notes"
                        If employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", employee.BillingRateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_ListID", Convert.DBNull)
                        End If
                        vsql = vsql & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        If employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", employee.BillingRateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_FullName", Convert.DBNull)
                        End If
                        vsql = vsql & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        If employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", employee.EmergContactPrimaryName)
                        Else
                            .Parameters.AddWithValue("@EmergContactPrimaryName", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactPrimaryName=@EmergContactPrimaryName"
                        If employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", employee.EmergContactPrimaryValue)
                        Else
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactPrimaryValue=@EmergContactPrimaryValue"
                        If employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", employee.EmergContactPrimaryRelation)
                        Else
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"
                        If employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", employee.EmergContactSecondaryName)
                        Else
                            .Parameters.AddWithValue("@EmergContactSecondaryName", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactSecondaryName=@EmergContactSecondaryName"
                        If employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", employee.EmergContactSecondaryValue)
                        Else
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactSecondaryValue=@EmergContactSecondaryValue"
                        If employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", employee.EmergContactSecondaryRelation)
                        Else
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", Convert.DBNull)
                        End If
                        vsql = vsql & ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"
                        If employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", employee.PartOrFullTime)
                        Else
                            .Parameters.AddWithValue("@PartOrFullTime", Convert.DBNull)
                        End If
                        vsql = vsql & ",PartOrFullTime=@PartOrFullTime"
                        If employee.Exempt <> "" Then
                            ' Exempt, KeyEmployee, USCitizen, Disabled and USVeteran are sent as
                            ' the raw text received. Unlike IsActive and ClearEarnings, they are
                            ' not converted to Boolean.
                            .Parameters.AddWithValue("@Exempt", employee.Exempt)
                        Else
                            .Parameters.AddWithValue("@Exempt", Convert.DBNull)
                        End If
                        vsql = vsql & ",Exempt=@Exempt"
                        If employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", employee.KeyEmployee)
                        Else
                            .Parameters.AddWithValue("@KeyEmployee", Convert.DBNull)
                        End If
                        vsql = vsql & ",KeyEmployee=@KeyEmployee"
                        If employee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(employee.OriginalHireDate))
                            vsql = vsql & ",OriginalHireDate=@OriginalHireDate"
                        End If
                        If employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(employee.AdjustedServiceDate))
                            vsql = vsql & ",AdjustedServiceDate=@AdjustedServiceDate"
                        End If
                        If employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", employee.USCitizen)
                        Else
                            .Parameters.AddWithValue("@USCitizen", Convert.DBNull)
                        End If
                        vsql = vsql & ",USCitizen=@USCitizen"
                        If employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", employee.Ethnicity)
                        Else
                            .Parameters.AddWithValue("@Ethnicity", Convert.DBNull)
                        End If
                        vsql = vsql & ",Ethnicity=@Ethnicity"
                        If employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", employee.Disabled)
                        Else
                            .Parameters.AddWithValue("@Disabled", Convert.DBNull)
                        End If
                        vsql = vsql & ",Disabled=@Disabled"
                        If employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", employee.DisabilityDesc)
                        Else
                            .Parameters.AddWithValue("@DisabilityDesc", Convert.DBNull)
                        End If
                        vsql = vsql & ",DisabilityDesc=@DisabilityDesc"
                        If employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", employee.OnFile)
                        Else
                            .Parameters.AddWithValue("@OnFile", Convert.DBNull)
                        End If
                        vsql = vsql & ",OnFile=@OnFile"
                        If employee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(employee.WorkAuthExpireDate))
                            vsql = vsql & ",WorkAuthExpireDate=@WorkAuthExpireDate"
                        End If
                        If employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", employee.USVeteran)
                        Else
                            .Parameters.AddWithValue("@USVeteran", Convert.DBNull)
                        End If
                        vsql = vsql & ",USVeteran=@USVeteran"
                        If employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", employee.MilitaryStatus)
                        Else
                            .Parameters.AddWithValue("@MilitaryStatus", Convert.DBNull)
                        End If
                        vsql = vsql & ",MilitaryStatus=@MilitaryStatus"
                        If employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", employee.PayPeriod)
                        Else
                            .Parameters.AddWithValue("@PayPeriod", Convert.DBNull)
                        End If
                        vsql = vsql & ",PayPeriod=@PayPeriod"
                        ' The ClassRef pair follows the same rule as the SupervisorRef pair above:
                        ' each half is written or set to NULL on its own.
                        If employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", employee.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        vsql = vsql & ",ClassRef_ListID=@ClassRef_ListID"
                        If employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", employee.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        vsql = vsql & ",ClassRef_FullName=@ClassRef_FullName"
                        ' ClearEarnings only sets this column. The earnings pass below decides
                        ' whether to rewrite earnings rows from earningsList.Count alone and never
                        ' reads this flag.
                        If employee.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(employee.ClearEarnings))
                            vsql = vsql & ",ClearEarnings=@ClearEarnings"
                        End If
                        ' IsUsingTimeDataToCreatePaychecks is left out when empty, so its stored
                        ' value survives. UseTimeDataToCreatePaychecks, just below, is set to NULL
                        ' when empty.
                        If employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(employee.IsUsingTimeDataToCreatePaychecks))
                            vsql = vsql & ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
                        End If
                        If employee.UseTimeDataToCreatePaychecks <> "" Then
                            ' UseTimeDataToCreatePaychecks is sent as text.
                            ' IsUsingTimeDataToCreatePaychecks above is converted with
                            ' Convert.ToBoolean.
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", employee.UseTimeDataToCreatePaychecks)
                        Else
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", Convert.DBNull)
                        End If
                        vsql = vsql & ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"
                        If employee.SH_HoursAvailable <> "" Then
                            ' The SH_ and VH_ hour and period values are passed as the strings
                            ' received; no conversion is done here.
                            .Parameters.AddWithValue("@SH_HoursAvailable", employee.SH_HoursAvailable)
                        Else
                            .Parameters.AddWithValue("@SH_HoursAvailable", Convert.DBNull)
                        End If
                        vsql = vsql & ",SH_HoursAvailable=@SH_HoursAvailable"
                        If employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", employee.SH_AccrualPeriod)
                        Else
                            .Parameters.AddWithValue("@SH_AccrualPeriod", Convert.DBNull)
                        End If
                        vsql = vsql & ",SH_AccrualPeriod=@SH_AccrualPeriod"
                        If employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", employee.SH_HoursAccrued)
                        Else
                            .Parameters.AddWithValue("@SH_HoursAccrued", Convert.DBNull)
                        End If
                        vsql = vsql & ",SH_HoursAccrued=@SH_HoursAccrued"
                        If employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", employee.SH_MaximumHours)
                        Else
                            .Parameters.AddWithValue("@SH_MaximumHours", Convert.DBNull)
                        End If
                        vsql = vsql & ",SH_MaximumHours=@SH_MaximumHours"
                        ' The reset flag goes through Convert.ToBoolean, so a value such as "1" or
                        ' "Y" throws and the whole employee is skipped. The hours fields beside it
                        ' pass as text whatever they hold.
                        If employee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(employee.SH_IsResettingHoursEachNewYear))
                            vsql = vsql & ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
                        End If
                        If employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", employee.SH_HoursUsed)
                        Else
                            .Parameters.AddWithValue("@SH_HoursUsed", Convert.DBNull)
                        End If
                        vsql = vsql & ",SH_HoursUsed=@SH_HoursUsed"
                        ' Among the SH_ fields, only this start date and the reset flag are
                        ' converted. A bad value in either one skips the employee, and an empty
                        ' value in either leaves the stored column unchanged.
                        If employee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(employee.SH_AccrualStartDate))
                            vsql = vsql & ",SH_AccrualStartDate=@SH_AccrualStartDate"
                        End If
                        ' The VH_ block repeats the SH_ block field for field, with the same
                        ' conversions and the same handling of empty values.
                        If employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", employee.VH_HoursAvailable)
                        Else
                            .Parameters.AddWithValue("@VH_HoursAvailable", Convert.DBNull)
                        End If
                        vsql = vsql & ",VH_HoursAvailable=@VH_HoursAvailable"
                        If employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", employee.VH_AccrualPeriod)
                        Else
                            .Parameters.AddWithValue("@VH_AccrualPeriod", Convert.DBNull)
                        End If
                        vsql = vsql & ",VH_AccrualPeriod=@VH_AccrualPeriod"
                        If employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", employee.VH_HoursAccrued)
                        Else
                            .Parameters.AddWithValue("@VH_HoursAccrued", Convert.DBNull)
                        End If
                        vsql = vsql & ",VH_HoursAccrued=@VH_HoursAccrued"
                        If employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", employee.VH_MaximumHours)
                        Else
                            .Parameters.AddWithValue("@VH_MaximumHours", Convert.DBNull)
                        End If
                        vsql = vsql & ",VH_MaximumHours=@VH_MaximumHours"
                        If employee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(employee.VH_IsResettingHoursEachNewYear))
                            vsql = vsql & ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
                        End If
                        If employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", employee.VH_HoursUsed)
                        Else
                            .Parameters.AddWithValue("@VH_HoursUsed", Convert.DBNull)
                        End If
                        vsql = vsql & ",VH_HoursUsed=@VH_HoursUsed"
                        If employee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(employee.VH_AccrualStartDate))
                            vsql = vsql & ",VH_AccrualStartDate=@VH_AccrualStartDate"
                        End If
                        ' Custom fields are always assigned in both branches, with NULL when
                        ' empty. This makes the UPDATE and the INSERT treat them the same way.
                        If employee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", employee.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField1=@CustomField1"
                        If employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", employee.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField2=@CustomField2"
                        If employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", employee.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField3=@CustomField3"
                        If employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", employee.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField4=@CustomField4"
                        If employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", employee.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField5=@CustomField5"
                        If employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", employee.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField6=@CustomField6"
                        If employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", employee.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField7=@CustomField7"
                        If employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", employee.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField8=@CustomField8"
                        If employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", employee.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField9=@CustomField9"
                        If employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", employee.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField10=@CustomField10"
                        If employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", employee.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField11=@CustomField11"
                        If employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", employee.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField12=@CustomField12"
                        If employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", employee.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField13=@CustomField13"
                        If employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", employee.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField14=@CustomField14"
                        If employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", employee.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        vsql = vsql & ",CustomField15=@CustomField15"

                        ' Example: with TimeCreated, TimeModified, EditSequence, Name and IsActive
                        ' all empty, vsql begins "UPDATE employee Set ,Salutation=@Salutation" and
                        ' becomes "UPDATE employee Set Salutation=@Salutation". Values are bound
                        ' as parameters and never appear in vsql, so "Set ," can only occur at
                        ' this one place.
                        vsql = vsql.Replace("UPDATE employee Set ,", "UPDATE employee Set ")

                        ' The WHERE clause must be appended after the whole SET list, so this
                        ' block stays last.
                        If employee.ListID <> "" Then
                            ' When ListID is empty, no WHERE clause is appended, and the UPDATE
                            ' then assigns these values to every row in employee.
                            .Parameters.AddWithValue("@ListID", employee.ListID)
                            vsql = vsql & " WHERE ListID=@ListID"
                        End If

                        ' oConnSQL is used as it stands and must already be open. ExecuteNonQuery
                        ' throws InvalidOperationException on a closed connection, and the
                        ' employee is skipped.
                        .Connection = oConnSQL
                        ' SqlClient binds parameters by name, so the order of the Parameters
                        ' collection need not follow the order of the placeholders. @ListID is
                        ' added last, yet it is used in the WHERE clause.
                        .CommandType = CommandType.Text
                        .CommandText = vsql
                    End With
                    ' Each employee's main row is a single statement with no transaction around
                    ' it. It commits on its own, before any of its child rows are touched.
                    commandSQL.ExecuteNonQuery()
                    ' Dispose runs only after a successful ExecuteNonQuery. If the statement
                    ' throws, control goes straight to the Catch, and this command stays in
                    ' commandSQL until the next assignment replaces it.
                    commandSQL.Dispose()
                    ' This is counted only after ExecuteNonQuery returns. A failed UPDATE is not
                    ' counted, but an UPDATE that matched no rows still is.
                    gRowsUpdated += 1
                Else
                    ' Both lists are shared variables declared once for the method, so they are
                    ' reset here for every employee.
                    sqlColumns = ""
                    sqlValues = ""
                    vsql = "INSERT INTO employee ( "
                    ' As in the UPDATE branch, a new command per employee guarantees that only the
                    ' parameters added below are bound.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' Columns with empty values are left out of the INSERT entirely, so the
                        ' table's defaults or NULL apply to them. An employee with only ListID and
                        ' Name gives "INSERT INTO employee (
                        ' ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' @ListID,@Name,@CustomField1,...,@CustomField15 )".
                        If employee.ListID <> "" Then
                            ' ListID is the one column added without a leading comma; every later
                            ' column brings its own. An empty ListID leaves the list starting "(
                            ' ,", for example "( ,Name,CustomField1,...". SQL Server rejects that
                            ' text, and the Catch skips the employee.
                            .Parameters.AddWithValue("@ListID", employee.ListID)
                            sqlColumns = sqlColumns & "ListID"
                            sqlValues = sqlValues & "@ListID"
                        End If
                        If employee.TimeCreated <> "" Then
                            ' The conversion runs inside the AddWithValue argument. A parse
                            ' failure therefore throws before either list grows, and the
                            ' half-built statement is never executed.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(employee.TimeCreated))
                            sqlColumns = sqlColumns & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If
                        If employee.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(employee.TimeModified))
                            sqlColumns = sqlColumns & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If
                        If employee.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", employee.EditSequence)
                            sqlColumns = sqlColumns & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If
                        If employee.Name <> "" Then
                            .Parameters.AddWithValue("@Name", employee.Name)
                            sqlColumns = sqlColumns & ",Name"
                            sqlValues = sqlValues & ",@Name"
                        End If
                        If employee.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(employee.IsActive))
                            sqlColumns = sqlColumns & ",IsActive"
                            sqlValues = sqlValues & ",@IsActive"
                        End If
                        ' Unlike the UPDATE branch, empty text fields are omitted here rather than
                        ' sent as NULL.
                        If employee.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", employee.Salutation)
                            sqlColumns = sqlColumns & ",Salutation"
                            sqlValues = sqlValues & ",@Salutation"
                        End If
                        If employee.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", employee.FirstName)
                            sqlColumns = sqlColumns & ",FirstName"
                            sqlValues = sqlValues & ",@FirstName"
                        End If
                        If employee.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", employee.MiddleName)
                            sqlColumns = sqlColumns & ",MiddleName"
                            sqlValues = sqlValues & ",@MiddleName"
                        End If
                        If employee.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", employee.LastName)
                            sqlColumns = sqlColumns & ",LastName"
                            sqlValues = sqlValues & ",@LastName"
                        End If
                        If employee.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", employee.Suffix)
                            sqlColumns = sqlColumns & ",Suffix"
                            sqlValues = sqlValues & ",@Suffix"
                        End If
                        If employee.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", employee.JobTitle)
                            sqlColumns = sqlColumns & ",JobTitle"
                            sqlValues = sqlValues & ",@JobTitle"
                        End If
                        If employee.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", employee.SupervisorRef_ListID)
                            sqlColumns = sqlColumns & ",SupervisorRef_ListID"
                            sqlValues = sqlValues & ",@SupervisorRef_ListID"
                        End If
                        If employee.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", employee.SupervisorRef_FullName)
                            sqlColumns = sqlColumns & ",SupervisorRef_FullName"
                            sqlValues = sqlValues & ",@SupervisorRef_FullName"
                        End If
                        If employee.Department <> "" Then
                            .Parameters.AddWithValue("@Department", employee.Department)
                            sqlColumns = sqlColumns & ",Department"
                            sqlValues = sqlValues & ",@Department"
                        End If
                        If employee.Description <> "" Then
                            .Parameters.AddWithValue("@Description", employee.Description)
                            sqlColumns = sqlColumns & ",Description"
                            sqlValues = sqlValues & ",@Description"
                        End If
                        If employee.TargetBonus <> "" Then
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(employee.TargetBonus))
                            sqlColumns = sqlColumns & ",TargetBonus"
                            sqlValues = sqlValues & ",@TargetBonus"
                        End If
                        If employee.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", employee.EmployeeAddress_Addr1)
                            sqlColumns = sqlColumns & ",EmployeeAddress_Addr1"
                            sqlValues = sqlValues & ",@EmployeeAddress_Addr1"
                        End If
                        If employee.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", employee.EmployeeAddress_Addr2)
                            sqlColumns = sqlColumns & ",EmployeeAddress_Addr2"
                            sqlValues = sqlValues & ",@EmployeeAddress_Addr2"
                        End If
                        If employee.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", employee.EmployeeAddress_City)
                            sqlColumns = sqlColumns & ",EmployeeAddress_City"
                            sqlValues = sqlValues & ",@EmployeeAddress_City"
                        End If
                        If employee.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", employee.EmployeeAddress_State)
                            sqlColumns = sqlColumns & ",EmployeeAddress_State"
                            sqlValues = sqlValues & ",@EmployeeAddress_State"
                        End If
                        If employee.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", employee.EmployeeAddress_PostalCode)
                            sqlColumns = sqlColumns & ",EmployeeAddress_PostalCode"
                            sqlValues = sqlValues & ",@EmployeeAddress_PostalCode"
                        End If
                        If employee.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", employee.EmployeeAddress_Country)
                            sqlColumns = sqlColumns & ",EmployeeAddress_Country"
                            sqlValues = sqlValues & ",@EmployeeAddress_Country"
                        End If
                        If employee.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", employee.PrintAs)
                            sqlColumns = sqlColumns & ",PrintAs"
                            sqlValues = sqlValues & ",@PrintAs"
                        End If
                        If employee.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", employee.Phone)
                            sqlColumns = sqlColumns & ",Phone"
                            sqlValues = sqlValues & ",@Phone"
                        End If
                        If employee.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", employee.Mobile)
                            sqlColumns = sqlColumns & ",Mobile"
                            sqlValues = sqlValues & ",@Mobile"
                        End If
                        If employee.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", employee.Pager)
                            sqlColumns = sqlColumns & ",Pager"
                            sqlValues = sqlValues & ",@Pager"
                        End If
                        If employee.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", employee.PagerPIN)
                            sqlColumns = sqlColumns & ",PagerPIN"
                            sqlValues = sqlValues & ",@PagerPIN"
                        End If
                        If employee.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", employee.AltPhone)
                            sqlColumns = sqlColumns & ",AltPhone"
                            sqlValues = sqlValues & ",@AltPhone"
                        End If
                        If employee.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", employee.Fax)
                            sqlColumns = sqlColumns & ",Fax"
                            sqlValues = sqlValues & ",@Fax"
                        End If
                        If employee.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", employee.SSN)
                            sqlColumns = sqlColumns & ",SSN"
                            sqlValues = sqlValues & ",@SSN"
                        End If
                        If employee.Email <> "" Then
                            .Parameters.AddWithValue("@Email", employee.Email)
                            sqlColumns = sqlColumns & ",Email"
                            sqlValues = sqlValues & ",@Email"
                        End If
                        If employee.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", employee.EmployeeType)
                            sqlColumns = sqlColumns & ",EmployeeType"
                            sqlValues = sqlValues & ",@EmployeeType"
                        End If
                        If employee.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", employee.Gender)
                            sqlColumns = sqlColumns & ",Gender"
                            sqlValues = sqlValues & ",@Gender"
                        End If
                        If employee.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(employee.HiredDate))
                            sqlColumns = sqlColumns & ",HiredDate"
                            sqlValues = sqlValues & ",@HiredDate"
                        End If
                        If employee.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(employee.ReleasedDate))
                            sqlColumns = sqlColumns & ",ReleasedDate"
                            sqlValues = sqlValues & ",@ReleasedDate"
                        End If
                        If employee.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(employee.BirthDate))
                            sqlColumns = sqlColumns & ",BirthDate"
                            sqlValues = sqlValues & ",@BirthDate"
                        End If
                        If employee.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", employee.AccountNumber)
                            sqlColumns = sqlColumns & ",AccountNumber"
                            sqlValues = sqlValues & ",@AccountNumber"
                        End If
                        If employee.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", employee.Notes)
                            sqlColumns = sqlColumns & ",Notes"
                            sqlValues = sqlValues & ",@Notes"
                        End If
                        If employee.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", employee.BillingRateRef_ListID)
                            sqlColumns = sqlColumns & ",BillingRateRef_ListID"
                            sqlValues = sqlValues & ",@BillingRateRef_ListID"
                        End If
                        If employee.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", employee.BillingRateRef_FullName)
                            sqlColumns = sqlColumns & ",BillingRateRef_FullName"
                            sqlValues = sqlValues & ",@BillingRateRef_FullName"
                        End If
                        If employee.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", employee.EmergContactPrimaryName)
                            sqlColumns = sqlColumns & ",EmergContactPrimaryName"
                            sqlValues = sqlValues & ",@EmergContactPrimaryName"
                        End If
                        If employee.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", employee.EmergContactPrimaryValue)
                            sqlColumns = sqlColumns & ",EmergContactPrimaryValue"
                            sqlValues = sqlValues & ",@EmergContactPrimaryValue"
                        End If
                        If employee.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", employee.EmergContactPrimaryRelation)
                            sqlColumns = sqlColumns & ",EmergContactPrimaryRelation"
                            sqlValues = sqlValues & ",@EmergContactPrimaryRelation"
                        End If
                        If employee.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", employee.EmergContactSecondaryName)
                            sqlColumns = sqlColumns & ",EmergContactSecondaryName"
                            sqlValues = sqlValues & ",@EmergContactSecondaryName"
                        End If
                        If employee.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", employee.EmergContactSecondaryValue)
                            sqlColumns = sqlColumns & ",EmergContactSecondaryValue"
                            sqlValues = sqlValues & ",@EmergContactSecondaryValue"
                        End If
                        If employee.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", employee.EmergContactSecondaryRelation)
                            sqlColumns = sqlColumns & ",EmergContactSecondaryRelation"
                            sqlValues = sqlValues & ",@EmergContactSecondaryRelation"
                        End If
                        If employee.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", employee.PartOrFullTime)
                            sqlColumns = sqlColumns & ",PartOrFullTime"
                            sqlValues = sqlValues & ",@PartOrFullTime"
                        End If
                        If employee.Exempt <> "" Then
                            .Parameters.AddWithValue("@Exempt", employee.Exempt)
                            sqlColumns = sqlColumns & ",Exempt"
                            sqlValues = sqlValues & ",@Exempt"
                        End If
                        If employee.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", employee.KeyEmployee)
                            sqlColumns = sqlColumns & ",KeyEmployee"
                            sqlValues = sqlValues & ",@KeyEmployee"
                        End If
                        If employee.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(employee.OriginalHireDate))
                            sqlColumns = sqlColumns & ",OriginalHireDate"
                            sqlValues = sqlValues & ",@OriginalHireDate"
                        End If
                        If employee.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(employee.AdjustedServiceDate))
                            sqlColumns = sqlColumns & ",AdjustedServiceDate"
                            sqlValues = sqlValues & ",@AdjustedServiceDate"
                        End If
                        If employee.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", employee.USCitizen)
                            sqlColumns = sqlColumns & ",USCitizen"
                            sqlValues = sqlValues & ",@USCitizen"
                        End If
                        If employee.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", employee.Ethnicity)
                            sqlColumns = sqlColumns & ",Ethnicity"
                            sqlValues = sqlValues & ",@Ethnicity"
                        End If
                        If employee.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", employee.Disabled)
                            sqlColumns = sqlColumns & ",Disabled"
                            sqlValues = sqlValues & ",@Disabled"
                        End If
                        If employee.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", employee.DisabilityDesc)
                            sqlColumns = sqlColumns & ",DisabilityDesc"
                            sqlValues = sqlValues & ",@DisabilityDesc"
                        End If
                        If employee.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", employee.OnFile)
                            sqlColumns = sqlColumns & ",OnFile"
                            sqlValues = sqlValues & ",@OnFile"
                        End If
                        If employee.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(employee.WorkAuthExpireDate))
                            sqlColumns = sqlColumns & ",WorkAuthExpireDate"
                            sqlValues = sqlValues & ",@WorkAuthExpireDate"
                        End If
                        If employee.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", employee.USVeteran)
                            sqlColumns = sqlColumns & ",USVeteran"
                            sqlValues = sqlValues & ",@USVeteran"
                        End If
                        If employee.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", employee.MilitaryStatus)
                            sqlColumns = sqlColumns & ",MilitaryStatus"
                            sqlValues = sqlValues & ",@MilitaryStatus"
                        End If
                        If employee.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", employee.PayPeriod)
                            sqlColumns = sqlColumns & ",PayPeriod"
                            sqlValues = sqlValues & ",@PayPeriod"
                        End If
                        If employee.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", employee.ClassRef_ListID)
                            sqlColumns = sqlColumns & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",@ClassRef_ListID"
                        End If
                        If employee.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", employee.ClassRef_FullName)
                            sqlColumns = sqlColumns & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",@ClassRef_FullName"
                        End If
                        If employee.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(employee.ClearEarnings))
                            sqlColumns = sqlColumns & ",ClearEarnings"
                            sqlValues = sqlValues & ",@ClearEarnings"
                        End If
                        If employee.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(employee.IsUsingTimeDataToCreatePaychecks))
                            sqlColumns = sqlColumns & ",IsUsingTimeDataToCreatePaychecks"
                            sqlValues = sqlValues & ",@IsUsingTimeDataToCreatePaychecks"
                        End If
                        If employee.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", employee.UseTimeDataToCreatePaychecks)
                            sqlColumns = sqlColumns & ",UseTimeDataToCreatePaychecks"
                            sqlValues = sqlValues & ",@UseTimeDataToCreatePaychecks"
                        End If
                        If employee.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", employee.SH_HoursAvailable)
                            sqlColumns = sqlColumns & ",SH_HoursAvailable"
                            sqlValues = sqlValues & ",@SH_HoursAvailable"
                        End If
                        If employee.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", employee.SH_AccrualPeriod)
                            sqlColumns = sqlColumns & ",SH_AccrualPeriod"
                            sqlValues = sqlValues & ",@SH_AccrualPeriod"
                        End If
                        If employee.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", employee.SH_HoursAccrued)
                            sqlColumns = sqlColumns & ",SH_HoursAccrued"
                            sqlValues = sqlValues & ",@SH_HoursAccrued"
                        End If
                        If employee.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", employee.SH_MaximumHours)
                            sqlColumns = sqlColumns & ",SH_MaximumHours"
                            sqlValues = sqlValues & ",@SH_MaximumHours"
                        End If
                        If employee.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(employee.SH_IsResettingHoursEachNewYear))
                            sqlColumns = sqlColumns & ",SH_IsResettingHoursEachNewYear"
                            sqlValues = sqlValues & ",@SH_IsResettingHoursEachNewYear"
                        End If
                        If employee.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", employee.SH_HoursUsed)
                            sqlColumns = sqlColumns & ",SH_HoursUsed"
                            sqlValues = sqlValues & ",@SH_HoursUsed"
                        End If
                        If employee.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(employee.SH_AccrualStartDate))
                            sqlColumns = sqlColumns & ",SH_AccrualStartDate"
                            sqlValues = sqlValues & ",@SH_AccrualStartDate"
                        End If
                        If employee.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", employee.VH_HoursAvailable)
                            sqlColumns = sqlColumns & ",VH_HoursAvailable"
                            sqlValues = sqlValues & ",@VH_HoursAvailable"
                        End If
                        If employee.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", employee.VH_AccrualPeriod)
                            sqlColumns = sqlColumns & ",VH_AccrualPeriod"
                            sqlValues = sqlValues & ",@VH_AccrualPeriod"
                        End If
                        If employee.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", employee.VH_HoursAccrued)
                            sqlColumns = sqlColumns & ",VH_HoursAccrued"
                            sqlValues = sqlValues & ",@VH_HoursAccrued"
                        End If
                        If employee.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", employee.VH_MaximumHours)
                            sqlColumns = sqlColumns & ",VH_MaximumHours"
                            sqlValues = sqlValues & ",@VH_MaximumHours"
                        End If
                        If employee.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(employee.VH_IsResettingHoursEachNewYear))
                            sqlColumns = sqlColumns & ",VH_IsResettingHoursEachNewYear"
                            sqlValues = sqlValues & ",@VH_IsResettingHoursEachNewYear"
                        End If
                        If employee.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", employee.VH_HoursUsed)
                            sqlColumns = sqlColumns & ",VH_HoursUsed"
                            sqlValues = sqlValues & ",@VH_HoursUsed"
                        End If
                        If employee.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(employee.VH_AccrualStartDate))
                            sqlColumns = sqlColumns & ",VH_AccrualStartDate"
                            sqlValues = sqlValues & ",@VH_AccrualStartDate"
                        End If
                        ' Custom fields are always listed, with NULL when empty, so CustomField1
                        ' to CustomField15 appear in every INSERT.
                        If employee.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", employee.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Custom columns are appended outside the If, so they are in the list
                        ' whatever their value. They also keep the column list from being empty
                        ' when every earlier field is blank.
                        sqlColumns = sqlColumns & ",CustomField1"
                        sqlValues = sqlValues & ",@CustomField1"
                        If employee.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", employee.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField2"
                        sqlValues = sqlValues & ",@CustomField2"
                        If employee.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", employee.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField3"
                        sqlValues = sqlValues & ",@CustomField3"
                        If employee.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", employee.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField4"
                        sqlValues = sqlValues & ",@CustomField4"
                        If employee.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", employee.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField5"
                        sqlValues = sqlValues & ",@CustomField5"
                        If employee.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", employee.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField6"
                        sqlValues = sqlValues & ",@CustomField6"
                        If employee.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", employee.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField7"
                        sqlValues = sqlValues & ",@CustomField7"
                        If employee.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", employee.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField8"
                        sqlValues = sqlValues & ",@CustomField8"
                        If employee.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", employee.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField9"
                        sqlValues = sqlValues & ",@CustomField9"
                        If employee.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", employee.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField10"
                        sqlValues = sqlValues & ",@CustomField10"
                        If employee.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", employee.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField11"
                        sqlValues = sqlValues & ",@CustomField11"
                        If employee.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", employee.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField12"
                        sqlValues = sqlValues & ",@CustomField12"
                        If employee.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", employee.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField13"
                        sqlValues = sqlValues & ",@CustomField13"
                        If employee.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", employee.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField14"
                        sqlValues = sqlValues & ",@CustomField14"
                        If employee.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", employee.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField15"
                        sqlValues = sqlValues & ",@CustomField15"

                        ' UserData is written only by the INSERT. The UPDATE branch never assigns
                        ' it, so a row that already exists keeps its UserData across later runs.
                        If employee.UserData <> "" Then
                            ' UserData is appended after CustomField15, so when present it is
                            ' always the final column and the final placeholder.
                            .Parameters.AddWithValue("@UserData", employee.UserData)
                            sqlColumns = sqlColumns & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If

                        ' The opening "INSERT INTO employee ( " was set before the lists were
                        ' built. Here the two lists are joined around the VALUES keyword.
                        vsql = vsql & sqlColumns & " ) VALUES ( " & sqlValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = vsql
                    End With
                    ' When the ListID lookup is skipped, this runs even for a ListID that is
                    ' already stored. It then adds another row with the same ListID, unless a
                    ' constraint on the table rejects it and the Catch skips the employee.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' The row is counted before RecordEvent is raised, so the progress event
                    ' already includes it.
                    gRowsAdded += 1
                End If
                ' Progress reports rows written so far against gtotalRecord. Failed employees are
                ' never added, so the final count can end below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These totals are added only after the main row is written without error. The
                ' child passes below still visit every employee in the list, including those whose
                ' main row failed. Child rows for those employees are still written, but they are
                ' not counted in these totals.
                totaladditionalContactRetRecords += employee.additionalContactList.Count
                totaladditionalNotesRetRecords += employee.AdditionalNotesRetList.Count
                totalEarningsRecords += employee.earningsList.Count

            Catch ex As Exception
                ' The log line carries the ListID and the SQL text as well as the message. Only
                ' ex.Message is passed to NewError.
                glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & employee.ListID & ". " & vsql & " " & ex.Message, gMyName, False)
                ' NewError receives a fixed context text, not the ListID; only the log line above
                ' names the employee.
                NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
            End Try
        Next
        ' rowCount is reset for each employee. ChildRecordEvent therefore reports the position
        ' within one employee's list, not within the whole pass.
        Dim rowCount As Long = 0
        ' Child tables are touched only when gSupportSubTablesPopulate is True. Otherwise any
        ' child rows already stored are left as they are.
        If gSupportSubTablesPopulate = True Then
            ' loop thru employeeList
            For Each employee As Employee In _employeeList
                ' An employee with an empty contact list only has its stored contact rows
                ' deleted, in the Else branch below.
                If employee.additionalContactList.Count > 0 Then
                    ' The Try wraps one employee's contacts only. A failure stops that employee's
                    ' list, and the pass moves on to the next employee. The deletion in the Else
                    ' branch is outside this Try.
                    Try
                        ' Cancellation is checked only for employees that have contacts, once per
                        ' employee. Contacts of earlier employees have already been rewritten, and
                        ' later employees and the notes and earnings passes are not reached.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This runs before any insert for this employee and outside any
                        ' transaction. If an insert below fails, the Catch ends this employee's
                        ' contact list. Whatever this call did stays done, and rows after the
                        ' failing one are not written.
                        DeleteChildRecordFromDB("additionalcontactret", employee.ListID)

                        ' ChildTableEvent names the table being filled and is reset to "" once the
                        ' list completes. A failure jumps to the Catch and skips that reset.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' rowCount starts again at 0 for each employee, and the first increment in
                        ' the loop makes the first contact report 1.
                        rowCount = 0
                        ' Each contact is sent as its own INSERT on a new command, in list order,
                        ' with no batching.
                        For Each additionalContact As AdditionalContact In employee.additionalContactList
                            rowCount += 1
                            ' The event is raised before the insert, so a row is announced even if
                            ' its INSERT then fails. With 3 contacts and a failure on the second,
                            ' the last event reports 2.
                            RaiseEvent ChildRecordEvent(rowCount, totaladditionalContactRetRecords)

                            ' These lists and vsql are shared with the main loop, so they are
                            ' reset for every child row.
                            sqlColumns = ""
                            sqlValues = ""
                            ' Once vsql is reset to this child prefix, the Catch logs this child
                            ' statement rather than the employee's main statement.
                            vsql = "INSERT INTO additionalcontactret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' ContactName is added without a leading comma, like ListID in the
                                ' main INSERT. If it is empty, the list starts with a comma. If
                                ' every field is empty, the text reads "INSERT INTO
                                ' additionalcontactret (  ) VALUES (  )". SQL Server rejects both,
                                ' which ends this employee's contacts.
                                If additionalContact.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", additionalContact.ContactName)
                                    sqlColumns = sqlColumns & "ContactName"
                                    sqlValues = sqlValues & "@ContactName"
                                End If
                                If additionalContact.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", additionalContact.ContactValue)
                                    sqlColumns = sqlColumns & ",ContactValue"
                                    sqlValues = sqlValues & ",@ContactValue"
                                End If
                                ' PARENT_IDKEY is taken from the child object itself.
                                ' employee.ListID is what DeleteChildRecordFromDB was given above.
                                If additionalContact.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", additionalContact.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number; 0 and every other value is
                                ' written. The value is sent as text through ToString.
                                If additionalContact.SeqNum <> -1 Then
                                    ' ToString makes the SeqNum parameter a String, so it is sent
                                    ' as text. Any conversion to the column's type is left to SQL
                                    ' Server.
                                    .Parameters.AddWithValue("@SeqNum", additionalContact.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' For a contact with every field set: "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )".
                                vsql = vsql & sqlColumns & " ) VALUES ( " & sqlValues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = vsql
                            End With
                            ' Each child row is its own statement and commits alone.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' vsql holds the child INSERT that failed. If DeleteChildRecordFromDB
                        ' threw first, vsql still holds the last statement built before it, which
                        ' may belong to another employee.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & employee.ListID & ". " & vsql & " " & ex.Message, gMyName, False)
                        ' Failures are reported per employee, not per row. One bad contact
                        ' produces one log line and one NewError, and the contacts after it are
                        ' not attempted.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                    End Try
                Else
                    ' This deletion sits outside the Try, so an exception from it is not caught in
                    ' this method. It ends SQLServerPopulate, and the remaining employees, notes
                    ' and earnings are not processed.
                    DeleteChildRecordFromDB("additionalcontactret", employee.ListID)
                End If
            Next
            ' loop thru employeeList
            For Each employee As Employee In _employeeList
                ' Notes follow the same rule as contacts. An empty list only has the stored
                ' notes for that employee deleted, in the Else branch below.
                If employee.AdditionalNotesRetList.Count > 0 Then
                    ' As in the contact pass, there is one Try per employee with notes, so one
                    ' employee's failure does not stop the notes of the others.
                    Try
                        ' A cancel here leaves every employee's contacts already rewritten and the
                        ' earnings pass not started. Notes of earlier employees are rewritten;
                        ' notes of this and later employees are not.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This runs before any note insert for this employee, outside any
                        ' transaction. A failing insert ends this employee's notes, and the rows
                        ' after it are not written.
                        DeleteChildRecordFromDB("additionalnotesret", employee.ListID)

                        ' Event names here are not the table names: AdditionalNotesRet fills
                        ' additionalnotesret, AdditionalContactRef fills additionalcontactret, and
                        ' Earnings fills earningsret.
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        ' rowCount is shared with the contact pass, and without this reset it
                        ' would carry on from the last contact count.
                        rowCount = 0
                        ' The loop variable has the same name as its type. Inside the loop,
                        ' AdditionalNotesRet refers to the current note item, not to the class.
                        For Each AdditionalNotesRet As AdditionalNotesRet In employee.AdditionalNotesRetList
                            rowCount += 1
                            ' The notes total only includes employees whose main row was written,
                            ' while rowCount counts the notes of the current employee.
                            RaiseEvent ChildRecordEvent(rowCount, totaladditionalNotesRetRecords)

                            sqlColumns = ""
                            sqlValues = ""
                            vsql = "INSERT INTO additionalnotesret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' NoteID is added without a leading comma, so the column list is
                                ' well formed only when NoteID is present. An empty NoteID leaves
                                ' "( ,DateNote..." or similar, which fails and ends this
                                ' employee's notes.
                                If AdditionalNotesRet.NoteID <> "" Then
                                    ' Int32.Parse throws on text that is not a whole number or
                                    ' that is outside the Int32 range, for example "3000000000".
                                    ' That ends this employee's notes through the Catch.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(AdditionalNotesRet.NoteID))
                                    sqlColumns = sqlColumns & "NoteID"
                                    sqlValues = sqlValues & "@NoteID"
                                End If
                                If AdditionalNotesRet.DateNote <> "" Then
                                    ' Convert.ToDateTime uses the current culture here too. An
                                    ' unreadable DateNote ends this employee's notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(AdditionalNotesRet.DateNote))
                                    sqlColumns = sqlColumns & ",DateNote"
                                    sqlValues = sqlValues & ",@DateNote"
                                End If
                                If AdditionalNotesRet.Notes <> "" Then
                                    ' The note text is bound as a parameter and never placed in
                                    ' vsql, so the statement written to the log never contains it.
                                    .Parameters.AddWithValue("@Notes", AdditionalNotesRet.Notes)
                                    sqlColumns = sqlColumns & ",Notes"
                                    sqlValues = sqlValues & ",@Notes"
                                End If
                                If AdditionalNotesRet.PARENT_IDKEY <> "" Then
                                    ' As in the contact pass, PARENT_IDKEY comes from the note
                                    ' itself, while the deletion above was keyed on
                                    ' employee.ListID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalNotesRet.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                ' As with contacts, -1 means no sequence number, and any other
                                ' value is sent as text.
                                If AdditionalNotesRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", AdditionalNotesRet.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' A note with only NoteID and Notes set gives "INSERT INTO
                                ' additionalnotesret ( NoteID,Notes ) VALUES ( @NoteID,@Notes )".
                                vsql = vsql & sqlColumns & " ) VALUES ( " & sqlValues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = vsql
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & employee.ListID & ". " & vsql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                    End Try
                Else
                    ' As in the contact pass, this call is outside the Try, and an exception from
                    ' it leaves the method, skipping all later employees and the earnings pass.
                    DeleteChildRecordFromDB("additionalnotesret", employee.ListID)
                End If
            Next
            ' loop thru employeeList
            For Each employee As Employee In _employeeList
                ' Earnings follow the same rule. An empty list skips the DeleteChildRecordFromDB
                ' call and keeps any stored earnings rows.
                If employee.earningsList.Count > 0 Then
                    ' One Try per employee with earnings, so a failure in one employee's earnings
                    ' does not stop the earnings of the others.
                    Try
                        ' This is the last cancellation check in the method. Once the last
                        ' employee with earnings gets past it, the run goes on to completion.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This runs before any earnings insert for this employee, outside any
                        ' transaction. A failing insert ends this employee's list, and the rows
                        ' after it are not written.
                        DeleteChildRecordFromDB("earningsret", employee.ListID)

                        RaiseEvent ChildTableEvent("Earnings")
                        RaiseEvent StatusEvent("Sending to database: Earnings")
                        ' This resets rowCount again, so the earnings of each employee are
                        ' numbered from 1.
                        rowCount = 0
                        For Each earnings As Earnings In employee.earningsList
                            rowCount += 1
                            ' totalEarningsRecords was summed in the main loop from
                            ' earningsList.Count of the employees whose main row was written.
                            RaiseEvent ChildRecordEvent(rowCount, totalEarningsRecords)

                            sqlColumns = ""
                            sqlValues = ""
                            ' From here, a failure in the Catch logs this earnings statement.
                            vsql = "INSERT INTO earningsret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' PayrollItemWageRef_ListID is the column added without a leading
                                ' comma. When it is empty, the list starts with a comma and the
                                ' INSERT fails, ending this employee's earnings.
                                If earnings.PayrollItemWageRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@PayrollItemWageRef_ListID", earnings.PayrollItemWageRef_ListID)
                                    sqlColumns = sqlColumns & "PayrollItemWageRef_ListID"
                                    sqlValues = sqlValues & "@PayrollItemWageRef_ListID"
                                End If
                                ' The FullName half of the wage reference is written on its own,
                                ' so a row can carry a FullName without a ListID, or the reverse.
                                If earnings.PayrollItemWageRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PayrollItemWageRef_FullName", earnings.PayrollItemWageRef_FullName)
                                    sqlColumns = sqlColumns & ",PayrollItemWageRef_FullName"
                                    sqlValues = sqlValues & ",@PayrollItemWageRef_FullName"
                                End If
                                ' Rate and RatePercent are each added only when non-empty, so a
                                ' row can carry either, both or neither. Both use
                                ' Convert.ToDecimal with the current culture, and unparseable text
                                ' ends this employee's earnings.
                                If earnings.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(earnings.Rate))
                                    sqlColumns = sqlColumns & ",Rate"
                                    sqlValues = sqlValues & ",@Rate"
                                End If
                                If earnings.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(earnings.RatePercent))
                                    sqlColumns = sqlColumns & ",RatePercent"
                                    sqlValues = sqlValues & ",@RatePercent"
                                End If
                                If earnings.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the earnings row itself, not from
                                    ' employee.ListID, which was used for the deletion.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", earnings.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                ' As with the other child tables, -1 means no sequence number, and
                                ' any other value is sent as text.
                                If earnings.SeqNum <> -1 Then
                                    ' SeqNum is sent as text here too, and -1 leaves the column
                                    ' out of the INSERT.
                                    .Parameters.AddWithValue("@SeqNum", earnings.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' For a row with every field set: "INSERT INTO earningsret (
                                ' PayrollItemWageRef_ListID,PayrollItemWageRef_FullName,Rate,RatePercent,PARENT_IDKEY,SeqNum
                                ' ) VALUES ( @PayrollItemWageRef_ListID,... )".
                                vsql = vsql & sqlColumns & " ) VALUES ( " & sqlValues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = vsql
                            End With
                            ' Each earnings row commits on its own. A failure leaves this
                            ' employee's earlier rows written, after the stored rows were already
                            ' deleted.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next

                        ' This reset is reached only when all earnings of this employee were
                        ' written without error.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' As in the other passes, the log gets the ListID and the last statement
                        ' built, and only ex.Message is passed to NewError.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & employee.ListID & ". " & vsql & " " & ex.Message, gMyName, False)
                        ' This is the final error report of the method. After the earnings pass,
                        ' SQLServerPopulate returns without raising any completion event of its
                        ' own.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
#End Region

End Class
