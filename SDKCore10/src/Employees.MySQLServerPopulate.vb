Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client


Partial Public Class Employees

#Region "Public Methods"

#End Region 'Public Methods

#Region "Private Methods"

#Region "Database Populate Methods"

    ''' <summary>
    ''' Writes each employee in _employeeList to the MySQL employee table. A row whose ListID
    ''' matches is updated, and otherwise a new row is inserted. When gSupportSubTablesPopulate is
    ''' set, it then writes each employee's rows in additionalcontactret, additionalnotesret and
    ''' earningsret. Every statement runs on the shared oConnMySQL connection through the
    ''' commandMySQL field, which is replaced for each statement. A failing employee or child set is
    ''' logged, reported through NewError, and skipped. Only a cancel request ends the method early.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _employeeList As List(Of Employee))
        ' Holds only the text of the existence check. The UPDATE and INSERT statements are built
        ' in sqlExec instead, so sql holds the same SELECT text on every pass through the employee
        ' loop.
        Dim sql As String = ""
        ' sqlExec is shared by the employee loop and all three child passes. Nothing clears it
        ' between passes, so each Catch in this method logs whichever statement was built most
        ' recently, which can belong to a different record than the ListID in the message.
        Dim sqlExec As String = ""
        ' Collects the comma-separated column names of one INSERT. It is emptied before each
        ' employee INSERT and before each child INSERT, so no names carry over from the previous
        ' statement.
        Dim sqlColumn As String = ""
        ' Collects the @ placeholders that match sqlColumn. It is emptied at the same points, so
        ' within one statement the two strings always grow together, one name and one placeholder
        ' at a time.
        Dim sqlParameter As String = ""
        ' Declared as Object because it takes ExecuteScalar's result directly, so the later "> 0"
        ' test is resolved at run time. It is assigned only where the existence check runs.
        Dim Itemcount As Object = 0
        ' These three totals are summed over the whole list during the first pass. The child-table
        ' passes then use them as the total figure for ChildRecordEvent.
        Dim additionalContactCount As Long = 0
        ' Built the same way as the contact total, from each written employee's
        ' AdditionalNotesRetList.Count. The notes pass passes it as the total argument of
        ' ChildRecordEvent.
        Dim additionalNoteRetCount As Long = 0
        ' Summed from earningsList for each employee whose own row was written. The earnings pass
        ' uses it as the ChildRecordEvent total, the same way the other two totals are used.
        Dim earningCount As Long = 0

        ' Each employee has its own Try, so an error in one record is logged and the next record
        ' is still written.
        For Each _emp As Employee In _employeeList
            ' The Try covers the cancel check, the existence check, the UPDATE or INSERT, the
            ' RecordEvent and the three child totals. A throw at any of these points skips every
            ' later step for this employee, including adding its children to the totals.
            Try
                'Check for Cancel button during Populating database.
                If gCancel = True Then
                    ' Cancel is checked once per employee, before any work on it. Leaving here
                    ' skips the remaining employees and every child table. Rows already sent stay
                    ' in the database, because this method does not undo them.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counted before any statement runs, so gRecordSent includes employees whose write
                ' later fails. gRowsAdded and gRowsUpdated count only successes.
                gRecordSent = gRecordSent + 1

                ' Cleared first so that a failing existence check does not log the previous
                ' employee's statement in the Catch below.
                sqlExec = ""
                ' Check if recrod exist
                RaiseEvent StatusEvent("Sending to database: Employee")
                ' The existence check runs only when user data fields are supported, gAppendData
                ' is empty, or the table already held records. Otherwise no SELECT is sent and the
                ' branch below follows whatever Itemcount already holds, which is 0 until a check
                ' has run.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' ListID is the match key for both this check and the UPDATE below. It is
                    ' passed as a parameter, not joined into the SQL text.
                    sql = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
                    ' A new MySqlCommand is bound to oConnMySQL for each check. This method never
                    ' opens or closes that connection, so it has to be open before
                    ' MySQLServerPopulate is called. Otherwise ExecuteScalar throws and every
                    ' employee ends up in the Catch.
                    commandMySQL = New MySqlCommand(sql, oConnMySQL)
                    ' The name given here has to match the @ListID placeholder in the SELECT text
                    ' exactly. If it does not, the provider cannot bind the value and the command
                    ' throws before any row is read.
                    commandMySQL.Parameters.AddWithValue("@ListID", _emp.ListID)
                    ' MySQL returns COUNT(*) as a BIGINT, so this is 0 when no row matches. Any
                    ' count above 0 takes the UPDATE path, and that UPDATE changes every row
                    ' sharing the ListID.
                    Itemcount = commandMySQL.ExecuteScalar
                End If
                ' Itemcount is not reset between employees. When the check is skipped for this
                ' employee, the branch follows the count left by the last check that did run, for
                ' whichever employee that was. For example, a count of 1 left by the previous
                ' employee sends this one down the UPDATE path.
                If Itemcount > 0 Then
                    ' The SET list is built piece by piece. TimeCreated is appended with no
                    ' leading comma and every later assignment starts with one, so the order of
                    ' these blocks matters. With all fields present the text begins "UPDATE
                    ' employee Set
                    ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,EditSequence=@EditSequence,...".
                    sqlExec = "UPDATE employee Set "
                    ' This command is created with no connection and no text. Both are attached
                    ' only at the end of the With block, once sqlExec holds the whole UPDATE
                    ' statement.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' From here to the WHERE clause, each parameter added must have a
                        ' placeholder with the same name somewhere in sqlExec. The two are built
                        ' side by side in this block and nothing checks that they agree.
                        .Parameters.Clear()

                        ' Update the record in db.
                        If _emp.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The Catch below then logs
                            ' the error and no statement is run for this employee.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_emp.TimeCreated))
                            ' The Else branch assigns the column to itself. The SET list therefore
                            ' always has a first item, even when TimeCreated is blank, and the
                            ' stored value is left unchanged. Every later assignment can then
                            ' safely begin with a comma.
                            sqlExec &= "TimeCreated=@TimeCreated"
                        Else : sqlExec &= "TimeCreated=TimeCreated"
                        End If
                        ' A field written only when non-empty, like this one, keeps its stored
                        ' value when the source leaves it blank. A field given Convert.DBNull in
                        ' an Else branch is cleared to NULL instead.
                        If _emp.TimeModified <> "" Then
                            ' Parsed under the current culture, the same as TimeCreated. A blank
                            ' TimeModified adds neither a parameter nor an assignment, so the
                            ' stored time stays as it was.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_emp.TimeModified))
                            ' The leading comma is correct in every case, because TimeCreated or
                            ' its self-assignment has always been appended before this point.
                            sqlExec &= ",TimeModified=@TimeModified"
                        End If
                        If _emp.EditSequence <> "" Then
                            ' EditSequence is stored as the text received, with no conversion. It
                            ' is assigned only when present, so a blank value keeps the sequence
                            ' already stored for the row.
                            .Parameters.AddWithValue("@EditSequence", _emp.EditSequence)
                            sqlExec &= ",EditSequence=@EditSequence"
                        End If
                        If _emp.Name <> "" Then
                            ' Name keeps its stored value when blank, like EditSequence, rather
                            ' than being cleared to NULL. An empty Name from the source therefore
                            ' never removes the name already in the row.
                            .Parameters.AddWithValue("@Name", _emp.Name)
                            sqlExec &= ",Name=@Name"
                        End If
                        If _emp.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space. Any other text, such as
                            ' "1" or "Y", throws FormatException.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_emp.IsActive))
                            ' The assignment is appended only together with its parameter, inside
                            ' the If. A blank IsActive therefore leaves the stored flag untouched,
                            ' while a value other than True or False stops the whole statement.
                            sqlExec &= ",IsActive=@IsActive"
                        End If
                        ' Salutation and most text fields after it are always part of the SET
                        ' list. An empty source value therefore overwrites the stored value with
                        ' NULL rather than leaving it alone.
                        If _emp.Salutation <> "" Then
                            ' Convert.DBNull is DBNull.Value, which the provider binds as SQL
                            ' NULL. The Else branch therefore gives the column an explicit NULL
                            ' rather than an empty string.
                            .Parameters.AddWithValue("@Salutation", _emp.Salutation)
                        Else : .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        ' Kept outside the If so the column is assigned in both cases. One
                        ' parameter for it, a value or DBNull, always exists by this point.
                        sqlExec &= ",Salutation=@Salutation"
                        ' FirstName, MiddleName, LastName and Suffix each follow the Salutation
                        ' pattern. The value is used when present and NULL when blank, and the
                        ' assignment is appended in both cases.
                        If _emp.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _emp.FirstName)
                        Else : .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        ' Appended outside the If, after one of its two branches has added the
                        ' single @FirstName parameter this assignment needs.
                        sqlExec &= ",FirstName=@FirstName"
                        If _emp.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _emp.MiddleName)
                        Else : .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        sqlExec &= ",MiddleName=@MiddleName"
                        If _emp.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _emp.LastName)
                        Else : .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        sqlExec &= ",LastName=@LastName"
                        If _emp.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _emp.Suffix)
                        Else : .Parameters.AddWithValue("@Suffix", Convert.DBNull)
                        End If
                        sqlExec &= ",Suffix=@Suffix"
                        If _emp.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _emp.JobTitle)
                        Else : .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        sqlExec &= ",JobTitle=@JobTitle"
                        ' SupervisorRef_ListID and SupervisorRef_FullName are decided separately.
                        ' When only one of the pair arrives, the row ends up with that one set and
                        ' the other cleared to NULL.
                        If _emp.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _emp.SupervisorRef_ListID)
                        Else : .Parameters.AddWithValue("@SupervisorRef_ListID", Convert.DBNull)
                        End If
                        sqlExec &= ",SupervisorRef_ListID=@SupervisorRef_ListID"
                        ' The supervisor's full name is stored as plain text beside its ListID.
                        ' Nothing here checks that the two refer to the same record.
                        If _emp.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _emp.SupervisorRef_FullName)
                        Else : .Parameters.AddWithValue("@SupervisorRef_FullName", Convert.DBNull)
                        End If
                        sqlExec &= ",SupervisorRef_FullName=@SupervisorRef_FullName"
                        ' Department is free text, cleared to NULL when the source leaves it
                        ' empty.
                        If _emp.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _emp.Department)
                        Else : .Parameters.AddWithValue("@Department", Convert.DBNull)
                        End If
                        sqlExec &= ",Department=@Department"
                        ' Description is stored as given, with no length check in this method, and
                        ' is cleared to NULL when blank.
                        If _emp.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _emp.Description)
                        Else : .Parameters.AddWithValue("@Description", Convert.DBNull)
                        End If
                        sqlExec &= ",Description=@Description"
                        If _emp.TargetBonus <> "" Then
                            ' Convert.ToDecimal on a string uses the current culture, so the
                            ' machine's decimal and group separators decide how the text is read.
                            ' For example, "1.5" is read differently under a culture that uses a
                            ' comma as the decimal mark.
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_emp.TargetBonus))
                            ' Unlike the text fields around it, TargetBonus is added only when
                            ' present. A blank value therefore keeps the stored amount instead of
                            ' writing NULL.
                            sqlExec &= ",TargetBonus=@TargetBonus"
                        End If
                        ' The six address parts are handled one at a time with the Salutation
                        ' pattern. A blank line in the source becomes NULL in the row, whatever
                        ' the other parts hold.
                        If _emp.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _emp.EmployeeAddress_Addr1)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_Addr1", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"
                        ' Addr2 is independent of Addr1. For example, an address sent with only
                        ' Addr1 clears any Addr2 stored earlier.
                        If _emp.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _emp.EmployeeAddress_Addr2)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_Addr2", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"

                        ' City follows the same rule: the source text when present, NULL when
                        ' blank.
                        If _emp.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _emp.EmployeeAddress_City)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_City", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_City=@EmployeeAddress_City"

                        If _emp.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _emp.EmployeeAddress_State)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_State", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_State=@EmployeeAddress_State"

                        ' PostalCode is stored as text, so leading zeros and letters are kept
                        ' exactly as received.
                        If _emp.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _emp.EmployeeAddress_PostalCode)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"

                        ' Country is the last address part. PrintAs, which follows, keeps the same
                        ' value-or-NULL pattern.
                        If _emp.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _emp.EmployeeAddress_Country)
                        Else : .Parameters.AddWithValue("@EmployeeAddress_Country", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeAddress_Country=@EmployeeAddress_Country"

                        ' PrintAs and the contact numbers after it (Phone, Mobile, Pager,
                        ' PagerPIN, AltPhone and Fax) are all plain text columns. Each is NULL
                        ' when its source value is empty.
                        If _emp.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _emp.PrintAs)
                        Else : .Parameters.AddWithValue("@PrintAs", Convert.DBNull)
                        End If
                        sqlExec &= ",PrintAs=@PrintAs"
                        ' Phone numbers are passed through unformatted, so any punctuation or
                        ' spacing in the source reaches the column unchanged.
                        If _emp.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _emp.Phone)
                        Else : .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        sqlExec &= ",Phone=@Phone"
                        ' Mobile is handled like Phone, with its own parameter and an assignment
                        ' appended whether or not the value was present.
                        If _emp.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _emp.Mobile)
                        Else : .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        sqlExec &= ",Mobile=@Mobile"
                        If _emp.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _emp.Pager)
                        Else : .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        sqlExec &= ",Pager=@Pager"
                        ' PagerPIN is stored as the text received and is cleared when blank, like
                        ' the pager number before it.
                        If _emp.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _emp.PagerPIN)
                        Else : .Parameters.AddWithValue("@PagerPIN", Convert.DBNull)
                        End If
                        sqlExec &= ",PagerPIN=@PagerPIN"
                        If _emp.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _emp.AltPhone)
                        Else : .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        sqlExec &= ",AltPhone=@AltPhone"
                        If _emp.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _emp.Fax)
                        Else : .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        sqlExec &= ",Fax=@Fax"
                        ' SSN is passed through exactly as given, with no reformatting or
                        ' validation, and is cleared to NULL when blank like its neighbours.
                        If _emp.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", _emp.SSN)
                        Else : .Parameters.AddWithValue("@SSN", Convert.DBNull)
                        End If
                        sqlExec &= ",SSN=@SSN"
                        If _emp.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _emp.Email)
                        Else : .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        sqlExec &= ",Email=@Email"
                        ' EmployeeType is stored as the source text. No fixed list of values is
                        ' enforced at this point.
                        If _emp.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _emp.EmployeeType)
                        Else : .Parameters.AddWithValue("@EmployeeType", Convert.DBNull)
                        End If
                        sqlExec &= ",EmployeeType=@EmployeeType"
                        ' Gender is likewise stored as received. It comes just before the date
                        ' fields, which use the keep-when-blank rule instead.
                        If _emp.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _emp.Gender)
                        Else : .Parameters.AddWithValue("@Gender", Convert.DBNull)
                        End If
                        sqlExec &= ",Gender=@Gender"
                        ' Convert.ToDateTime would throw on an empty string, so a blank date is
                        ' left out of the SET list and the stored date remains. The same holds for
                        ' ReleasedDate, BirthDate, OriginalHireDate, AdjustedServiceDate and
                        ' WorkAuthExpireDate.
                        If _emp.HiredDate <> "" Then
                            ' Convert.ToDateTime reads the text under the current culture. Text it
                            ' cannot parse throws FormatException, and the whole UPDATE for this
                            ' employee is abandoned in the Catch.
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_emp.HiredDate))
                            sqlExec &= ",HiredDate=@HiredDate"
                        End If
                        If _emp.ReleasedDate <> "" Then
                            ' ReleasedDate is optional in the statement. Leaving it out keeps a
                            ' stored release date in place even when the source no longer has one.
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_emp.ReleasedDate))
                            sqlExec &= ",ReleasedDate=@ReleasedDate"
                        End If
                        If _emp.BirthDate <> "" Then
                            ' BirthDate follows the same parse-or-omit rule as the hire and
                            ' release dates just above.
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_emp.BirthDate))
                            sqlExec &= ",BirthDate=@BirthDate"
                        End If
                        ' After the three dates, AccountNumber and Notes go back to the
                        ' clear-to-NULL pattern.
                        If _emp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _emp.AccountNumber)
                        Else : .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        sqlExec &= ",AccountNumber=@AccountNumber"
                        ' Notes here is the employee's single notes column. It is separate from
                        ' the additionalnotesret rows written in the child pass.
                        If _emp.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _emp.Notes)
                        Else : .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sqlExec &= ",Notes=@Notes"
                        ' BillingRateRef_ListID and BillingRateRef_FullName are set independently,
                        ' like the supervisor pair, so one can be NULL while the other holds a
                        ' value.
                        If _emp.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _emp.BillingRateRef_ListID)
                        Else : .Parameters.AddWithValue("@BillingRateRef_ListID", Convert.DBNull)
                        End If
                        sqlExec &= ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        If _emp.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _emp.BillingRateRef_FullName)
                        Else : .Parameters.AddWithValue("@BillingRateRef_FullName", Convert.DBNull)
                        End If
                        sqlExec &= ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        ' The six emergency contact fields, primary then secondary, each take the
                        ' source value or NULL. None of them depends on another being present.
                        If _emp.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _emp.EmergContactPrimaryName)
                        Else : .Parameters.AddWithValue("@EmergContactPrimaryName", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactPrimaryName=@EmergContactPrimaryName"
                        If _emp.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _emp.EmergContactPrimaryValue)
                        Else : .Parameters.AddWithValue("@EmergContactPrimaryValue", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactPrimaryValue=@EmergContactPrimaryValue"
                        If _emp.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _emp.EmergContactPrimaryRelation)
                        Else : .Parameters.AddWithValue("@EmergContactPrimaryRelation", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"
                        ' The secondary contact's name, value and relation are cleared one by one
                        ' when blank, even if the primary contact is fully filled in.
                        If _emp.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _emp.EmergContactSecondaryName)
                        Else : .Parameters.AddWithValue("@EmergContactSecondaryName", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactSecondaryName=@EmergContactSecondaryName"
                        If _emp.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _emp.EmergContactSecondaryValue)
                        Else : .Parameters.AddWithValue("@EmergContactSecondaryValue", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactSecondaryValue=@EmergContactSecondaryValue"
                        If _emp.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _emp.EmergContactSecondaryRelation)
                        Else : .Parameters.AddWithValue("@EmergContactSecondaryRelation", Convert.DBNull)
                        End If
                        sqlExec &= ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"
                        ' PartOrFullTime is stored as text and cleared when blank.
                        If _emp.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _emp.PartOrFullTime)
                        Else : .Parameters.AddWithValue("@PartOrFullTime", Convert.DBNull)
                        End If
                        sqlExec &= ",PartOrFullTime=@PartOrFullTime"
                        If _emp.Exempt <> "" Then
                            ' Exempt, KeyEmployee, USCitizen, Disabled, OnFile and USVeteran are
                            ' sent as the source text, not converted to Boolean the way IsActive
                            ' is. The column receives the string as given, or NULL when blank.
                            .Parameters.AddWithValue("@Exempt", _emp.Exempt)
                        Else : .Parameters.AddWithValue("@Exempt", Convert.DBNull)
                        End If
                        sqlExec &= ",Exempt=@Exempt"
                        ' KeyEmployee is sent as text, like Exempt before it, so the column
                        ' receives the source wording rather than a Boolean.
                        If _emp.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _emp.KeyEmployee)
                        Else : .Parameters.AddWithValue("@KeyEmployee", Convert.DBNull)
                        End If
                        sqlExec &= ",KeyEmployee=@KeyEmployee"
                        If _emp.OriginalHireDate <> "" Then
                            ' OriginalHireDate and AdjustedServiceDate use the date rule: parsed
                            ' under the current culture and left out of the SET list when blank.
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_emp.OriginalHireDate))
                            sqlExec &= ",OriginalHireDate=@OriginalHireDate"
                        End If
                        If _emp.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_emp.AdjustedServiceDate))
                            sqlExec &= ",AdjustedServiceDate=@AdjustedServiceDate"
                        End If
                        ' USCitizen is stored as the source text, or NULL when blank.
                        If _emp.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _emp.USCitizen)
                        Else : .Parameters.AddWithValue("@USCitizen", Convert.DBNull)
                        End If
                        sqlExec &= ",USCitizen=@USCitizen"
                        ' Ethnicity and DisabilityDesc are free text. Disabled, just below, is
                        ' also stored as text and not converted to a Boolean.
                        If _emp.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _emp.Ethnicity)
                        Else : .Parameters.AddWithValue("@Ethnicity", Convert.DBNull)
                        End If
                        sqlExec &= ",Ethnicity=@Ethnicity"
                        ' Disabled goes in the same way as the other text flags, so the stored
                        ' value depends only on the text supplied by the source.
                        If _emp.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _emp.Disabled)
                        Else : .Parameters.AddWithValue("@Disabled", Convert.DBNull)
                        End If
                        sqlExec &= ",Disabled=@Disabled"
                        If _emp.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _emp.DisabilityDesc)
                        Else : .Parameters.AddWithValue("@DisabilityDesc", Convert.DBNull)
                        End If
                        sqlExec &= ",DisabilityDesc=@DisabilityDesc"
                        ' OnFile is also a text flag, cleared to NULL when blank.
                        If _emp.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _emp.OnFile)
                        Else : .Parameters.AddWithValue("@OnFile", Convert.DBNull)
                        End If
                        sqlExec &= ",OnFile=@OnFile"
                        If _emp.WorkAuthExpireDate <> "" Then
                            ' WorkAuthExpireDate is the last date that is omitted when blank. The
                            ' two accrual start dates further down are set to NULL instead.
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_emp.WorkAuthExpireDate))
                            sqlExec &= ",WorkAuthExpireDate=@WorkAuthExpireDate"
                        End If
                        If _emp.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _emp.USVeteran)
                        Else : .Parameters.AddWithValue("@USVeteran", Convert.DBNull)
                        End If
                        sqlExec &= ",USVeteran=@USVeteran"
                        ' MilitaryStatus is stored as text beside USVeteran and is cleared when
                        ' blank.
                        If _emp.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _emp.MilitaryStatus)
                        Else : .Parameters.AddWithValue("@MilitaryStatus", Convert.DBNull)
                        End If
                        sqlExec &= ",MilitaryStatus=@MilitaryStatus"
                        ' PayPeriod is stored as the text received, with no conversion.
                        If _emp.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _emp.PayPeriod)
                        Else : .Parameters.AddWithValue("@PayPeriod", Convert.DBNull)
                        End If
                        sqlExec &= ",PayPeriod=@PayPeriod"
                        ' ClassRef_ListID and ClassRef_FullName form another independent pair,
                        ' each NULL when its own value is blank.
                        If _emp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _emp.ClassRef_ListID)
                        Else : .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlExec &= ",ClassRef_ListID=@ClassRef_ListID"
                        ' The class full name is stored as text. Nothing in this statement checks
                        ' it against ClassRef_ListID.
                        If _emp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _emp.ClassRef_FullName)
                        Else : .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlExec &= ",ClassRef_FullName=@ClassRef_FullName"
                        If _emp.ClearEarnings <> "" Then
                            ' Converted to Boolean like IsActive, and left out of the SET list
                            ' when blank, so the stored flag stays.
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_emp.ClearEarnings))
                            sqlExec &= ",ClearEarnings=@ClearEarnings"
                        End If
                        If _emp.IsUsingTimeDataToCreatePaychecks <> "" Then
                            ' Converted with Convert.ToBoolean under the same rule as IsActive.
                            ' Any text other than True or False throws, and the UPDATE for this
                            ' employee is not run.
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_emp.IsUsingTimeDataToCreatePaychecks))
                            ' Appended inside the If, so a blank value keeps the stored flag, the
                            ' same as ClearEarnings just above.
                            sqlExec &= ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
                        End If
                        If _emp.UseTimeDataToCreatePaychecks <> "" Then
                            ' This one is sent as text and cleared when blank.
                            ' IsUsingTimeDataToCreatePaychecks just above is converted and kept
                            ' when blank.
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _emp.UseTimeDataToCreatePaychecks)
                        Else : .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", Convert.DBNull)
                        End If
                        sqlExec &= ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"
                        If _emp.SH_HoursAvailable <> "" Then
                            ' The SH_ and VH_ hour figures are passed as text, not converted to
                            ' numbers, so any conversion is left to the database column type.
                            .Parameters.AddWithValue("@SH_HoursAvailable", _emp.SH_HoursAvailable)
                        Else : .Parameters.AddWithValue("@SH_HoursAvailable", Convert.DBNull)
                        End If
                        sqlExec &= ",SH_HoursAvailable=@SH_HoursAvailable"
                        ' SH_AccrualPeriod is stored as text and cleared when blank, like the
                        ' other SH_ figures.
                        If _emp.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _emp.SH_AccrualPeriod)
                        Else : .Parameters.AddWithValue("@SH_AccrualPeriod", Convert.DBNull)
                        End If
                        sqlExec &= ",SH_AccrualPeriod=@SH_AccrualPeriod"
                        If _emp.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _emp.SH_HoursAccrued)
                        Else : .Parameters.AddWithValue("@SH_HoursAccrued", Convert.DBNull)
                        End If
                        sqlExec &= ",SH_HoursAccrued=@SH_HoursAccrued"
                        If _emp.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _emp.SH_MaximumHours)
                        Else : .Parameters.AddWithValue("@SH_MaximumHours", Convert.DBNull)
                        End If
                        sqlExec &= ",SH_MaximumHours=@SH_MaximumHours"
                        If _emp.SH_IsResettingHoursEachNewYear <> "" Then
                            ' SH_IsResettingHoursEachNewYear is converted to Boolean and kept when
                            ' blank. The SH_ fields around it are sent as text and cleared when
                            ' blank.
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_emp.SH_IsResettingHoursEachNewYear))
                            ' Appended only together with the converted flag, so no SET item
                            ' refers to a parameter that was never added.
                            sqlExec &= ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
                        End If
                        If _emp.SH_HoursUsed <> "" Then
                            ' SH_HoursUsed is stored as text and cleared when blank.
                            .Parameters.AddWithValue("@SH_HoursUsed", _emp.SH_HoursUsed)
                        Else : .Parameters.AddWithValue("@SH_HoursUsed", Convert.DBNull)
                        End If
                        sqlExec &= ",SH_HoursUsed=@SH_HoursUsed"
                        If _emp.SH_AccrualStartDate <> "" Then
                            ' Unlike the other dates in this statement, a blank
                            ' SH_AccrualStartDate is written as NULL rather than left out, so a
                            ' blank clears the stored date. VH_AccrualStartDate below follows the
                            ' same rule.
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_emp.SH_AccrualStartDate))
                        Else : .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.DBNull)
                        End If
                        ' Appended in both cases, so the column receives either the parsed date or
                        ' NULL.
                        sqlExec &= ",SH_AccrualStartDate=@SH_AccrualStartDate"
                        ' The VH_ block follows the SH_ block field for field. The only difference
                        ' is how a blank reset flag is handled.
                        If _emp.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _emp.VH_HoursAvailable)
                        Else : .Parameters.AddWithValue("@VH_HoursAvailable", Convert.DBNull)
                        End If
                        sqlExec &= ",VH_HoursAvailable=@VH_HoursAvailable"
                        ' VH_AccrualPeriod is stored as text and cleared when blank.
                        If _emp.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _emp.VH_AccrualPeriod)
                        Else : .Parameters.AddWithValue("@VH_AccrualPeriod", Convert.DBNull)
                        End If
                        sqlExec &= ",VH_AccrualPeriod=@VH_AccrualPeriod"
                        If _emp.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _emp.VH_HoursAccrued)
                        Else : .Parameters.AddWithValue("@VH_HoursAccrued", Convert.DBNull)
                        End If
                        sqlExec &= ",VH_HoursAccrued=@VH_HoursAccrued"
                        ' VH_MaximumHours is passed as text, so the database column type decides
                        ' how it is read.
                        If _emp.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _emp.VH_MaximumHours)
                        Else : .Parameters.AddWithValue("@VH_MaximumHours", Convert.DBNull)
                        End If
                        sqlExec &= ",VH_MaximumHours=@VH_MaximumHours"
                        If _emp.VH_IsResettingHoursEachNewYear <> "" Then
                            ' A blank VH_IsResettingHoursEachNewYear is cleared to NULL.
                            ' SH_IsResettingHoursEachNewYear above is instead left out of the SET
                            ' list when blank.
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_emp.VH_IsResettingHoursEachNewYear))
                        Else : .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.DBNull)
                        End If
                        ' Appended outside the If, so the column receives the converted flag or
                        ' NULL, never its old value.
                        sqlExec &= ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
                        If _emp.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _emp.VH_HoursUsed)
                        Else : .Parameters.AddWithValue("@VH_HoursUsed", Convert.DBNull)
                        End If
                        sqlExec &= ",VH_HoursUsed=@VH_HoursUsed"
                        ' Parsed under the current culture, so unreadable text throws and ends
                        ' this employee's UPDATE. Blank text gives NULL instead.
                        If _emp.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_emp.VH_AccrualStartDate))
                        Else : .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.DBNull)
                        End If
                        ' VH_AccrualStartDate is the last non-custom assignment before the fifteen
                        ' custom fields.
                        sqlExec &= ",VH_AccrualStartDate=@VH_AccrualStartDate"
                        If _emp.CustomField1 <> "" Then
                            ' All fifteen custom fields are always assigned, so a blank custom
                            ' field in the source clears the stored one.
                            .Parameters.AddWithValue("@CustomField1", _emp.CustomField1)
                        Else : .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField1=@CustomField1"
                        ' Each custom field is bound to its own numbered parameter, so the order
                        ' of the fifteen blocks only affects the order of the SET list.
                        If _emp.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _emp.CustomField2)
                        Else : .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField2=@CustomField2"
                        If _emp.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _emp.CustomField3)
                        Else : .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField3=@CustomField3"
                        If _emp.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _emp.CustomField4)
                        Else : .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField4=@CustomField4"
                        If _emp.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _emp.CustomField5)
                        Else : .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField5=@CustomField5"
                        If _emp.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _emp.CustomField6)
                        Else : .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField6=@CustomField6"
                        If _emp.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _emp.CustomField7)
                        Else : .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField7=@CustomField7"
                        If _emp.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _emp.CustomField8)
                        Else : .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField8=@CustomField8"
                        If _emp.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _emp.CustomField9)
                        Else : .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField9=@CustomField9"
                        If _emp.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _emp.CustomField10)
                        Else : .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField10=@CustomField10"
                        If _emp.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _emp.CustomField11)
                        Else : .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField11=@CustomField11"
                        If _emp.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _emp.CustomField12)
                        Else : .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField12=@CustomField12"
                        If _emp.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _emp.CustomField13)
                        Else : .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField13=@CustomField13"
                        If _emp.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _emp.CustomField14)
                        Else : .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlExec &= ",CustomField14=@CustomField14"
                        If _emp.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _emp.CustomField15)
                        Else : .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' CustomField15 is the last assignment. With every field present, the SET
                        ' list is now complete and only the WHERE clause remains to be appended.
                        sqlExec &= ",CustomField15=@CustomField15"


                        ' WHERE is the last clause appended. Any new column assignment has to go
                        ' above this block, or it would follow the WHERE clause.
                        If _emp.ListID <> "" Then
                            ' ListID serves only as the key. It never appears in the SET list, so
                            ' this UPDATE cannot change a row's ListID.
                            .Parameters.AddWithValue("@ListID", _emp.ListID)
                            ' The leading space separates WHERE from the last assignment, giving
                            ' for example "...,CustomField15=@CustomField15 WHERE ListID=@ListID".
                            sqlExec &= " WHERE ListID=@ListID"
                        End If
                        ' Connection and text are set only after every parameter is added. The
                        ' command runs on the shared oConnMySQL connection.
                        .Connection = oConnMySQL
                        ' With CommandType.Text, the provider runs sqlExec as written and binds
                        ' each @ name in it from Parameters.
                        .CommandType = CommandType.Text
                        ' sqlExec still holds this text after the With block ends, and that is
                        ' what the Catch logs if ExecuteNonQuery throws.
                        .CommandText = sqlExec
                    End With
                    ' The affected-row count returned here is not read. gRowsUpdated rises by one
                    ' per statement, whether the values changed or several rows share the ListID.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposing the command does not close oConnMySQL, so the shared connection
                    ' stays open for the next statement.
                    commandMySQL.Dispose()
                    ' gRowsUpdated and gRowsAdded are added together for the RecordEvent below, so
                    ' each employee written adds one to the progress whether it was updated or
                    ' inserted.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    '   Insert new record
                    sqlColumn = ""
                    ' sqlColumn and sqlParameter are filled side by side. They must list the same
                    ' names in the same order, because MySQL matches the VALUES list to the column
                    ' list by position.
                    sqlParameter = ""

                    ' ListID is the first column and is appended with no leading comma. Every
                    ' later column and parameter starts with one, so ListID's block must stay
                    ' first.
                    sqlExec = "INSERT INTO employee ( "
                    ' A new command is built for each INSERT, in the same way as the UPDATE:
                    ' parameters first, then connection and text at the end.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' The parameters added below line up one to one with the names appended to
                        ' sqlColumn and sqlParameter in the same If blocks.
                        .Parameters.Clear()

                        ' Insert the record in db
                        If _emp.ListID <> "" Then
                            ' ListID goes in as a column here, while the UPDATE uses it only in
                            ' WHERE. Both take it from _emp.ListID.
                            .Parameters.AddWithValue("@ListID", _emp.ListID)
                            ' No leading comma here. Every later column supplies its own comma
                            ' before its name.
                            sqlColumn &= "ListID"
                            sqlParameter &= "@ListID"
                        End If
                        ' In the INSERT, a blank field is simply not listed, so the column takes
                        ' its table default. In the UPDATE, most blank text fields are set to NULL
                        ' instead.
                        If _emp.TimeCreated <> "" Then
                            ' Converted under the current culture, as in the UPDATE. The INSERT
                            ' has no SET list to keep non-empty, so a blank TimeCreated is simply
                            ' left out.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_emp.TimeCreated))
                            sqlColumn &= ",TimeCreated"
                            sqlParameter &= ",@TimeCreated"
                        End If
                        ' A blank TimeModified leaves the column to its table default.
                        If _emp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_emp.TimeModified))
                            sqlColumn &= ",TimeModified"
                            sqlParameter &= ",@TimeModified"
                        End If
                        ' EditSequence is stored as the text received.
                        If _emp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _emp.EditSequence)
                            sqlColumn &= ",EditSequence"
                            sqlParameter &= ",@EditSequence"
                        End If
                        ' Name is listed only when present. Otherwise the column takes its
                        ' default.
                        If _emp.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _emp.Name)
                            sqlColumn &= ",Name"
                            sqlParameter &= ",@Name"
                        End If
                        If _emp.IsActive <> "" Then
                            ' Same Convert.ToBoolean rule as in the UPDATE: True or False in any
                            ' letter case, otherwise FormatException and no row is added for this
                            ' employee.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_emp.IsActive))
                            sqlColumn &= ",IsActive"
                            sqlParameter &= ",@IsActive"
                        End If
                        ' From Salutation on, the INSERT lists a column only when its value is
                        ' present, where the UPDATE would have written NULL.
                        If _emp.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", _emp.Salutation)
                            sqlColumn &= ",Salutation"
                            sqlParameter &= ",@Salutation"
                        End If
                        ' FirstName, MiddleName, LastName and Suffix each add a column only when
                        ' non-empty.
                        If _emp.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", _emp.FirstName)
                            sqlColumn &= ",FirstName"
                            sqlParameter &= ",@FirstName"
                        End If
                        If _emp.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", _emp.MiddleName)
                            sqlColumn &= ",MiddleName"
                            sqlParameter &= ",@MiddleName"
                        End If
                        If _emp.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", _emp.LastName)
                            sqlColumn &= ",LastName"
                            sqlParameter &= ",@LastName"
                        End If
                        If _emp.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", _emp.Suffix)
                            sqlColumn &= ",Suffix"
                            sqlParameter &= ",@Suffix"
                        End If
                        ' JobTitle is stored as text when present.
                        If _emp.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", _emp.JobTitle)
                            sqlColumn &= ",JobTitle"
                            sqlParameter &= ",@JobTitle"
                        End If

                        ' The supervisor pair is written independently, so a new row can hold one
                        ' of the two without the other.
                        If _emp.SupervisorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_ListID", _emp.SupervisorRef_ListID)
                            sqlColumn &= ",SupervisorRef_ListID"
                            sqlParameter &= ",@SupervisorRef_ListID"
                        End If
                        If _emp.SupervisorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SupervisorRef_FullName", _emp.SupervisorRef_FullName)
                            sqlColumn &= ",SupervisorRef_FullName"
                            sqlParameter &= ",@SupervisorRef_FullName"
                        End If
                        ' Department and Description follow the present-or-omitted rule.
                        If _emp.Department <> "" Then
                            .Parameters.AddWithValue("@Department", _emp.Department)
                            sqlColumn &= ",Department"
                            sqlParameter &= ",@Department"
                        End If
                        If _emp.Description <> "" Then
                            .Parameters.AddWithValue("@Description", _emp.Description)
                            sqlColumn &= ",Description"
                            sqlParameter &= ",@Description"
                        End If
                        ' The same culture-dependent decimal parse as in the UPDATE. A failure
                        ' here means this employee gets no row and its children are not added to
                        ' the totals.
                        If _emp.TargetBonus <> "" Then
                            .Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(_emp.TargetBonus))
                            sqlColumn &= ",TargetBonus"
                            sqlParameter &= ",@TargetBonus"
                        End If
                        ' Each address part is listed separately, and a blank part is left to the
                        ' column default.
                        If _emp.EmployeeAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr1", _emp.EmployeeAddress_Addr1)
                            sqlColumn &= ",EmployeeAddress_Addr1"
                            sqlParameter &= ",@EmployeeAddress_Addr1"
                        End If
                        If _emp.EmployeeAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Addr2", _emp.EmployeeAddress_Addr2)
                            sqlColumn &= ",EmployeeAddress_Addr2"
                            sqlParameter &= ",@EmployeeAddress_Addr2"
                        End If
                        If _emp.EmployeeAddress_City <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_City", _emp.EmployeeAddress_City)
                            sqlColumn &= ",EmployeeAddress_City"
                            sqlParameter &= ",@EmployeeAddress_City"
                        End If
                        If _emp.EmployeeAddress_State <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_State", _emp.EmployeeAddress_State)
                            sqlColumn &= ",EmployeeAddress_State"
                            sqlParameter &= ",@EmployeeAddress_State"
                        End If
                        If _emp.EmployeeAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_PostalCode", _emp.EmployeeAddress_PostalCode)
                            sqlColumn &= ",EmployeeAddress_PostalCode"
                            sqlParameter &= ",@EmployeeAddress_PostalCode"
                        End If
                        If _emp.EmployeeAddress_Country <> "" Then
                            .Parameters.AddWithValue("@EmployeeAddress_Country", _emp.EmployeeAddress_Country)
                            sqlColumn &= ",EmployeeAddress_Country"
                            sqlParameter &= ",@EmployeeAddress_Country"
                        End If
                        ' PrintAs is listed only when present.
                        If _emp.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", _emp.PrintAs)
                            sqlColumn &= ",PrintAs"
                            sqlParameter &= ",@PrintAs"
                        End If
                        ' Phone and the other contact numbers below go in as text, each only when
                        ' non-empty.
                        If _emp.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _emp.Phone)
                            sqlColumn &= ",Phone"
                            sqlParameter &= ",@Phone"
                        End If
                        If _emp.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", _emp.Mobile)
                            sqlColumn &= ",Mobile"
                            sqlParameter &= ",@Mobile"
                        End If
                        If _emp.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", _emp.Pager)
                            sqlColumn &= ",Pager"
                            sqlParameter &= ",@Pager"
                        End If
                        If _emp.PagerPIN <> "" Then
                            .Parameters.AddWithValue("@PagerPIN", _emp.PagerPIN)
                            sqlColumn &= ",PagerPIN"
                            sqlParameter &= ",@PagerPIN"
                        End If
                        If _emp.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", _emp.AltPhone)
                            sqlColumn &= ",AltPhone"
                            sqlParameter &= ",@AltPhone"
                        End If
                        If _emp.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _emp.Fax)
                            sqlColumn &= ",Fax"
                            sqlParameter &= ",@Fax"
                        End If
                        ' SSN is stored as given when present.
                        If _emp.SSN <> "" Then
                            .Parameters.AddWithValue("@SSN", _emp.SSN)
                            sqlColumn &= ",SSN"
                            sqlParameter &= ",@SSN"
                        End If
                        ' Email is stored as text when present. No format check is made here.
                        If _emp.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _emp.Email)
                            sqlColumn &= ",Email"
                            sqlParameter &= ",@Email"
                        End If
                        ' EmployeeType and Gender are text columns listed only when present.
                        If _emp.EmployeeType <> "" Then
                            .Parameters.AddWithValue("@EmployeeType", _emp.EmployeeType)
                            sqlColumn &= ",EmployeeType"
                            sqlParameter &= ",@EmployeeType"
                        End If

                        If _emp.Gender <> "" Then
                            .Parameters.AddWithValue("@Gender", _emp.Gender)
                            sqlColumn &= ",Gender"
                            sqlParameter &= ",@Gender"
                        End If
                        ' The hire, release and birth dates are each parsed under the current
                        ' culture and left out when blank, the same rule the UPDATE applies to
                        ' them.
                        If _emp.HiredDate <> "" Then
                            .Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(_emp.HiredDate))
                            sqlColumn &= ",HiredDate"
                            sqlParameter &= ",@HiredDate"
                        End If
                        If _emp.ReleasedDate <> "" Then
                            .Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(_emp.ReleasedDate))
                            sqlColumn &= ",ReleasedDate"
                            sqlParameter &= ",@ReleasedDate"
                        End If
                        If _emp.BirthDate <> "" Then
                            .Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(_emp.BirthDate))
                            sqlColumn &= ",BirthDate"
                            sqlParameter &= ",@BirthDate"
                        End If
                        ' AccountNumber and Notes are listed only when present.
                        If _emp.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", _emp.AccountNumber)
                            sqlColumn &= ",AccountNumber"
                            sqlParameter &= ",@AccountNumber"
                        End If
                        If _emp.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _emp.Notes)
                            sqlColumn &= ",Notes"
                            sqlParameter &= ",@Notes"
                        End If
                        ' The billing rate pair is written independently, like the supervisor
                        ' pair.
                        If _emp.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", _emp.BillingRateRef_ListID)
                            sqlColumn &= ",BillingRateRef_ListID"
                            sqlParameter &= ",@BillingRateRef_ListID"
                        End If
                        If _emp.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", _emp.BillingRateRef_FullName)
                            sqlColumn &= ",BillingRateRef_FullName"
                            sqlParameter &= ",@BillingRateRef_FullName"
                        End If
                        ' Each of the six emergency contact fields adds its own column only when
                        ' non-empty.
                        If _emp.EmergContactPrimaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryName", _emp.EmergContactPrimaryName)
                            sqlColumn &= ",EmergContactPrimaryName"
                            sqlParameter &= ",@EmergContactPrimaryName"
                        End If
                        If _emp.EmergContactPrimaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryValue", _emp.EmergContactPrimaryValue)
                            sqlColumn &= ",EmergContactPrimaryValue"
                            sqlParameter &= ",@EmergContactPrimaryValue"
                        End If
                        If _emp.EmergContactPrimaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactPrimaryRelation", _emp.EmergContactPrimaryRelation)
                            sqlColumn &= ",EmergContactPrimaryRelation"
                            sqlParameter &= ",@EmergContactPrimaryRelation"
                        End If
                        ' The secondary contact fields are checked one by one, as in the UPDATE.
                        If _emp.EmergContactSecondaryName <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryName", _emp.EmergContactSecondaryName)
                            sqlColumn &= ",EmergContactSecondaryName"
                            sqlParameter &= ",@EmergContactSecondaryName"
                        End If
                        If _emp.EmergContactSecondaryValue <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryValue", _emp.EmergContactSecondaryValue)
                            sqlColumn &= ",EmergContactSecondaryValue"
                            sqlParameter &= ",@EmergContactSecondaryValue"
                        End If
                        If _emp.EmergContactSecondaryRelation <> "" Then
                            .Parameters.AddWithValue("@EmergContactSecondaryRelation", _emp.EmergContactSecondaryRelation)
                            sqlColumn &= ",EmergContactSecondaryRelation"
                            sqlParameter &= ",@EmergContactSecondaryRelation"
                        End If
                        ' PartOrFullTime is text, listed only when present.
                        If _emp.PartOrFullTime <> "" Then
                            .Parameters.AddWithValue("@PartOrFullTime", _emp.PartOrFullTime)
                            sqlColumn &= ",PartOrFullTime"
                            sqlParameter &= ",@PartOrFullTime"
                        End If
                        ' Exempt and KeyEmployee go in as text, not Boolean, as in the UPDATE.
                        If _emp.Exempt <> "" Then
                            .Parameters.AddWithValue("@Exempt", _emp.Exempt)
                            sqlColumn &= ",Exempt"
                            sqlParameter &= ",@Exempt"
                        End If
                        If _emp.KeyEmployee <> "" Then
                            .Parameters.AddWithValue("@KeyEmployee", _emp.KeyEmployee)
                            sqlColumn &= ",KeyEmployee"
                            sqlParameter &= ",@KeyEmployee"
                        End If
                        ' OriginalHireDate and AdjustedServiceDate are parsed under the current
                        ' culture when present.
                        If _emp.OriginalHireDate <> "" Then
                            .Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(_emp.OriginalHireDate))
                            sqlColumn &= ",OriginalHireDate"
                            sqlParameter &= ",@OriginalHireDate"
                        End If
                        If _emp.AdjustedServiceDate <> "" Then
                            .Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(_emp.AdjustedServiceDate))
                            sqlColumn &= ",AdjustedServiceDate"
                            sqlParameter &= ",@AdjustedServiceDate"
                        End If
                        ' USCitizen is stored as text when present.
                        If _emp.USCitizen <> "" Then
                            .Parameters.AddWithValue("@USCitizen", _emp.USCitizen)
                            sqlColumn &= ",USCitizen"
                            sqlParameter &= ",@USCitizen"
                        End If
                        If _emp.Ethnicity <> "" Then
                            .Parameters.AddWithValue("@Ethnicity", _emp.Ethnicity)
                            sqlColumn &= ",Ethnicity"
                            sqlParameter &= ",@Ethnicity"
                        End If
                        ' Disabled and OnFile stay text flags, as in the UPDATE.
                        If _emp.Disabled <> "" Then
                            .Parameters.AddWithValue("@Disabled", _emp.Disabled)
                            sqlColumn &= ",Disabled"
                            sqlParameter &= ",@Disabled"
                        End If
                        If _emp.DisabilityDesc <> "" Then
                            .Parameters.AddWithValue("@DisabilityDesc", _emp.DisabilityDesc)
                            sqlColumn &= ",DisabilityDesc"
                            sqlParameter &= ",@DisabilityDesc"
                        End If
                        ' OnFile is listed only when present.
                        If _emp.OnFile <> "" Then
                            .Parameters.AddWithValue("@OnFile", _emp.OnFile)
                            sqlColumn &= ",OnFile"
                            sqlParameter &= ",@OnFile"
                        End If
                        ' WorkAuthExpireDate is parsed when present and omitted otherwise.
                        If _emp.WorkAuthExpireDate <> "" Then
                            .Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(_emp.WorkAuthExpireDate))
                            sqlColumn &= ",WorkAuthExpireDate"
                            sqlParameter &= ",@WorkAuthExpireDate"
                        End If
                        If _emp.USVeteran <> "" Then
                            .Parameters.AddWithValue("@USVeteran", _emp.USVeteran)
                            sqlColumn &= ",USVeteran"
                            sqlParameter &= ",@USVeteran"
                        End If
                        ' MilitaryStatus and PayPeriod are text columns listed only when present.
                        If _emp.MilitaryStatus <> "" Then
                            .Parameters.AddWithValue("@MilitaryStatus", _emp.MilitaryStatus)
                            sqlColumn &= ",MilitaryStatus"
                            sqlParameter &= ",@MilitaryStatus"
                        End If
                        If _emp.PayPeriod <> "" Then
                            .Parameters.AddWithValue("@PayPeriod", _emp.PayPeriod)
                            sqlColumn &= ",PayPeriod"
                            sqlParameter &= ",@PayPeriod"
                        End If
                        ' The class pair is written independently.
                        If _emp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _emp.ClassRef_ListID)
                            sqlColumn &= ",ClassRef_ListID"
                            sqlParameter &= ",@ClassRef_ListID"
                        End If
                        If _emp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _emp.ClassRef_FullName)
                            sqlColumn &= ",ClassRef_FullName"
                            sqlParameter &= ",@ClassRef_FullName"
                        End If
                        ' ClearEarnings and IsUsingTimeDataToCreatePaychecks are converted to
                        ' Boolean and fail on any text other than True or False.
                        If _emp.ClearEarnings <> "" Then
                            .Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(_emp.ClearEarnings))
                            sqlColumn &= ",ClearEarnings"
                            sqlParameter &= ",@ClearEarnings"
                        End If
                        ' A value that cannot be converted stops this employee's INSERT, and the
                        ' Catch logs the statement built so far.
                        If _emp.IsUsingTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(_emp.IsUsingTimeDataToCreatePaychecks))
                            sqlColumn &= ",IsUsingTimeDataToCreatePaychecks"
                            sqlParameter &= ",@IsUsingTimeDataToCreatePaychecks"
                        End If
                        ' UseTimeDataToCreatePaychecks stays text here as well.
                        If _emp.UseTimeDataToCreatePaychecks <> "" Then
                            .Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", _emp.UseTimeDataToCreatePaychecks)
                            sqlColumn &= ",UseTimeDataToCreatePaychecks"
                            sqlParameter &= ",@UseTimeDataToCreatePaychecks"
                        End If
                        ' In the SH_ block, the hour figures are text, the reset flag is Boolean
                        ' and the start date is parsed. Any blank value is left out, including the
                        ' start date and flag that the UPDATE would clear.
                        If _emp.SH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAvailable", _emp.SH_HoursAvailable)
                            sqlColumn &= ",SH_HoursAvailable"
                            sqlParameter &= ",@SH_HoursAvailable"
                        End If
                        If _emp.SH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualPeriod", _emp.SH_AccrualPeriod)
                            sqlColumn &= ",SH_AccrualPeriod"
                            sqlParameter &= ",@SH_AccrualPeriod"
                        End If
                        If _emp.SH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@SH_HoursAccrued", _emp.SH_HoursAccrued)
                            sqlColumn &= ",SH_HoursAccrued"
                            sqlParameter &= ",@SH_HoursAccrued"
                        End If
                        ' SH_MaximumHours is passed as text when present.
                        If _emp.SH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@SH_MaximumHours", _emp.SH_MaximumHours)
                            sqlColumn &= ",SH_MaximumHours"
                            sqlParameter &= ",@SH_MaximumHours"
                        End If
                        ' The reset flag is converted with Convert.ToBoolean, so only True or
                        ' False text gets through.
                        If _emp.SH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(_emp.SH_IsResettingHoursEachNewYear))
                            sqlColumn &= ",SH_IsResettingHoursEachNewYear"
                            sqlParameter &= ",@SH_IsResettingHoursEachNewYear"
                        End If
                        If _emp.SH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@SH_HoursUsed", _emp.SH_HoursUsed)
                            sqlColumn &= ",SH_HoursUsed"
                            sqlParameter &= ",@SH_HoursUsed"
                        End If
                        ' SH_AccrualStartDate is parsed under the current culture when present.
                        If _emp.SH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(_emp.SH_AccrualStartDate))
                            sqlColumn &= ",SH_AccrualStartDate"
                            sqlParameter &= ",@SH_AccrualStartDate"
                        End If
                        ' The VH_ block follows the SH_ block in the INSERT, with the same types
                        ' and the same present-or-omitted rule.
                        If _emp.VH_HoursAvailable <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAvailable", _emp.VH_HoursAvailable)
                            sqlColumn &= ",VH_HoursAvailable"
                            sqlParameter &= ",@VH_HoursAvailable"
                        End If
                        If _emp.VH_AccrualPeriod <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualPeriod", _emp.VH_AccrualPeriod)
                            sqlColumn &= ",VH_AccrualPeriod"
                            sqlParameter &= ",@VH_AccrualPeriod"
                        End If
                        If _emp.VH_HoursAccrued <> "" Then
                            .Parameters.AddWithValue("@VH_HoursAccrued", _emp.VH_HoursAccrued)
                            sqlColumn &= ",VH_HoursAccrued"
                            sqlParameter &= ",@VH_HoursAccrued"
                        End If
                        If _emp.VH_MaximumHours <> "" Then
                            .Parameters.AddWithValue("@VH_MaximumHours", _emp.VH_MaximumHours)
                            sqlColumn &= ",VH_MaximumHours"
                            sqlParameter &= ",@VH_MaximumHours"
                        End If
                        ' The VH_ reset flag is converted to Boolean and left out when blank, the
                        ' same as the SH_ flag in this statement.
                        If _emp.VH_IsResettingHoursEachNewYear <> "" Then
                            .Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(_emp.VH_IsResettingHoursEachNewYear))
                            sqlColumn &= ",VH_IsResettingHoursEachNewYear"
                            sqlParameter &= ",@VH_IsResettingHoursEachNewYear"
                        End If
                        If _emp.VH_HoursUsed <> "" Then
                            .Parameters.AddWithValue("@VH_HoursUsed", _emp.VH_HoursUsed)
                            sqlColumn &= ",VH_HoursUsed"
                            sqlParameter &= ",@VH_HoursUsed"
                        End If
                        ' VH_AccrualStartDate is the last non-custom column.
                        If _emp.VH_AccrualStartDate <> "" Then
                            .Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(_emp.VH_AccrualStartDate))
                            sqlColumn &= ",VH_AccrualStartDate"
                            sqlParameter &= ",@VH_AccrualStartDate"
                        End If
                        ' Custom fields are listed in every INSERT and given NULL when blank, the
                        ' same as the UPDATE treats them.
                        If _emp.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _emp.CustomField1)
                        Else : .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Appended whether or not CustomField1 had a value, which keeps exactly
                        ' fifteen custom field entries in both lists of every INSERT.
                        sqlColumn &= ",CustomField1"
                        ' The placeholder is appended in the same step as the column name, so both
                        ' lists stay aligned by position.
                        sqlParameter &= ",@CustomField1"
                        If _emp.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _emp.CustomField2)
                        Else : .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField2"
                        sqlParameter &= ",@CustomField2"
                        If _emp.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _emp.CustomField3)
                        Else : .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField3"
                        sqlParameter &= ",@CustomField3"
                        If _emp.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _emp.CustomField4)
                        Else : .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField4"
                        sqlParameter &= ",@CustomField4"
                        If _emp.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _emp.CustomField5)
                        Else : .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField5"
                        sqlParameter &= ",@CustomField5"
                        If _emp.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _emp.CustomField6)
                        Else : .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField6"
                        sqlParameter &= ",@CustomField6"
                        If _emp.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _emp.CustomField7)
                        Else : .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField7"
                        sqlParameter &= ",@CustomField7"
                        If _emp.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _emp.CustomField8)
                        Else : .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField8"
                        sqlParameter &= ",@CustomField8"
                        If _emp.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _emp.CustomField9)
                        Else : .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField9"
                        sqlParameter &= ",@CustomField9"
                        If _emp.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _emp.CustomField10)
                        Else : .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField10"
                        sqlParameter &= ",@CustomField10"
                        If _emp.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _emp.CustomField11)
                        Else : .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField11"
                        sqlParameter &= ",@CustomField11"
                        If _emp.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _emp.CustomField12)
                        Else : .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField12"
                        sqlParameter &= ",@CustomField12"
                        If _emp.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _emp.CustomField13)
                        Else : .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField13"
                        sqlParameter &= ",@CustomField13"
                        If _emp.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _emp.CustomField14)
                        Else : .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlColumn &= ",CustomField14"
                        sqlParameter &= ",@CustomField14"
                        If _emp.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _emp.CustomField15)
                        Else : .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' After CustomField15 the INSERT lists at least the fifteen custom
                        ' columns, plus ListID and any non-blank fields before them.
                        sqlColumn &= ",CustomField15"
                        ' This is the last custom placeholder. Only the optional UserData can
                        ' follow it.
                        sqlParameter &= ",@CustomField15"
                        ' UserData is written only here. The UPDATE never assigns it, so an
                        ' existing row keeps its stored UserData however often the employee is
                        ' sent again.
                        If _emp.UserData <> "" Then
                            ' A blank UserData is left out, so the column takes its table default.
                            .Parameters.AddWithValue("@UserData", _emp.UserData)
                            sqlColumn &= ",UserData"
                            sqlParameter &= ",@UserData"
                        End If

                        ' With only ListID and Name set, this gives "INSERT INTO employee (
                        ' ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' @ListID,@Name,@CustomField1,...,@CustomField15 )", that is, 17 columns
                        ' and 17 parameters.
                        sqlExec = sqlExec & sqlColumn & " ) VALUES ( " & sqlParameter & " )"
                        ' The connection is attached only now, after every parameter and the full
                        ' text have been assembled.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' sqlExec keeps this text, so the Catch can log it if the insert throws.
                        .CommandText = sqlExec
                    End With
                    ' An exception here leaves the Try before the increment, so gRowsAdded counts
                    ' only inserts that ran.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposing the command leaves the shared oConnMySQL open for the next
                    ' employee.
                    commandMySQL.Dispose()
                    ' gRowsAdded goes into the same RecordEvent sum as gRowsUpdated.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' Progress is rows added plus rows updated, measured against gtotalRecord. A
                ' failed employee is in neither count, so the figure can end below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' These totals grow only after the employee's own row was written. The child
                ' passes below still visit every employee in the list, including those whose row
                ' failed.
                additionalContactCount = additionalContactCount + _emp.additionalContactList.Count
                ' Each employee's note count is added to the running total used by the notes pass.
                additionalNoteRetCount = additionalNoteRetCount + _emp.AdditionalNotesRetList.Count
                ' Earnings are totalled the same way for the earnings pass.
                earningCount = earningCount + _emp.earningsList.Count

            Catch ex As Exception
                ' The logged statement shows parameter names, not their values, and is empty if
                ' the failure came from the existence check.
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _emp.ListID & ". " & sqlExec & " " & ex.Message, gMyName, False)
                ' The error record receives only ex.Message. The ListID and the statement appear
                ' only in the log line above.
                Call NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
            End Try
        Next

        ' Child tables are written in three separate passes over the list, one per table, after
        ' all employee rows. A cancel between passes can leave an employee's contacts written but
        ' not its notes or earnings.
        If gSupportSubTablesPopulate = True Then
            ' AdditionalContactRef
            For Each _emp As Employee In _employeeList
                ' An employee with no contacts only has the rows already stored for it in
                ' additionalcontactret deleted, in the Else branch below.
                If _emp.additionalContactList.Count > 0 Then
                    ' The Try covers the cancel check, the delete and every contact insert for
                    ' this employee. A failure at any step skips only this employee's remaining
                    ' contacts.
                    Try
                        'Check for Cancel button during Populating database.
                        If gCancel = True Then
                            ' Checked only before an employee that has contacts. Ending here also
                            ' skips the notes and earnings passes.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Called once for this employee, keyed by its ListID, before any of its
                        ' contacts are inserted.
                        DeleteChildRecordFromDB("additionalcontactret", _emp.ListID)

                        ' The event carries the label AdditionalContactRef, while the statements
                        ' below target additionalcontactret. The empty-label event after the loop
                        ' closes it.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        ' The status text uses the same label as ChildTableEvent rather than the
                        ' table name.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' index counts within this employee's list and starts again for the next
                        ' employee. The second ChildRecordEvent argument is the running total from
                        ' the first pass.
                        Dim index As Long = 0
                        ' Contacts are inserted in list order. The delete above has already
                        ' removed this employee's rows, so when every insert succeeds the table
                        ' holds exactly this list for the ListID.
                        For Each _additionalContact As AdditionalContact In _emp.additionalContactList
                            ' Worked example: with two employees holding 3 and 2 contacts, the
                            ' total is 5. The events go (1,5), (2,5), (3,5), then (1,5), (2,5), so
                            ' index never reaches the total unless a single employee has all the
                            ' contacts.
                            index = index + 1
                            ' CInt throws OverflowException for a value outside the Integer range,
                            ' which would end this employee's contacts in the Catch.
                            RaiseEvent ChildRecordEvent(CInt(index), CInt(additionalContactCount))

                            ' Reset for each contact so no column from the previous contact's
                            ' statement carries over.
                            sqlColumn = ""
                            ' Emptied together with sqlColumn, keeping the two lists aligned.
                            sqlParameter = ""

                            ' Insert the record in db
                            sqlExec = "INSERT INTO additionalcontactret ( "
                            ' Each contact is its own statement. An exception part way through
                            ' leaves this employee's earlier contacts in the table and skips the
                            ' rest, and the Catch then moves on to the next employee.
                            commandMySQL = New MySqlCommand
                            ' A new command for each contact, bound to the shared connection only
                            ' after the text is complete.
                            With commandMySQL
                                .Parameters.Clear()

                                ' ContactName is the first column and has no leading comma, so its
                                ' block must stay first.
                                If _additionalContact.ContactName <> "" Then
                                    ' ContactName is stored as text when present.
                                    .Parameters.AddWithValue("@ContactName", _additionalContact.ContactName)
                                    sqlColumn &= "ContactName"
                                    sqlParameter &= "@ContactName"
                                End If
                                ' ContactValue is stored as text when present, independently of
                                ' ContactName.
                                If _additionalContact.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", _additionalContact.ContactValue)
                                    sqlColumn &= ",ContactValue"
                                    sqlParameter &= ",@ContactValue"
                                End If
                                ' PARENT_IDKEY comes from the child object itself, not from
                                ' _emp.ListID, and the column is left out when it is blank.
                                If _additionalContact.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalContact.PARENT_IDKEY)
                                    sqlColumn &= ",PARENT_IDKEY"
                                    sqlParameter &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number, and the column is then left
                                ' out. Any other value is sent as text through ToString.
                                If _additionalContact.SeqNum <> -1 Then
                                    ' ToString sends the number as a string parameter. For
                                    ' example, SeqNum 2 is bound as "2".
                                    .Parameters.AddWithValue("@SeqNum", _additionalContact.SeqNum.ToString)
                                    sqlColumn &= ",SeqNum"
                                    sqlParameter &= ",@SeqNum"
                                End If


                                ' With all four values present this gives "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )".
                                sqlExec = sqlExec & sqlColumn & " ) VALUES ( " & sqlParameter & " )"
                                ' Attached after the column and parameter lists are final, the
                                ' same order the employee statements use.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlExec
                            End With
                            ' Each contact runs as its own statement. Child rows are not counted
                            ' in gRowsAdded or gRowsUpdated.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed after each contact, and the connection stays
                            ' open for the next one.
                            commandMySQL.Dispose()
                        Next
                        ' An empty name tells listeners that this employee's contacts are
                        ' finished. It is not raised when the Catch is taken.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' sqlExec holds the last statement built. If the delete step fails before
                        ' any insert for this employee, that statement belongs to an earlier
                        ' record.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _emp.ListID & ". " & sqlExec & " " & ex.Message, gMyName, False)
                        ' As in the employee Catch, the error record gets only ex.Message. The
                        ' ListID appears only in the log entry.
                        Call NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                Else
                    ' This delete sits outside any Try in this method. An exception from it is not
                    ' caught here, and it ends the method, skipping the remaining contacts and the
                    ' notes and earnings passes.
                    DeleteChildRecordFromDB("additionalcontactret", _emp.ListID)
                End If
            Next


            ' AdditionalNotesRet
            For Each _emp As Employee In _employeeList
                ' Same rule as for contacts: an employee with no notes only has its stored
                ' additionalnotesret rows deleted, in the Else branch below.
                If _emp.AdditionalNotesRetList.Count > 0 Then
                    ' The same structure as the contact pass: one Try per employee, covering the
                    ' cancel check, the delete and the inserts.
                    Try
                        'Check for Cancel button during Populating database.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Ending here leaves the notes of later employees and the whole
                            ' earnings pass unwritten.
                            Exit Sub
                        End If
                        ' Called once for this employee, keyed by its ListID, before any of its
                        ' notes are inserted.
                        DeleteChildRecordFromDB("additionalnotesret", _emp.ListID)

                        ' The event label matches the class name, AdditionalNotesRet, while the
                        ' statements target the additionalnotesret table.
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        ' The status text uses the same label as the event.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        ' index starts again at 0 for each employee, while additionalNoteRetCount
                        ' covers every employee whose row was written.
                        Dim index As Long = 0
                        ' Notes are inserted in list order after this employee's old rows were
                        ' deleted.
                        For Each _additionalNoteRet As AdditionalNotesRet In _emp.AdditionalNotesRetList
                            index = index + 1
                            ' Both values are converted from Long with CInt. A count beyond the
                            ' Integer range throws and ends this employee's notes in the Catch.
                            RaiseEvent ChildRecordEvent(CInt(index), CInt(additionalNoteRetCount))

                            ' Emptied for each note so columns never carry over between
                            ' statements.
                            sqlColumn = ""
                            sqlParameter = ""

                            ' Insert the record in db
                            sqlExec = "INSERT INTO additionalnotesret ( "
                            ' A new command for each note, using the same build order as the
                            ' contact pass.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' NoteID is listed only when present. It goes in as an Integer,
                                ' not as the original text.
                                If _additionalNoteRet.NoteID <> "" Then
                                    ' Integer.Parse throws when NoteID is not a whole number
                                    ' within the Int32 range. That ends this employee's remaining
                                    ' notes, but notes already inserted stay.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(_additionalNoteRet.NoteID))
                                    ' NoteID is the first column, so it has no leading comma.
                                    sqlColumn &= "NoteID"
                                    sqlParameter &= "@NoteID"
                                End If
                                If _additionalNoteRet.DateNote <> "" Then
                                    ' Parsed with the current culture, like the employee dates.
                                    ' Text it cannot read throws and ends this employee's notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(_additionalNoteRet.DateNote))
                                    sqlColumn &= ",DateNote"
                                    sqlParameter &= ",@DateNote"
                                End If
                                ' Notes are stored as text when present.
                                If _additionalNoteRet.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", _additionalNoteRet.Notes)
                                    sqlColumn &= ",Notes"
                                    sqlParameter &= ",@Notes"
                                End If
                                ' PARENT_IDKEY is taken from the note object, as in the contact
                                ' pass, and is left out when blank.
                                If _additionalNoteRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _additionalNoteRet.PARENT_IDKEY)
                                    sqlColumn &= ",PARENT_IDKEY"
                                    sqlParameter &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number and leaves the column out.
                                ' Any other value is sent as text.
                                If _additionalNoteRet.SeqNum <> -1 Then
                                    ' For example, SeqNum 3 is bound as the string "3".
                                    .Parameters.AddWithValue("@SeqNum", _additionalNoteRet.SeqNum.ToString)
                                    sqlColumn &= ",SeqNum"
                                    sqlParameter &= ",@SeqNum"
                                End If


                                ' NoteID is the first column and has no leading comma. With all
                                ' five values present the column list is
                                ' "NoteID,DateNote,Notes,PARENT_IDKEY,SeqNum".
                                sqlExec = sqlExec & sqlColumn & " ) VALUES ( " & sqlParameter & " )"
                                ' The connection is attached once the text is final.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlExec
                            End With
                            ' One insert per note. An exception leaves earlier notes for this
                            ' employee in the table and moves on to the next employee.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' The empty label marks the end of this employee's notes. It is skipped
                        ' when the Catch runs.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' sqlExec may hold a contact statement if the delete failed before any
                        ' note was built.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _emp.ListID & ". " & sqlExec & " " & ex.Message, gMyName, False)
                        ' The error record gets only ex.Message, as in the other passes.
                        Call NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                Else
                    ' Like the contact Else, this delete runs outside a Try, so an exception from
                    ' it ends the method before the earnings pass.
                    DeleteChildRecordFromDB("additionalnotesret", _emp.ListID)
                End If
            Next

            ' EarningsRet
            For Each _emp As Employee In _employeeList
                ' An employee with no earnings is skipped, and its stored earningsret rows are not
                ' touched.
                If _emp.earningsList.Count > 0 Then
                    ' One Try per employee with earnings, covering the cancel check, the delete
                    ' and each insert.
                    Try
                        'Check for Cancel button during Populating database.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Checked before each employee that has earnings. Ending here leaves
                            ' later employees' earnings unwritten, while earlier ones stay.
                            Exit Sub
                        End If
                        ' Called once for this employee, keyed by its ListID, before any of its
                        ' earnings are inserted.
                        DeleteChildRecordFromDB("earningsret", _emp.ListID)

                        ' The label here is Earnings, while the table written is earningsret.
                        RaiseEvent ChildTableEvent("Earnings")
                        RaiseEvent StatusEvent("Sending to database: Earnings")

                        ' index restarts at 0 for each employee.
                        Dim index As Long = 0
                        ' Earnings are inserted in list order after this employee's old rows were
                        ' deleted.
                        For Each _earning As Earnings In _emp.earningsList
                            ' index counts only this employee's earnings, so it can stay below
                            ' earningCount for the whole pass.
                            index = index + 1
                            ' The total passed here is the earnings count summed in the first
                            ' pass, not the size of this employee's list.
                            RaiseEvent ChildRecordEvent(CInt(index), CInt(earningCount))

                            ' Emptied for each earning so the lists start fresh.
                            sqlColumn = ""
                            sqlParameter = ""

                            ' Insert the record in db
                            sqlExec = "INSERT INTO earningsret ( "
                            ' A new command for each earning, built and disposed the same way as
                            ' in the other passes.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' PayrollItemWageRef_ListID is the first column and has no leading
                                ' comma, so its block must stay first.
                                If _earning.PayrollItemWageRef_ListID <> "" Then
                                    ' The wage item ListID is stored as text when present.
                                    .Parameters.AddWithValue("@PayrollItemWageRef_ListID", _earning.PayrollItemWageRef_ListID)
                                    sqlColumn &= "PayrollItemWageRef_ListID"
                                    sqlParameter &= "@PayrollItemWageRef_ListID"
                                End If
                                ' The wage item full name is written independently of its ListID.
                                If _earning.PayrollItemWageRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PayrollItemWageRef_FullName", _earning.PayrollItemWageRef_FullName)
                                    sqlColumn &= ",PayrollItemWageRef_FullName"
                                    sqlParameter &= ",@PayrollItemWageRef_FullName"
                                End If
                                If _earning.Rate <> "" Then
                                    ' Rate and RatePercent are read with Convert.ToDecimal under
                                    ' the current culture. Either column is left out when blank,
                                    ' and unreadable text throws and ends this employee's
                                    ' earnings.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_earning.Rate))
                                    sqlColumn &= ",Rate"
                                    sqlParameter &= ",@Rate"
                                End If
                                If _earning.RatePercent <> "" Then
                                    ' RatePercent is parsed by the same rule as Rate. For example,
                                    ' text that does not parse as a number throws and ends this
                                    ' employee's remaining earnings.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_earning.RatePercent))
                                    sqlColumn &= ",RatePercent"
                                    sqlParameter &= ",@RatePercent"
                                End If
                                ' PARENT_IDKEY comes from the earning object and is left out when
                                ' blank.
                                If _earning.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _earning.PARENT_IDKEY)
                                    sqlColumn &= ",PARENT_IDKEY"
                                    sqlParameter &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number and leaves the column out.
                                ' Any other value is sent as text.
                                If _earning.SeqNum <> -1 Then
                                    ' SeqNum is bound as text through ToString.
                                    .Parameters.AddWithValue("@SeqNum", _earning.SeqNum.ToString)
                                    sqlColumn &= ",SeqNum"
                                    sqlParameter &= ",@SeqNum"
                                End If


                                ' With every value present this gives "INSERT INTO earningsret (
                                ' PayrollItemWageRef_ListID,PayrollItemWageRef_FullName,Rate,RatePercent,PARENT_IDKEY,SeqNum
                                ' ) VALUES ( ... )", with the parameters in the same six
                                ' positions.
                                sqlExec = sqlExec & sqlColumn & " ) VALUES ( " & sqlParameter & " )"
                                ' The connection is attached after the statement text is final.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlExec
                            End With
                            ' One insert per earning. Earlier earnings for this employee stay if a
                            ' later one throws.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' The empty label closes this employee's earnings. It is not raised when
                        ' the Catch runs.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' sqlExec may hold a statement from the notes pass if the delete failed
                        ' first.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & _emp.ListID & ". " & sqlExec & " " & ex.Message, gMyName, False)
                        ' The error record gets only ex.Message. The ListID is recorded only in
                        ' the log line above.
                        Call NewError(TableNameQB, "Populating MySQL Server db", ex.Message, "")
                    End Try
                End If
            Next

        End If

    End Sub

#End Region 'Database Populate Methods

#End Region 'Private Methods

End Class
