Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Imports System.Data.SqlClient

Partial Public Class Employees


#Region "Database Population"

    ''' <summary>
    ''' Writes each employee in _employeeList to the employee table, updating when a row with its
    ''' ListID exists and inserting otherwise. When sub-table support is on, it then replaces each
    ''' employee's contact, note and earnings rows. Statements include only non-empty fields and
    ''' bind every value as a parameter. A failure is logged per employee and does not stop the run.
    ''' An empty list runs no statements and raises no events.
    ''' </summary>
    Private Sub OraclePopulate(_employeeList As List(Of Employee))
        ' sql holds only the lookup text. Every write statement is built in RowID instead, and the
        ' Catch blocks log RowID, so sql never appears in an error entry.
        Dim sql As String = ""
        ' sqlFields and sqlValues are declared once for the whole method. The employee insert and
        ' all three child inserts share them, so each insert empties both before it appends
        ' anything.
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        Dim RowID As String = ""
        ' count is an Object because ExecuteScalar returns Object. It therefore holds the boxed
        ' value the driver produced for COUNT(*), not a converted integer.
        Dim count As Object = 0
        Dim recCount As Long = 0
        ' These three totals grow during the first loop and are passed unchanged as the second
        ' argument of ChildRecordEvent in the matching child pass. Example: two written employees
        ' with 3 and 2 contacts give additionalContactCount = 5. The contact pass then reports 1
        ' to 3 of 5 for the first employee and 1 to 2 of 5 for the second.
        Dim additionalContactCount As Long = 0
        Dim AdditionalNotesCount As Long = 0
        Dim earningsCount As Long = 0

        ' The list is walked in its own order here, and each child pass below walks the same list
        ' in that same order. Employees are therefore visited in one sequence throughout the
        ' method.
        For Each emp In _employeeList
            Try
                ' Cancellation is checked once per employee, before any work on it. Rows already
                ' written stay in the database. Exit Sub also skips all of the child-table passes
                ' below.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' This is counted before any database work, so gRecordSent includes records that
                ' later fail. gRowsAdded and gRowsUpdated grow only after a statement has run.
                gRecordSent = gRecordSent + 1
                ' RowID holds the statement text being built, and the error log includes it.
                ' Clearing it here means a failure in the lookup logs an empty statement. A failed
                ' conversion logs this record's partial text. Neither case logs the previous
                ' employee's statement.
                RowID = ""

                ' This status is raised for every employee before the lookup and before a branch
                ' is chosen, so it reads the same for an update as for an insert.
                RaiseEvent StatusEvent("Sending to database: Employee")

                ' Any one of these three settings is enough to look the record up by ListID before
                ' writing. When none holds, no existence check is made. The record then goes to
                ' the insert branch unless an earlier record in this loop left count above zero.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' With no GROUP BY, COUNT(*) returns exactly one row. ExecuteScalar therefore
                    ' yields a number even when the ListID is not stored: 0 for no match, 1 for
                    ' one row, more if the table holds several rows with that ListID. Any value
                    ' above zero leads to an UPDATE keyed on ListID, which changes every matching
                    ' row.
                    sql = "SELECT COUNT(*) FROM employee WHERE ListID = :ListID"

                    ' ODP.NET binds parameters by position unless BindByName is set, and no
                    ' command in this method sets it. Every statement here therefore depends on
                    ' parameters being added in the same order as their placeholders appear in the
                    ' text. The parameter names are not what matches them.
                    commandOracle = New OracleCommand(sql, oConnOracle)
                    ' The lookup has one placeholder and one parameter, so the positional binding
                    ' described above cannot misalign it. emp.ListID is bound as a string, the
                    ' same way the update and insert bind it.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", emp.ListID))
                    ' This is the first column of the first row, the COUNT for this ListID. The
                    ' lookup command is separate from the one that writes the row.
                    count = commandOracle.ExecuteScalar
                    ' The lookup command is disposed before commandOracle is pointed at the write
                    ' command. Otherwise the reference to it would be lost while it was still
                    ' undisposed.
                    commandOracle.Dispose()
                End If

                ' count is an Object, so this comparison is resolved at run time against whatever
                ' ExecuteScalar returned. It is assigned only inside the lookup above and is never
                ' reset between employees. When the lookup is skipped, it keeps the previous
                ' record's value, or its starting 0 on the first record. A run in which the lookup
                ' never happens sends every record to the insert branch.
                If count > 0 Then
                    ' RowID begins the update text. Each SET clause is appended in the same order
                    ' as its parameter, and the WHERE clause closes the text.
                    RowID = "UPDATE employee Set "
                    ' A new command is built for the write, so no parameter from the lookup above
                    ' reaches the update.
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' An empty source field adds neither a clause nor a parameter, so the
                        ' stored column keeps its current value. A blank incoming value never
                        ' clears a column on update. A Nothing string compares equal to "" in
                        ' Visual Basic, so a Nothing field is skipped the same way.
                        If emp.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws on
                            ' text it cannot read. The throw abandons this employee's row and
                            ' lands in the Catch below. The same applies to every date and decimal
                            ' conversion in this method.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(emp.TimeCreated)))
                            ' This is the only SET clause written without a leading comma, and
                            ' every clause after it begins with one. TimeCreated therefore has to
                            ' stay first for the list to start correctly (when empty it is set to
                            ' itself, below). Example:
                            ' with TimeCreated and Name set, the text becomes "UPDATE employee Set
                            ' TimeCreated=:TimeCreated,Name=:Name WHERE ListID=:ListID".
                            RowID = RowID & "TimeCreated=:TimeCreated"
                        Else
                            ' The self-assignment adds text but no parameter, so placeholders and
                            ' values still pair up by position. Example: TimeCreated empty, Name
                            ' and Phone set gives "UPDATE employee Set
                            ' TimeCreated=TimeCreated,Name=:Name,Phone=:Phone WHERE
                            ' ListID=:ListID" with parameters Name, Phone and ListID, three of
                            ' each in the same order.
                            RowID = RowID & "TimeCreated=TimeCreated"
                        End If

                        ' TimeModified is the first clause that starts with a comma. Whether
                        ' TimeCreated was bound or set to itself, the text before it already ends
                        ' with a complete clause, so ",TimeModified=:TimeModified" follows a valid
                        ' list item in both cases.
                        If emp.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(emp.TimeModified)))
                            RowID = RowID & ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence is bound as the string received, without parsing. The
                        ' column is given exactly the text the Employee carries.
                        If emp.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", emp.EditSequence))
                            RowID = RowID & ",EditSequence=:EditSequence"
                        End If

                        ' Name is a column separate from FirstName, MiddleName and LastName, and
                        ' each is tested on its own. An update that carries only LastName changes
                        ' that column and leaves Name and the other name parts as stored.
                        If emp.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", emp.Name))
                            RowID = RowID & ",Name=:Name"
                        End If

                        ' IsActive is bound as text exactly as received, like the other flag
                        ' fields further down: Exempt, KeyEmployee, USCitizen, Disabled, USVeteran
                        ' and the two IsResetting fields. No conversion to a Boolean happens here,
                        ' so the stored form depends on the incoming string and on the column's
                        ' type.
                        If emp.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", emp.IsActive))
                            RowID = RowID & ",IsActive=:IsActive"
                        End If

                        If emp.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", emp.Salutation))
                            RowID = RowID & ",Salutation=:Salutation"
                        End If

                        If emp.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter("FirstName", emp.FirstName))
                            RowID = RowID & ",FirstName=:FirstName"
                        End If

                        If emp.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", emp.MiddleName))
                            RowID = RowID & ",MiddleName=:MiddleName"
                        End If

                        If emp.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", emp.LastName))
                            RowID = RowID & ",LastName=:LastName"
                        End If

                        If emp.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter("Suffix", emp.Suffix))
                            RowID = RowID & ",Suffix=:Suffix"
                        End If

                        If emp.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", emp.JobTitle))
                            RowID = RowID & ",JobTitle=:JobTitle"
                        End If

                        ' The two supervisor columns are tested separately. A record with
                        ' SupervisorRef_ListID set and SupervisorRef_FullName empty updates only
                        ' the ListID column, and the stored FullName stays whatever it was.
                        If emp.SupervisorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SupervisorRef_ListID", emp.SupervisorRef_ListID))
                            RowID = RowID & ",SupervisorRef_ListID=:SupervisorRef_ListID"
                        End If

                        If emp.SupervisorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SupervisorRef_FullName", emp.SupervisorRef_FullName))
                            RowID = RowID & ",SupervisorRef_FullName=:SupervisorRef_FullName"
                        End If

                        If emp.Department <> "" Then
                            .Parameters.Add(New OracleParameter("Department", emp.Department))
                            RowID = RowID & ",Department=:Department"
                        End If

                        If emp.Description <> "" Then
                            .Parameters.Add(New OracleParameter("Description", emp.Description))
                            RowID = RowID & ",Description=:Description"
                        End If

                        If emp.TargetBonus <> "" Then
                            ' TargetBonus is the only employee field converted to a number before
                            ' binding. It is parsed with the current culture, so a value written
                            ' with another decimal separator is read differently or rejected. The
                            ' hour and accrual fields further down are bound as text, and the
                            ' database converts them.
                            .Parameters.Add(New OracleParameter("TargetBonus", Convert.ToDecimal(emp.TargetBonus)))
                            RowID = RowID & ",TargetBonus=:TargetBonus"
                        End If

                        ' Each address part is its own clause. Example: an update with only
                        ' EmployeeAddress_City set appends
                        ' ",EmployeeAddress_City=:EmployeeAddress_City" and binds one value.
                        ' Addr1, Addr2, State, PostalCode and Country keep their stored values.
                        If emp.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Addr1", emp.EmployeeAddress_Addr1))
                            RowID = RowID & ",EmployeeAddress_Addr1=:EmployeeAddress_Addr1"
                        End If

                        If emp.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Addr2", emp.EmployeeAddress_Addr2))
                            RowID = RowID & ",EmployeeAddress_Addr2=:EmployeeAddress_Addr2"
                        End If

                        If emp.EmployeeAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_City", emp.EmployeeAddress_City))
                            RowID = RowID & ",EmployeeAddress_City=:EmployeeAddress_City"
                        End If

                        If emp.EmployeeAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_State", emp.EmployeeAddress_State))
                            RowID = RowID & ",EmployeeAddress_State=:EmployeeAddress_State"
                        End If

                        If emp.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_PostalCode", emp.EmployeeAddress_PostalCode))
                            RowID = RowID & ",EmployeeAddress_PostalCode=:EmployeeAddress_PostalCode"
                        End If

                        If emp.EmployeeAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Country", emp.EmployeeAddress_Country))
                            RowID = RowID & ",EmployeeAddress_Country=:EmployeeAddress_Country"
                        End If

                        If emp.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter("PrintAs", emp.PrintAs))
                            RowID = RowID & ",PrintAs=:PrintAs"
                        End If

                        If emp.Phone <> "" Then
                            .Parameters.Add(New OracleParameter("Phone", emp.Phone))
                            RowID = RowID & ",Phone=:Phone"
                        End If

                        If emp.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter("Mobile", emp.Mobile))
                            RowID = RowID & ",Mobile=:Mobile"
                        End If

                        If emp.Pager <> "" Then
                            .Parameters.Add(New OracleParameter("Pager", emp.Pager))
                            RowID = RowID & ",Pager=:Pager"
                        End If

                        If emp.PagerPIN <> "" Then
                            .Parameters.Add(New OracleParameter("PagerPIN", emp.PagerPIN))
                            RowID = RowID & ",PagerPIN=:PagerPIN"
                        End If

                        If emp.AltPhone <> "" Then
                            .Parameters.Add(New OracleParameter("AltPhone", emp.AltPhone))
                            RowID = RowID & ",AltPhone=:AltPhone"
                        End If

                        If emp.Fax <> "" Then
                            .Parameters.Add(New OracleParameter("Fax", emp.Fax))
                            RowID = RowID & ",Fax=:Fax"
                        End If

                        If emp.SSN <> "" Then
                            .Parameters.Add(New OracleParameter("SSN", emp.SSN))
                            RowID = RowID & ",SSN=:SSN"
                        End If

                        If emp.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", emp.Email))
                            RowID = RowID & ",Email=:Email"
                        End If

                        If emp.EmployeeType <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeType", emp.EmployeeType))
                            RowID = RowID & ",EmployeeType=:EmployeeType"
                        End If

                        If emp.Gender <> "" Then
                            .Parameters.Add(New OracleParameter("Gender", emp.Gender))
                            RowID = RowID & ",Gender=:Gender"
                        End If

                        ' Example trace: HiredDate readable, ReleasedDate unreadable. The
                        ' HiredDate parameter and clause are added, then Convert.ToDateTime throws
                        ' on ReleasedDate. No statement is sent for this employee, gRowsUpdated
                        ' does not grow, and the Catch logs RowID ending in
                        ' ",HiredDate=:HiredDate".
                        If emp.HiredDate <> "" Then
                            .Parameters.Add(New OracleParameter("HiredDate", Convert.ToDateTime(emp.HiredDate)))
                            RowID = RowID & ",HiredDate=:HiredDate"
                        End If

                        If emp.ReleasedDate <> "" Then
                            .Parameters.Add(New OracleParameter("ReleasedDate", Convert.ToDateTime(emp.ReleasedDate)))
                            RowID = RowID & ",ReleasedDate=:ReleasedDate"
                        End If

                        If emp.BirthDate <> "" Then
                            .Parameters.Add(New OracleParameter("BirthDate", Convert.ToDateTime(emp.BirthDate)))
                            RowID = RowID & ",BirthDate=:BirthDate"
                        End If

                        If emp.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AccountNumber", emp.AccountNumber))
                            RowID = RowID & ",AccountNumber=:AccountNumber"
                        End If

                        If emp.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", emp.Notes))
                            RowID = RowID & ",Notes=:Notes"
                        End If

                        ' As with the supervisor pair, the billing-rate ListID and FullName come
                        ' from separate properties, and either one can be updated without the
                        ' other.
                        If emp.BillingRateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_ListID", emp.BillingRateRef_ListID))
                            RowID = RowID & ",BillingRateRef_ListID=:BillingRateRef_ListID"
                        End If

                        If emp.BillingRateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_FullName", emp.BillingRateRef_FullName))
                            RowID = RowID & ",BillingRateRef_FullName=:BillingRateRef_FullName"
                        End If

                        ' The emergency contact is stored in six flat columns, three for the
                        ' primary contact and three for the secondary. Each is a separate clause,
                        ' so updating the primary name alone leaves the primary value and relation
                        ' as stored.
                        If emp.EmergContactPrimaryName <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryName", emp.EmergContactPrimaryName))
                            RowID = RowID & ",EmergContactPrimaryName=:EmergContactPrimaryName"
                        End If

                        If emp.EmergContactPrimaryValue <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryValue", emp.EmergContactPrimaryValue))
                            RowID = RowID & ",EmergContactPrimaryValue=:EmergContactPrimaryValue"
                        End If

                        If emp.EmergContactPrimaryRelation <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryRelation", emp.EmergContactPrimaryRelation))
                            RowID = RowID & ",EmergContactPrimaryRelation=:EmergContactPrimaryRelation"
                        End If

                        If emp.EmergContactSecondaryName <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryName", emp.EmergContactSecondaryName))
                            RowID = RowID & ",EmergContactSecondaryName=:EmergContactSecondaryName"
                        End If

                        If emp.EmergContactSecondaryValue <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryValue", emp.EmergContactSecondaryValue))
                            RowID = RowID & ",EmergContactSecondaryValue=:EmergContactSecondaryValue"
                        End If

                        If emp.EmergContactSecondaryRelation <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryRelation", emp.EmergContactSecondaryRelation))
                            RowID = RowID & ",EmergContactSecondaryRelation=:EmergContactSecondaryRelation"
                        End If

                        If emp.PartOrFullTime <> "" Then
                            .Parameters.Add(New OracleParameter("PartOrFullTime", emp.PartOrFullTime))
                            RowID = RowID & ",PartOrFullTime=:PartOrFullTime"
                        End If

                        If emp.Exempt <> "" Then
                            .Parameters.Add(New OracleParameter("Exempt", emp.Exempt))
                            RowID = RowID & ",Exempt=:Exempt"
                        End If

                        If emp.KeyEmployee <> "" Then
                            .Parameters.Add(New OracleParameter("KeyEmployee", emp.KeyEmployee))
                            RowID = RowID & ",KeyEmployee=:KeyEmployee"
                        End If

                        ' OriginalHireDate and AdjustedServiceDate are separate date columns from
                        ' HiredDate. Each is converted only when its own property is non-empty, so
                        ' any one of them can be set without the others.
                        If emp.OriginalHireDate <> "" Then
                            .Parameters.Add(New OracleParameter("OriginalHireDate", Convert.ToDateTime(emp.OriginalHireDate)))
                            RowID = RowID & ",OriginalHireDate=:OriginalHireDate"
                        End If

                        If emp.AdjustedServiceDate <> "" Then
                            .Parameters.Add(New OracleParameter("AdjustedServiceDate", Convert.ToDateTime(emp.AdjustedServiceDate)))
                            RowID = RowID & ",AdjustedServiceDate=:AdjustedServiceDate"
                        End If

                        If emp.USCitizen <> "" Then
                            .Parameters.Add(New OracleParameter("USCitizen", emp.USCitizen))
                            RowID = RowID & ",USCitizen=:USCitizen"
                        End If

                        If emp.Ethnicity <> "" Then
                            .Parameters.Add(New OracleParameter("Ethnicity", emp.Ethnicity))
                            RowID = RowID & ",Ethnicity=:Ethnicity"
                        End If

                        If emp.Disabled <> "" Then
                            .Parameters.Add(New OracleParameter("Disabled", emp.Disabled))
                            RowID = RowID & ",Disabled=:Disabled"
                        End If

                        If emp.DisabilityDesc <> "" Then
                            .Parameters.Add(New OracleParameter("DisabilityDesc", emp.DisabilityDesc))
                            RowID = RowID & ",DisabilityDesc=:DisabilityDesc"
                        End If

                        If emp.OnFile <> "" Then
                            .Parameters.Add(New OracleParameter("OnFile", emp.OnFile))
                            RowID = RowID & ",OnFile=:OnFile"
                        End If

                        If emp.WorkAuthExpireDate <> "" Then
                            .Parameters.Add(New OracleParameter("WorkAuthExpireDate", Convert.ToDateTime(emp.WorkAuthExpireDate)))
                            RowID = RowID & ",WorkAuthExpireDate=:WorkAuthExpireDate"
                        End If

                        If emp.USVeteran <> "" Then
                            .Parameters.Add(New OracleParameter("USVeteran", emp.USVeteran))
                            RowID = RowID & ",USVeteran=:USVeteran"
                        End If

                        If emp.MilitaryStatus <> "" Then
                            .Parameters.Add(New OracleParameter("MilitaryStatus", emp.MilitaryStatus))
                            RowID = RowID & ",MilitaryStatus=:MilitaryStatus"
                        End If

                        ' PayPeriod is bound as the received text, without conversion.
                        If emp.PayPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("PayPeriod", emp.PayPeriod))
                            RowID = RowID & ",PayPeriod=:PayPeriod"
                        End If

                        ' The class reference is another ListID and FullName pair written from
                        ' separate properties, under the same skip-if-empty rule.
                        If emp.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", emp.ClassRef_ListID))
                            RowID = RowID & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If emp.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", emp.ClassRef_FullName))
                            RowID = RowID & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        ' ClearEarnings is only stored as a column. The earnings pass below does
                        ' not consult it when deciding whether to replace earnings.
                        If emp.ClearEarnings <> "" Then
                            .Parameters.Add(New OracleParameter("ClearEarnings", emp.ClearEarnings))
                            RowID = RowID & ",ClearEarnings=:ClearEarnings"
                        End If

                        ' These two similarly named flags come from two different properties and
                        ' go to two different columns. Each is included only when its own property
                        ' is non-empty, and neither one affects the other.
                        If emp.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.Add(New OracleParameter("IsUsingTimeDataToCreatePaychecks", emp.IsUsingTimeDataToCreatePaychecks))
                            RowID = RowID & ",IsUsingTimeDataToCreatePaychecks=:IsUsingTimeDataToCreatePaychecks"
                        End If

                        If emp.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.Add(New OracleParameter("UseTimeDataToCreatePaychecks", emp.UseTimeDataToCreatePaychecks))
                            RowID = RowID & ",UseTimeDataToCreatePaychecks=:UseTimeDataToCreatePaychecks"
                        End If

                        ' Of the seven SH_ fields, six are bound as text, and only
                        ' SH_AccrualStartDate is converted, to a date. An unreadable accrual start
                        ' date therefore stops the row here, while an unreadable hour value is
                        ' passed on to the database as text.
                        If emp.SH_HoursAvailable <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursAvailable", emp.SH_HoursAvailable))
                            RowID = RowID & ",SH_HoursAvailable=:SH_HoursAvailable"
                        End If

                        If emp.SH_AccrualPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("SH_AccrualPeriod", emp.SH_AccrualPeriod))
                            RowID = RowID & ",SH_AccrualPeriod=:SH_AccrualPeriod"
                        End If

                        If emp.SH_HoursAccrued <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursAccrued", emp.SH_HoursAccrued))
                            RowID = RowID & ",SH_HoursAccrued=:SH_HoursAccrued"
                        End If

                        If emp.SH_MaximumHours <> "" Then
                            .Parameters.Add(New OracleParameter("SH_MaximumHours", emp.SH_MaximumHours))
                            RowID = RowID & ",SH_MaximumHours=:SH_MaximumHours"
                        End If

                        If emp.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.Add(New OracleParameter("SH_IsResettingHoursEachNewYear", emp.SH_IsResettingHoursEachNewYear))
                            RowID = RowID & ",SH_IsResettingHoursEachNewYear=:SH_IsResettingHoursEachNewYear"
                        End If

                        If emp.SH_HoursUsed <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursUsed", emp.SH_HoursUsed))
                            RowID = RowID & ",SH_HoursUsed=:SH_HoursUsed"
                        End If

                        If emp.SH_AccrualStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("SH_AccrualStartDate", Convert.ToDateTime(emp.SH_AccrualStartDate)))
                            RowID = RowID & ",SH_AccrualStartDate=:SH_AccrualStartDate"
                        End If

                        ' The VH_ block repeats the SH_ layout column for column and in the same
                        ' order. VH_AccrualStartDate is its only converted field.
                        If emp.VH_HoursAvailable <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursAvailable", emp.VH_HoursAvailable))
                            RowID = RowID & ",VH_HoursAvailable=:VH_HoursAvailable"
                        End If

                        If emp.VH_AccrualPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("VH_AccrualPeriod", emp.VH_AccrualPeriod))
                            RowID = RowID & ",VH_AccrualPeriod=:VH_AccrualPeriod"
                        End If

                        If emp.VH_HoursAccrued <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursAccrued", emp.VH_HoursAccrued))
                            RowID = RowID & ",VH_HoursAccrued=:VH_HoursAccrued"
                        End If

                        If emp.VH_MaximumHours <> "" Then
                            .Parameters.Add(New OracleParameter("VH_MaximumHours", emp.VH_MaximumHours))
                            RowID = RowID & ",VH_MaximumHours=:VH_MaximumHours"
                        End If

                        If emp.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.Add(New OracleParameter("VH_IsResettingHoursEachNewYear", emp.VH_IsResettingHoursEachNewYear))
                            RowID = RowID & ",VH_IsResettingHoursEachNewYear=:VH_IsResettingHoursEachNewYear"
                        End If

                        If emp.VH_HoursUsed <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursUsed", emp.VH_HoursUsed))
                            RowID = RowID & ",VH_HoursUsed=:VH_HoursUsed"
                        End If

                        If emp.VH_AccrualStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("VH_AccrualStartDate", Convert.ToDateTime(emp.VH_AccrualStartDate)))
                            RowID = RowID & ",VH_AccrualStartDate=:VH_AccrualStartDate"
                        End If

                        ' Example: CustomField1 and CustomField3 set, the rest empty. The text
                        ' gains ",CustomField1=:CustomField1,CustomField3=:CustomField3" and the
                        ' parameters gain those two values in that order. CustomField2 and
                        ' CustomField4 to CustomField15 are not touched.
                        If emp.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", emp.CustomField1))
                            RowID = RowID & ",CustomField1=:CustomField1"
                        End If

                        If emp.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", emp.CustomField2))
                            RowID = RowID & ",CustomField2=:CustomField2"
                        End If

                        If emp.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", emp.CustomField3))
                            RowID = RowID & ",CustomField3=:CustomField3"
                        End If

                        If emp.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", emp.CustomField4))
                            RowID = RowID & ",CustomField4=:CustomField4"
                        End If

                        If emp.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", emp.CustomField5))
                            RowID = RowID & ",CustomField5=:CustomField5"
                        End If

                        If emp.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", emp.CustomField6))
                            RowID = RowID & ",CustomField6=:CustomField6"
                        End If

                        If emp.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", emp.CustomField7))
                            RowID = RowID & ",CustomField7=:CustomField7"
                        End If

                        If emp.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", emp.CustomField8))
                            RowID = RowID & ",CustomField8=:CustomField8"
                        End If

                        If emp.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", emp.CustomField9))
                            RowID = RowID & ",CustomField9=:CustomField9"
                        End If

                        If emp.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", emp.CustomField10))
                            RowID = RowID & ",CustomField10=:CustomField10"
                        End If

                        If emp.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", emp.CustomField11))
                            RowID = RowID & ",CustomField11=:CustomField11"
                        End If

                        If emp.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", emp.CustomField12))
                            RowID = RowID & ",CustomField12=:CustomField12"
                        End If

                        If emp.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", emp.CustomField13))
                            RowID = RowID & ",CustomField13=:CustomField13"
                        End If

                        If emp.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", emp.CustomField14))
                            RowID = RowID & ",CustomField14=:CustomField14"
                        End If

                        If emp.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", emp.CustomField15))
                            RowID = RowID & ",CustomField15=:CustomField15"
                        End If


                        ' UserData is written whenever the record carries a non-empty value.
                        ' gSupportUserDataField only decides, in the lookup condition above,
                        ' whether the lookup runs, and it is not consulted here.
                        If emp.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", emp.UserData))
                            RowID = RowID & ",UserData=:UserData"
                        End If

                        If emp.ListID <> "" Then
                            ' ListID is bound last because its placeholder is the last one in the
                            ' text, after every SET clause. Moving this block earlier would, under
                            ' positional binding, pair the ListID value with a SET placeholder and
                            ' shift every value after it.
                            .Parameters.Add(New OracleParameter("ListID", emp.ListID))
                            RowID = RowID & " WHERE ListID=:ListID"
                        End If

                        ' oConnOracle is used as it is, and this method never opens or closes it.
                        ' It therefore has to be open before the call.
                        .Connection = oConnOracle

                        ' CommandType.Text tells the command that CommandText is a plain SQL
                        ' statement rather than the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' CommandText is set only after every parameter is added, from the same
                        ' RowID that collected the clauses. The text and the parameter collection
                        ' therefore describe the same set of fields in the same order.
                        .CommandText = RowID
                    End With

                    ' If ExecuteNonQuery throws, the Dispose and the counter below are skipped.
                    ' Control passes to the Catch, which disposes commandOracle there instead.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' This is counted once ExecuteNonQuery returns without error. The number of
                    ' affected rows is not checked, so an update that matched no row still counts
                    ' here.
                    gRowsUpdated = gRowsUpdated + 1
                Else ' this is an add
                    ' These are emptied for every insert because the variables are shared.
                    ' Example: without the reset, a second inserted employee would start with
                    ' "ListID,Name" left from the first, and its column list would begin with
                    ' those names followed by its own.
                    sqlFields = ""
                    sqlValues = ""
                    ' Fields that are empty are left out of the column list. The new row then
                    ' receives whatever the table supplies for those columns, apart from the
                    ' custom fields handled below.
                    RowID = "INSERT INTO employee ( "

                    ' The insert also gets a fresh command, so nothing bound during the lookup
                    ' carries into it.
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If emp.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", emp.ListID))
                            ' ListID is the first column and the only one written without a
                            ' leading comma. Each later column and placeholder starts with one, so
                            ' ListID has to be present for both lists to start correctly.
                            sqlFields = sqlFields & "ListID"
                            sqlValues = sqlValues & ":ListID"
                        End If

                        ' Unlike the update branch, an empty TimeCreated is simply left out here
                        ' with no self-assignment, because ListID already opens the column list.
                        ' Example: ListID and TimeCreated set gives columns "ListID,TimeCreated"
                        ' and placeholders ":ListID,:TimeCreated".
                        If emp.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(emp.TimeCreated)))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",:TimeCreated"
                        End If

                        If emp.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(emp.TimeModified)))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",:TimeModified"
                        End If

                        If emp.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", emp.EditSequence))
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",:EditSequence"
                        End If

                        ' The insert tests the same employee properties in the same order as the
                        ' update. It differs in starting with ListID and in always adding the
                        ' custom fields. A new field needs a matching block in both branches for
                        ' both paths to store it.
                        If emp.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", emp.Name))
                            sqlFields = sqlFields & ",Name"
                            sqlValues = sqlValues & ",:Name"
                        End If

                        If emp.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", emp.IsActive))
                            sqlFields = sqlFields & ",IsActive"
                            sqlValues = sqlValues & ",:IsActive"
                        End If

                        If emp.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", emp.Salutation))
                            sqlFields = sqlFields & ",Salutation"
                            sqlValues = sqlValues & ",:Salutation"
                        End If

                        If emp.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter("FirstName", emp.FirstName))
                            sqlFields = sqlFields & ",FirstName"
                            sqlValues = sqlValues & ",:FirstName"
                        End If

                        If emp.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", emp.MiddleName))
                            sqlFields = sqlFields & ",MiddleName"
                            sqlValues = sqlValues & ",:MiddleName"
                        End If

                        If emp.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", emp.LastName))
                            sqlFields = sqlFields & ",LastName"
                            sqlValues = sqlValues & ",:LastName"
                        End If

                        If emp.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter("Suffix", emp.Suffix))
                            sqlFields = sqlFields & ",Suffix"
                            sqlValues = sqlValues & ",:Suffix"
                        End If

                        If emp.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", emp.JobTitle))
                            sqlFields = sqlFields & ",JobTitle"
                            sqlValues = sqlValues & ",:JobTitle"
                        End If

                        If emp.SupervisorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SupervisorRef_ListID", emp.SupervisorRef_ListID))
                            sqlFields = sqlFields & ",SupervisorRef_ListID"
                            sqlValues = sqlValues & ",:SupervisorRef_ListID"
                        End If

                        If emp.SupervisorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SupervisorRef_FullName", emp.SupervisorRef_FullName))
                            sqlFields = sqlFields & ",SupervisorRef_FullName"
                            sqlValues = sqlValues & ",:SupervisorRef_FullName"
                        End If

                        If emp.Department <> "" Then
                            .Parameters.Add(New OracleParameter("Department", emp.Department))
                            sqlFields = sqlFields & ",Department"
                            sqlValues = sqlValues & ",:Department"
                        End If

                        If emp.Description <> "" Then
                            .Parameters.Add(New OracleParameter("Description", emp.Description))
                            sqlFields = sqlFields & ",Description"
                            sqlValues = sqlValues & ",:Description"
                        End If

                        ' TargetBonus goes through the same Convert.ToDecimal call as in the
                        ' update branch. Text that fails there fails here too, and the row is not
                        ' inserted.
                        If emp.TargetBonus <> "" Then
                            .Parameters.Add(New OracleParameter("TargetBonus", Convert.ToDecimal(emp.TargetBonus)))
                            sqlFields = sqlFields & ",TargetBonus"
                            sqlValues = sqlValues & ",:TargetBonus"
                        End If

                        If emp.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Addr1", emp.EmployeeAddress_Addr1))
                            sqlFields = sqlFields & ",EmployeeAddress_Addr1"
                            sqlValues = sqlValues & ",:EmployeeAddress_Addr1"
                        End If

                        If emp.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Addr2", emp.EmployeeAddress_Addr2))
                            sqlFields = sqlFields & ",EmployeeAddress_Addr2"
                            sqlValues = sqlValues & ",:EmployeeAddress_Addr2"
                        End If

                        If emp.EmployeeAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_City", emp.EmployeeAddress_City))
                            sqlFields = sqlFields & ",EmployeeAddress_City"
                            sqlValues = sqlValues & ",:EmployeeAddress_City"
                        End If

                        If emp.EmployeeAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_State", emp.EmployeeAddress_State))
                            sqlFields = sqlFields & ",EmployeeAddress_State"
                            sqlValues = sqlValues & ",:EmployeeAddress_State"
                        End If

                        If emp.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_PostalCode", emp.EmployeeAddress_PostalCode))
                            sqlFields = sqlFields & ",EmployeeAddress_PostalCode"
                            sqlValues = sqlValues & ",:EmployeeAddress_PostalCode"
                        End If

                        If emp.EmployeeAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeAddress_Country", emp.EmployeeAddress_Country))
                            sqlFields = sqlFields & ",EmployeeAddress_Country"
                            sqlValues = sqlValues & ",:EmployeeAddress_Country"
                        End If

                        If emp.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter("PrintAs", emp.PrintAs))
                            sqlFields = sqlFields & ",PrintAs"
                            sqlValues = sqlValues & ",:PrintAs"
                        End If

                        If emp.Phone <> "" Then
                            .Parameters.Add(New OracleParameter("Phone", emp.Phone))
                            sqlFields = sqlFields & ",Phone"
                            sqlValues = sqlValues & ",:Phone"
                        End If

                        If emp.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter("Mobile", emp.Mobile))
                            sqlFields = sqlFields & ",Mobile"
                            sqlValues = sqlValues & ",:Mobile"
                        End If

                        If emp.Pager <> "" Then
                            .Parameters.Add(New OracleParameter("Pager", emp.Pager))
                            sqlFields = sqlFields & ",Pager"
                            sqlValues = sqlValues & ",:Pager"
                        End If

                        If emp.PagerPIN <> "" Then
                            .Parameters.Add(New OracleParameter("PagerPIN", emp.PagerPIN))
                            sqlFields = sqlFields & ",PagerPIN"
                            sqlValues = sqlValues & ",:PagerPIN"
                        End If

                        If emp.AltPhone <> "" Then
                            .Parameters.Add(New OracleParameter("AltPhone", emp.AltPhone))
                            sqlFields = sqlFields & ",AltPhone"
                            sqlValues = sqlValues & ",:AltPhone"
                        End If

                        If emp.Fax <> "" Then
                            .Parameters.Add(New OracleParameter("Fax", emp.Fax))
                            sqlFields = sqlFields & ",Fax"
                            sqlValues = sqlValues & ",:Fax"
                        End If

                        If emp.SSN <> "" Then
                            .Parameters.Add(New OracleParameter("SSN", emp.SSN))
                            sqlFields = sqlFields & ",SSN"
                            sqlValues = sqlValues & ",:SSN"
                        End If

                        If emp.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", emp.Email))
                            sqlFields = sqlFields & ",Email"
                            sqlValues = sqlValues & ",:Email"
                        End If

                        If emp.EmployeeType <> "" Then
                            .Parameters.Add(New OracleParameter("EmployeeType", emp.EmployeeType))
                            sqlFields = sqlFields & ",EmployeeType"
                            sqlValues = sqlValues & ",:EmployeeType"
                        End If

                        If emp.Gender <> "" Then
                            .Parameters.Add(New OracleParameter("Gender", emp.Gender))
                            sqlFields = sqlFields & ",Gender"
                            sqlValues = sqlValues & ",:Gender"
                        End If

                        ' In this branch the column and placeholder lists are joined into RowID
                        ' only once every field has been added. A date that fails to convert here
                        ' therefore leaves RowID as just "INSERT INTO employee ( ", and that
                        ' prefix is all the Catch logs for this record.
                        If emp.HiredDate <> "" Then
                            .Parameters.Add(New OracleParameter("HiredDate", Convert.ToDateTime(emp.HiredDate)))
                            sqlFields = sqlFields & ",HiredDate"
                            sqlValues = sqlValues & ",:HiredDate"
                        End If

                        If emp.ReleasedDate <> "" Then
                            .Parameters.Add(New OracleParameter("ReleasedDate", Convert.ToDateTime(emp.ReleasedDate)))
                            sqlFields = sqlFields & ",ReleasedDate"
                            sqlValues = sqlValues & ",:ReleasedDate"
                        End If

                        If emp.BirthDate <> "" Then
                            .Parameters.Add(New OracleParameter("BirthDate", Convert.ToDateTime(emp.BirthDate)))
                            sqlFields = sqlFields & ",BirthDate"
                            sqlValues = sqlValues & ",:BirthDate"
                        End If

                        If emp.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AccountNumber", emp.AccountNumber))
                            sqlFields = sqlFields & ",AccountNumber"
                            sqlValues = sqlValues & ",:AccountNumber"
                        End If

                        If emp.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", emp.Notes))
                            sqlFields = sqlFields & ",Notes"
                            sqlValues = sqlValues & ",:Notes"
                        End If

                        If emp.BillingRateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_ListID", emp.BillingRateRef_ListID))
                            sqlFields = sqlFields & ",BillingRateRef_ListID"
                            sqlValues = sqlValues & ",:BillingRateRef_ListID"
                        End If

                        If emp.BillingRateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_FullName", emp.BillingRateRef_FullName))
                            sqlFields = sqlFields & ",BillingRateRef_FullName"
                            sqlValues = sqlValues & ",:BillingRateRef_FullName"
                        End If

                        ' The six emergency contact columns follow the same skip-if-empty rule in
                        ' the insert. A new row gets only the contact parts that are present, and
                        ' the rest take the table's defaults.
                        If emp.EmergContactPrimaryName <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryName", emp.EmergContactPrimaryName))
                            sqlFields = sqlFields & ",EmergContactPrimaryName"
                            sqlValues = sqlValues & ",:EmergContactPrimaryName"

                        End If
                        If emp.EmergContactPrimaryValue <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryValue", emp.EmergContactPrimaryValue))
                            sqlFields = sqlFields & ",EmergContactPrimaryValue"
                            sqlValues = sqlValues & ",:EmergContactPrimaryValue"

                        End If
                        If emp.EmergContactPrimaryRelation <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactPrimaryRelation", emp.EmergContactPrimaryRelation))
                            sqlFields = sqlFields & ",EmergContactPrimaryRelation"
                            sqlValues = sqlValues & ",:EmergContactPrimaryRelation"

                        End If
                        If emp.EmergContactSecondaryName <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryName", emp.EmergContactSecondaryName))
                            sqlFields = sqlFields & ",EmergContactSecondaryName"
                            sqlValues = sqlValues & ",:EmergContactSecondaryName"

                        End If

                        If emp.EmergContactSecondaryValue <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryValue", emp.EmergContactSecondaryValue))
                            sqlFields = sqlFields & ",EmergContactSecondaryValue"
                            sqlValues = sqlValues & ",:EmergContactSecondaryValue"

                        End If

                        If emp.EmergContactSecondaryRelation <> "" Then
                            .Parameters.Add(New OracleParameter("EmergContactSecondaryRelation", emp.EmergContactSecondaryRelation))
                            sqlFields = sqlFields & ",EmergContactSecondaryRelation"
                            sqlValues = sqlValues & ",:EmergContactSecondaryRelation"

                        End If

                        If emp.PartOrFullTime <> "" Then
                            .Parameters.Add(New OracleParameter("PartOrFullTime", emp.PartOrFullTime))
                            sqlFields = sqlFields & ",PartOrFullTime"
                            sqlValues = sqlValues & ",:PartOrFullTime"
                        End If

                        If emp.Exempt <> "" Then
                            .Parameters.Add(New OracleParameter("Exempt", emp.Exempt))
                            sqlFields = sqlFields & ",Exempt"
                            sqlValues = sqlValues & ",:Exempt"
                        End If

                        If emp.KeyEmployee <> "" Then
                            .Parameters.Add(New OracleParameter("KeyEmployee", emp.KeyEmployee))
                            sqlFields = sqlFields & ",KeyEmployee"
                            sqlValues = sqlValues & ",:KeyEmployee"
                        End If

                        If emp.OriginalHireDate <> "" Then
                            .Parameters.Add(New OracleParameter("OriginalHireDate", Convert.ToDateTime(emp.OriginalHireDate)))
                            sqlFields = sqlFields & ",OriginalHireDate"
                            sqlValues = sqlValues & ",:OriginalHireDate"
                        End If

                        If emp.AdjustedServiceDate <> "" Then
                            .Parameters.Add(New OracleParameter("AdjustedServiceDate", Convert.ToDateTime(emp.AdjustedServiceDate)))
                            sqlFields = sqlFields & ",AdjustedServiceDate"
                            sqlValues = sqlValues & ",:AdjustedServiceDate"
                        End If

                        If emp.USCitizen <> "" Then
                            .Parameters.Add(New OracleParameter("USCitizen", emp.USCitizen))
                            sqlFields = sqlFields & ",USCitizen"
                            sqlValues = sqlValues & ",:USCitizen"
                        End If

                        If emp.Ethnicity <> "" Then
                            .Parameters.Add(New OracleParameter("Ethnicity", emp.Ethnicity))
                            sqlFields = sqlFields & ",Ethnicity"
                            sqlValues = sqlValues & ",:Ethnicity"
                        End If

                        If emp.Disabled <> "" Then
                            .Parameters.Add(New OracleParameter("Disabled", emp.Disabled))
                            sqlFields = sqlFields & ",Disabled"
                            sqlValues = sqlValues & ",:Disabled"
                        End If

                        If emp.DisabilityDesc <> "" Then
                            .Parameters.Add(New OracleParameter("DisabilityDesc", emp.DisabilityDesc))
                            sqlFields = sqlFields & ",DisabilityDesc"
                            sqlValues = sqlValues & ",:DisabilityDesc"
                        End If

                        If emp.OnFile <> "" Then
                            .Parameters.Add(New OracleParameter("OnFile", emp.OnFile))
                            sqlFields = sqlFields & ",OnFile"
                            sqlValues = sqlValues & ",:OnFile"
                        End If

                        If emp.WorkAuthExpireDate <> "" Then
                            .Parameters.Add(New OracleParameter("WorkAuthExpireDate", Convert.ToDateTime(emp.WorkAuthExpireDate)))
                            sqlFields = sqlFields & ",WorkAuthExpireDate"
                            sqlValues = sqlValues & ",:WorkAuthExpireDate"
                        End If

                        If emp.USVeteran <> "" Then
                            .Parameters.Add(New OracleParameter("USVeteran", emp.USVeteran))
                            sqlFields = sqlFields & ",USVeteran"
                            sqlValues = sqlValues & ",:USVeteran"
                        End If

                        If emp.MilitaryStatus <> "" Then
                            .Parameters.Add(New OracleParameter("MilitaryStatus", emp.MilitaryStatus))
                            sqlFields = sqlFields & ",MilitaryStatus"
                            sqlValues = sqlValues & ",:MilitaryStatus"
                        End If

                        If emp.PayPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("PayPeriod", emp.PayPeriod))
                            sqlFields = sqlFields & ",PayPeriod"
                            sqlValues = sqlValues & ",:PayPeriod"
                        End If

                        If emp.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", emp.ClassRef_ListID))
                            sqlFields = sqlFields & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",:ClassRef_ListID"
                        End If

                        If emp.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", emp.ClassRef_FullName))
                            sqlFields = sqlFields & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",:ClassRef_FullName"
                        End If

                        If emp.ClearEarnings <> "" Then
                            .Parameters.Add(New OracleParameter("ClearEarnings", emp.ClearEarnings))
                            sqlFields = sqlFields & ",ClearEarnings"
                            sqlValues = sqlValues & ",:ClearEarnings"
                        End If

                        If emp.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.Add(New OracleParameter("IsUsingTimeDataToCreatePaychecks", emp.IsUsingTimeDataToCreatePaychecks))
                            sqlFields = sqlFields & ",IsUsingTimeDataToCreatePaychecks"
                            sqlValues = sqlValues & ",:IsUsingTimeDataToCreatePaychecks"
                        End If

                        If emp.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.Add(New OracleParameter("UseTimeDataToCreatePaychecks", emp.UseTimeDataToCreatePaychecks))
                            sqlFields = sqlFields & ",UseTimeDataToCreatePaychecks"
                            sqlValues = sqlValues & ",:UseTimeDataToCreatePaychecks"
                        End If

                        ' The SH_ and VH_ blocks appear here in the same order as in the update.
                        ' SH_AccrualStartDate and VH_AccrualStartDate are the only ones converted
                        ' before binding.
                        If emp.SH_HoursAvailable <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursAvailable", emp.SH_HoursAvailable))
                            sqlFields = sqlFields & ",SH_HoursAvailable"
                            sqlValues = sqlValues & ",:SH_HoursAvailable"
                        End If

                        If emp.SH_AccrualPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("SH_AccrualPeriod", emp.SH_AccrualPeriod))
                            sqlFields = sqlFields & ",SH_AccrualPeriod"
                            sqlValues = sqlValues & ",:SH_AccrualPeriod"
                        End If

                        If emp.SH_HoursAccrued <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursAccrued", emp.SH_HoursAccrued))
                            sqlFields = sqlFields & ",SH_HoursAccrued"
                            sqlValues = sqlValues & ",:SH_HoursAccrued"
                        End If

                        If emp.SH_MaximumHours <> "" Then
                            .Parameters.Add(New OracleParameter("SH_MaximumHours", emp.SH_MaximumHours))
                            sqlFields = sqlFields & ",SH_MaximumHours"
                            sqlValues = sqlValues & ",:SH_MaximumHours"
                        End If

                        If emp.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.Add(New OracleParameter("SH_IsResettingHoursEachNewYear", emp.SH_IsResettingHoursEachNewYear))
                            sqlFields = sqlFields & ",SH_IsResettingHoursEachNewYear"
                            sqlValues = sqlValues & ",:SH_IsResettingHoursEachNewYear"
                        End If

                        If emp.SH_HoursUsed <> "" Then
                            .Parameters.Add(New OracleParameter("SH_HoursUsed", emp.SH_HoursUsed))
                            sqlFields = sqlFields & ",SH_HoursUsed"
                            sqlValues = sqlValues & ",:SH_HoursUsed"
                        End If

                        If emp.SH_AccrualStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("SH_AccrualStartDate", Convert.ToDateTime(emp.SH_AccrualStartDate)))
                            sqlFields = sqlFields & ",SH_AccrualStartDate"
                            sqlValues = sqlValues & ",:SH_AccrualStartDate"
                        End If

                        If emp.VH_HoursAvailable <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursAvailable", emp.VH_HoursAvailable))
                            sqlFields = sqlFields & ",VH_HoursAvailable"
                            sqlValues = sqlValues & ",:VH_HoursAvailable"
                        End If

                        If emp.VH_AccrualPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("VH_AccrualPeriod", emp.VH_AccrualPeriod))
                            sqlFields = sqlFields & ",VH_AccrualPeriod"
                            sqlValues = sqlValues & ",:VH_AccrualPeriod"
                        End If

                        If emp.VH_HoursAccrued <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursAccrued", emp.VH_HoursAccrued))
                            sqlFields = sqlFields & ",VH_HoursAccrued"
                            sqlValues = sqlValues & ",:VH_HoursAccrued"
                        End If

                        If emp.VH_MaximumHours <> "" Then
                            .Parameters.Add(New OracleParameter("VH_MaximumHours", emp.VH_MaximumHours))
                            sqlFields = sqlFields & ",VH_MaximumHours"
                            sqlValues = sqlValues & ",:VH_MaximumHours"
                        End If

                        If emp.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.Add(New OracleParameter("VH_IsResettingHoursEachNewYear", emp.VH_IsResettingHoursEachNewYear))
                            sqlFields = sqlFields & ",VH_IsResettingHoursEachNewYear"
                            sqlValues = sqlValues & ",:VH_IsResettingHoursEachNewYear"
                        End If

                        If emp.VH_HoursUsed <> "" Then
                            .Parameters.Add(New OracleParameter("VH_HoursUsed", emp.VH_HoursUsed))
                            sqlFields = sqlFields & ",VH_HoursUsed"
                            sqlValues = sqlValues & ",:VH_HoursUsed"
                        End If

                        If emp.VH_AccrualStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("VH_AccrualStartDate", Convert.ToDateTime(emp.VH_AccrualStartDate)))
                            sqlFields = sqlFields & ",VH_AccrualStartDate"
                            sqlValues = sqlValues & ",:VH_AccrualStartDate"
                        End If

                        If emp.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", emp.CustomField1))
                        Else
                            ' Unlike the other columns, the fifteen custom fields are always part
                            ' of the insert. An empty one is bound as Convert.DBNull, so the
                            ' column receives a database NULL rather than being left out. In the
                            ' update branch an empty custom field is omitted, and the stored value
                            ' stays.
                            .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                        End If
                        ' The column and placeholder are appended outside the If, so they are
                        ' present whether the value or DBNull was bound. This keeps the three
                        ' lists the same length.
                        sqlFields = sqlFields & ",CustomField1"
                        sqlValues = sqlValues & ",:CustomField1"


                        ' CustomField2 through CustomField15 each repeat the CustomField1 pattern:
                        ' a value or DBNull is bound, and the column and placeholder are appended
                        ' in every case. Fifteen custom parameters therefore reach every insert,
                        ' whatever the record holds.
                        If emp.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", emp.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField2"
                        sqlValues = sqlValues & ",:CustomField2"


                        If emp.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", emp.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField3"
                        sqlValues = sqlValues & ",:CustomField3"


                        If emp.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", emp.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField4"
                        sqlValues = sqlValues & ",:CustomField4"


                        If emp.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", emp.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField5"
                        sqlValues = sqlValues & ",:CustomField5"


                        If emp.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", emp.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField6"
                        sqlValues = sqlValues & ",:CustomField6"


                        If emp.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", emp.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField7"
                        sqlValues = sqlValues & ",:CustomField7"


                        If emp.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", emp.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField8"
                        sqlValues = sqlValues & ",:CustomField8"


                        If emp.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", emp.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField9"
                        sqlValues = sqlValues & ",:CustomField9"


                        If emp.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", emp.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField10"
                        sqlValues = sqlValues & ",:CustomField10"


                        If emp.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", emp.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField11"
                        sqlValues = sqlValues & ",:CustomField11"


                        If emp.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", emp.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField12"
                        sqlValues = sqlValues & ",:CustomField12"


                        If emp.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", emp.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField13"
                        sqlValues = sqlValues & ",:CustomField13"


                        If emp.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", emp.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField14"
                        sqlValues = sqlValues & ",:CustomField14"


                        If emp.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", emp.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                        End If
                        sqlFields = sqlFields & ",CustomField15"
                        sqlValues = sqlValues & ",:CustomField15"


                        ' UserData is included only when non-empty, unlike the custom fields
                        ' above. An empty value leaves the column to the table's default.
                        If emp.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", emp.UserData))
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",:UserData"
                        End If

                        ' Example: a record with only ListID and Name set yields "INSERT INTO
                        ' employee ( ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' :ListID,:Name,:CustomField1,...,:CustomField15 )", with the fifteen
                        ' custom parameters bound to DBNull. The column list, the placeholder list
                        ' and the parameter collection all grow in the same order.
                        RowID = RowID & sqlFields & " ) VALUES ( " & sqlValues & " )"
                        ' The insert runs on the same oConnOracle as the lookup and the update. As
                        ' there, the connection is neither opened nor closed in this method.
                        .Connection = oConnOracle

                        .CommandType = CommandType.Text
                        .CommandText = RowID
                    End With

                    ' A throw here, for example when the table rejects a value, skips gRowsAdded
                    ' and the RecordEvent below and goes to the Catch.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' gRowsAdded grows by one for each insert statement that returned without
                    ' error.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress is the sum of rows added and rows updated. A record that fails does not
                ' advance it, and this event is not raised for that record.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These lines are reached only after the employee's row was written. The totals
                ' therefore leave out the children of failed employees, even though the passes
                ' below still visit every employee in the list.
                additionalContactCount = additionalContactCount + emp.additionalContactList.Count
                AdditionalNotesCount = AdditionalNotesCount + emp.AdditionalNotesRetList.Count
                earningsCount = earningsCount + emp.earningsList.Count
            Catch ex As Exception
                ' commandOracle is a shared field, so here it is whichever command was assigned
                ' last. That may be this record's lookup, its write command still being built, or
                ' an earlier command already disposed if the failure came from an event handler or
                ' a child list after ExecuteNonQuery. The IsNot Nothing check only covers the case
                ' where no command was ever assigned.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' Each employee has its own Try, so a failed lookup, conversion or statement is
                ' logged and the loop continues with the next employee. The logged text contains
                ' placeholders such as :SSN, not the bound values.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & emp.ListID & ". " & RowID & " " & ex.Message, gMyName, False)
                ' NewError is given TableNameQB, the same exception message as the log entry and
                ' an empty last argument. It is called once for each employee that fails.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next


        ' Child rows are written only after every employee row has been attempted. They go in
        ' three separate passes over the whole list: contacts, then notes, then earnings. A pass
        ' writes an employee's children even if that employee's own row failed above.
        If gSupportSubTablesPopulate Then
            ' additional contact
            For Each emp In _employeeList
                ' An employee with no contacts only has the contact rows already stored for it
                ' removed, in the Else branch below.
                If emp.additionalContactList.Count > 0 Then
                    ' Each employee has its own Try in this pass. A failure ends only that
                    ' employee's contacts, and the pass goes on to the next employee.
                    Try
                        ' This is checked once per employee in each pass. Cancelling here keeps
                        ' the child rows already written for earlier employees and skips the
                        ' remaining passes.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Cancellation is checked before this employee's delete and before its
                            ' ChildTableEvent. The last table event a listener saw is therefore
                            ' the "" that closed the previous employee, followed by CancelEvent.
                            Exit Sub
                        End If
                        ' This runs before any insert, so the rows written below take the place of
                        ' this employee's earlier contact rows instead of being added beside them.
                        ' It is keyed on emp.ListID.
                        DeleteChildRecordFromDB("additionalcontactret", emp.ListID)
                        ' This names the child table being written. It is cleared with "" once an
                        ' employee's rows are all inserted.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        ' The table event and this status are raised per employee that has
                        ' contacts, not once per pass. An employee with no contacts raises
                        ' neither.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' childCount restarts at zero for each employee, so the first argument of
                        ' ChildRecordEvent is a position within this employee's list only.
                        Dim childCount As Long = 0

                        ' Contacts are inserted in list order, one statement each, and each
                        ' statement runs before the next is built.
                        For Each contact In emp.additionalContactList
                            ' childCount is incremented before the event, so the first contact is
                            ' reported as 1, not 0.
                            childCount = childCount + 1
                            ' The second argument is the running contact total gathered in the
                            ' first loop.
                            RaiseEvent ChildRecordEvent(childCount, additionalContactCount)
                            ' Both lists are emptied for every contact. The same variables were
                            ' last filled by the previous contact or, for the first contact, by an
                            ' employee insert in the first loop.
                            sqlFields = ""
                            sqlValues = ""
                            RowID = "INSERT INTO additionalcontactret ( "

                            ' Each child row gets its own new command, disposed after it runs. No
                            ' parameters or text carry over from the previous row.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()

                                If contact.ContactName <> "" Then
                                    .Parameters.Add(New OracleParameter("ContactName", contact.ContactName))
                                    ' This is the first column and the only one without a leading
                                    ' comma, the same rule as ListID in the employee insert.
                                    ' ContactName therefore has to be present for the column and
                                    ' placeholder lists to start correctly.
                                    sqlFields = sqlFields & "ContactName"
                                    sqlValues = sqlValues & ":ContactName"
                                End If
                                ' ContactValue is optional. Without it the row is inserted with
                                ' its name and keys but no value column.
                                If contact.ContactValue <> "" Then
                                    .Parameters.Add(New OracleParameter("ContactValue", contact.ContactValue))
                                    sqlFields = sqlFields & ",ContactValue"
                                    sqlValues = sqlValues & ",:ContactValue"
                                End If
                                ' The parent key written here comes from the contact itself, while
                                ' the removal above uses emp.ListID. The two must carry the same
                                ' value for the replacement to line up. A contact with an empty
                                ' PARENT_IDKEY is inserted without one.
                                If contact.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", contact.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the insert. Any other
                                ' value is bound as text through ToString, and the database
                                ' converts it.
                                If contact.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is not -1, so "0" is bound and SeqNum
                                    ' appears in both lists. SeqNum -1 leaves out the parameter,
                                    ' the column and the placeholder together.
                                    .Parameters.Add(New OracleParameter("SeqNum", contact.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If

                                ' Example: a contact with all four fields set gives "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :ContactName,:ContactValue,:PARENT_IDKEY,:SeqNum )" with four
                                ' parameters bound in that order.
                                RowID = RowID & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                ' Child rows use the same connection as the employee rows, which
                                ' again is used as it stands.
                                .Connection = oConnOracle

                                .CommandType = CommandType.Text
                                .CommandText = RowID
                            End With

                            ' A throw here goes straight to the Catch. The delete above has
                            ' already run, so this employee keeps only the contacts inserted
                            ' before the failing one.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        ' This is raised only after all of this employee's contacts were inserted.
                        ' If one insert throws, the Catch logs it, the remaining contacts of this
                        ' employee are not written, and this event is skipped.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' RowID holds the last statement text built. That is the failing insert
                        ' when an insert throws. If the failure comes before the first insert,
                        ' RowID still holds text left over from an earlier statement.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & emp.ListID & ". " & RowID & " " & ex.Message, gMyName, False)
                        ' NewError gets the same message as the log entry, once per employee whose
                        ' contact pass failed.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' This delete runs outside any Try and without a cancellation check. An
                    ' exception that escapes DeleteChildRecordFromDB here is not caught by this
                    ' method; it ends the method and skips the later employees and passes.
                    DeleteChildRecordFromDB("additionalcontactret", emp.ListID)
                End If
            Next


            ' additional notes
            For Each emp In _employeeList
                ' Employees without notes only have the note rows already stored for them
                ' removed, in the Else branch below.
                If emp.AdditionalNotesRetList.Count > 0 Then
                    ' The notes pass has the same structure as the contact pass: one Try per
                    ' employee, a cancellation check, a delete, then one insert per note in list
                    ' order.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the earnings pass. Notes already written for
                            ' earlier employees stay.
                            Exit Sub
                        End If
                        ' Note rows are removed before the inserts for the same reason as the
                        ' contacts: the list below replaces, rather than extends, what is stored
                        ' for emp.ListID.
                        DeleteChildRecordFromDB("additionalnotesret", emp.ListID)
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        ' The status is raised per employee that has notes, together with the
                        ' table event just above it.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        ' The counter restarts for each employee, so ChildRecordEvent reports a
                        ' position within this employee's notes.
                        Dim childCount As Long = 0

                        For Each note In emp.AdditionalNotesRetList
                            childCount = childCount + 1
                            ' AdditionalNotesCount is the note total gathered in the first loop,
                            ' passed unchanged for every note.
                            RaiseEvent ChildRecordEvent(childCount, AdditionalNotesCount)

                            sqlFields = ""
                            sqlValues = ""
                            ' RowID gets fresh text for each note, so the previous note's
                            ' statement is replaced rather than extended.
                            RowID = "INSERT INTO additionalnotesret ( "

                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()

                                If note.NoteID <> "" Then
                                    .Parameters.Add(New OracleParameter("NoteID", note.NoteID))
                                    ' NoteID is the first column and carries no leading comma. The
                                    ' lists only start correctly when NoteID is present.
                                    sqlFields = sqlFields & "NoteID"
                                    sqlValues = sqlValues & ":NoteID"
                                End If
                                If note.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture. Text it cannot
                                    ' read throws, and the remaining notes of this employee are
                                    ' then not written.
                                    .Parameters.Add(New OracleParameter("DateNote", Convert.ToDateTime(note.DateNote)))
                                    sqlFields = sqlFields & ",DateNote"
                                    sqlValues = sqlValues & ",:DateNote"
                                End If
                                ' Notes here is the note text of one note row in
                                ' additionalnotesret. It is a different column from the employee
                                ' table's Notes.
                                If note.Notes <> "" Then
                                    .Parameters.Add(New OracleParameter("Notes", note.Notes))
                                    sqlFields = sqlFields & ",Notes"
                                    sqlValues = sqlValues & ",:Notes"
                                End If
                                If note.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", note.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' As with contacts, -1 keeps SeqNum out of the insert, and other
                                ' values are bound as text.
                                If note.SeqNum <> -1 Then
                                    ' SeqNum is compared with -1 as a number and bound as text, so
                                    ' a SeqNum of 7 is bound as "7".
                                    .Parameters.Add(New OracleParameter("SeqNum", note.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If

                                ' Example: NoteID and Notes set, DateNote and PARENT_IDKEY empty,
                                ' SeqNum -1 gives "INSERT INTO additionalnotesret ( NoteID,Notes )
                                ' VALUES ( :NoteID,:Notes )" with two parameters.
                                RowID = RowID & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle

                                .CommandType = CommandType.Text
                                .CommandText = RowID
                            End With

                            ' A failure here goes to the Catch. Notes inserted earlier for this
                            ' employee remain, and its later notes are not written.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        ' This is reached only when every note of this employee was inserted. It
                        ' clears the table name reported to listeners.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The logged RowID is the failing note's statement when an insert throws.
                        ' If the delete or a date conversion throws first, it is earlier text.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & emp.ListID & ". " & RowID & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' As in the contact pass, this delete sits outside any Try, so an exception
                    ' that escapes it leaves the method.
                    DeleteChildRecordFromDB("additionalnotesret", emp.ListID)
                End If
            Next

            ' earnings
            For Each emp In _employeeList
                ' Earnings are replaced only for employees that bring at least one earning. Stored
                ' earnings of an employee with an empty list stay untouched.
                If emp.earningsList.Count > 0 Then
                    ' Each employee with earnings gets its own Try, so one employee's failure does
                    ' not stop the others.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' This is the last pass, so leaving here ends the method with all
                            ' earlier child rows already written.
                            Exit Sub
                        End If
                        ' The removal is keyed on emp.ListID and runs before any insert. If an
                        ' insert below fails, the rows inserted before it remain.
                        DeleteChildRecordFromDB("earningsret", emp.ListID)
                        ' Listeners receive "Earnings", not the table name earningsret that the
                        ' statements use.
                        RaiseEvent ChildTableEvent("Earnings")
                        RaiseEvent StatusEvent("Sending to database: Earnings")
                        ' childCount restarts per employee, as in the other passes.
                        Dim childCount As Long = 0

                        For Each earning In emp.earningsList
                            childCount = childCount + 1
                            ' earningsCount is the earnings total gathered in the first loop.
                            RaiseEvent ChildRecordEvent(childCount, earningsCount)

                            sqlFields = ""
                            sqlValues = ""
                            ' Each earning starts its own statement text, and sqlFields and
                            ' sqlValues were emptied just above.
                            RowID = "INSERT INTO earningsret ( "

                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()

                                If earning.PayrollItemWageRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("PayrollItemWageRef_ListID", earning.PayrollItemWageRef_ListID))
                                    ' PayrollItemWageRef_ListID is the first column and carries no
                                    ' leading comma. It has to be present for the lists to start
                                    ' correctly.
                                    sqlFields = sqlFields & "PayrollItemWageRef_ListID"
                                    sqlValues = sqlValues & ":PayrollItemWageRef_ListID"
                                End If

                                ' The wage item's FullName is written independently of its ListID,
                                ' which opens the lists.
                                If earning.PayrollItemWageRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("PayrollItemWageRef_FullName", earning.PayrollItemWageRef_FullName))
                                    sqlFields = sqlFields & ",PayrollItemWageRef_FullName"
                                    sqlValues = sqlValues & ",:PayrollItemWageRef_FullName"
                                End If

                                If earning.Rate <> "" Then
                                    ' Rate and RatePercent are parsed as decimals with the current
                                    ' culture. A value that cannot be read throws and ends this
                                    ' employee's earnings pass at that row.
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(earning.Rate)))
                                    sqlFields = sqlFields & ",Rate"
                                    sqlValues = sqlValues & ",:Rate"
                                End If

                                If earning.RatePercent <> "" Then
                                    ' Rate and RatePercent are tested separately, so a row may
                                    ' carry either, both or neither. Example: Rate "25" with
                                    ' RatePercent empty binds one decimal parameter, 25, and adds
                                    ' only the Rate column.
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(earning.RatePercent)))
                                    sqlFields = sqlFields & ",RatePercent"
                                    sqlValues = sqlValues & ",:RatePercent"
                                End If

                                ' The parent key comes from the earning itself, while the delete
                                ' above uses emp.ListID.
                                If earning.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", earning.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' As in the other child tables, -1 leaves SeqNum out, and other
                                ' values are bound as text.
                                If earning.SeqNum <> -1 Then
                                    ' As in the other passes, a SeqNum of 3 is bound as "3", and
                                    ' -1 is left out.
                                    .Parameters.Add(New OracleParameter("SeqNum", earning.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If

                                ' Example: wage ListID, Rate and PARENT_IDKEY set, SeqNum 0 gives
                                ' "INSERT INTO earningsret (
                                ' PayrollItemWageRef_ListID,Rate,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :PayrollItemWageRef_ListID,:Rate,:PARENT_IDKEY,:SeqNum )".
                                RowID = RowID & sqlFields & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle

                                .CommandType = CommandType.Text
                                .CommandText = RowID
                            End With

                            ' A failure here skips this employee's remaining earnings and the
                            ' closing ChildTableEvent below.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                        ' This closes the table name for this employee only after every earning
                        ' was inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log line has the same form as in the other passes: the employee's
                        ' ListID, the last RowID built and the exception message.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & emp.ListID & ". " & RowID & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next

        End If

    End Sub

#End Region

End Class
