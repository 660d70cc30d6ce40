Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Partial Public Class Employees

	''' <summary>
	''' Writes each employee to the employee table, updating rows whose ListID already exists and
	''' inserting the rest. When gSupportSubTablesPopulate is set, it then rebuilds the contact,
	''' note and earnings rows. An empty list writes nothing and raises no events.
	''' </summary>
	Private Sub AccessPopulate(ByVal _employeeList As List(Of Employee))
		Dim tmpSQLStmt = ""
		' insertSQL is shared by the employee UPDATE or INSERT and by every child INSERT in the
		' passes below, and each Catch logs whatever text it holds at that moment.
		Dim insertSQL As String = ""
		' columns and values grow side by side, one column name and one matching placeholder per
		' field written, and both are emptied before each INSERT is built.
		Dim columns As String = ""
		Dim values As String = ""
		' ExecuteScalar returns Object, so the count is kept as Object. Option Strict Off lets the
		' > 0 test below compare it late-bound.
		Dim totalRecord As Object = 0

		' Totals of child entries are summed in the main loop and then passed as the denominator
		' of ChildRecordEvent.
		Dim totalAdditionalContactCount As Long = 0
		Dim totalAdditionalNotesCount As Long = 0
		' These totals are added to only after an employee's own row has been written. Children of
		' an employee whose row failed are therefore not counted, although the child passes below
		' still write them.
		Dim totalEarningsCount As Long = 0

		'Create INSERT statement from QuickBooks response
		For Each qbrecord In _employeeList
			' Each record has its own Try, so a failure is logged and the loop moves on to the
			' next record. An exception thrown while parameters are being built happens before
			' ExecuteNonQuery, so nothing is written for that employee.
			Try
				' Cancellation is checked once before each record. Exit Sub also skips all three
				' child-table passes, so child rows are not written for any employee after a
				' cancel here.
				If gCancel = True Then
					' Rows already written for earlier employees stay in the database, since
					' nothing here undoes them, and gCancel is not cleared by this method.
					RaiseEvent CancelEvent()
					Exit Sub
				End If

				' This counts records attempted, including ones that later fail.
				gRecordSent = gRecordSent + 1

				' Resetting here means a failure during the lookup logs an empty statement rather
				' than the previous record's SQL.
				insertSQL = "" 'Reset variable
				' Every employee raises the same status text. The numeric progress for the
				' employee table comes from RecordEvent further down.
				RaiseEvent StatusEvent("Sending to database: Employee")

				'Check if record exist
				If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
					' When none of the three flags holds, no query runs and totalRecord keeps its
					' earlier value. It starts at 0, which sends the record to the INSERT path.
					tmpSQLStmt = "SELECT COUNT(*) FROM employee WHERE ListID = @ListID"
					commandAccess = New OleDb.OleDbCommand(tmpSQLStmt, oConnAccess)
					' OLE DB binds parameters by position, not by name; the @ names only label
					' them. Each AddWithValue must come in the same order as its placeholder
					' appears in the SQL text, here and in every statement below, or values land
					' in the wrong columns.
					commandAccess.Parameters.AddWithValue("@ListID", qbrecord.ListID)
					' COUNT(*) returns 0 when no row has this ListID, and that 0 selects the
					' INSERT branch below. One or more selects the UPDATE.
					totalRecord = commandAccess.ExecuteScalar()
					' The count command is disposed at once, so commandAccess can be reassigned to
					' the write command that follows.
					commandAccess.Dispose()
				End If

				' Any count above 0 takes the update path, including 2 or more. The WHERE clause
				' then rewrites every row that carries this ListID.
				If totalRecord > 0 Then
					' Items are appended as name=@name pairs. With EditSequence, Name and IsActive
					' empty, the text begins "UPDATE employee Set
					' TimeCreated=@TimeCreated,TimeModified=@TimeModified,Salutation=@Salutation"
					' and ends with " WHERE ListID=@ListID".
					insertSQL = "UPDATE employee Set "
					commandAccess = New OleDb.OleDbCommand()
					With commandAccess
						.Parameters.Clear()

						' TimeCreated is the only SET item written without a leading comma, and
						' every later item prepends one, so it has to stay first in the list. An
						' empty TimeCreated is set to itself, so the list still starts correctly.
						If qbrecord.TimeCreated <> "" Then
							' Convert.ToDateTime parses using the current thread culture. Text it
							' cannot read throws FormatException into the Catch below.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbrecord.TimeCreated))
							' The parameter and its text are added in the same branch, so
							' parameter order and placeholder order cannot drift apart for this
							' field.
							insertSQL = insertSQL & "TimeCreated=@TimeCreated"
						Else
							insertSQL = insertSQL & "TimeCreated=TimeCreated"
						End If

						' TimeModified, EditSequence, Name and IsActive have no Else. An empty
						' value leaves them out of the SET list, and the stored column is not
						' touched.
						If qbrecord.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbrecord.TimeModified))
							insertSQL = insertSQL & ",TimeModified=@TimeModified"
						End If

						If qbrecord.EditSequence <> "" Then
							' EditSequence is bound as the string it arrived as, with no
							' conversion.
							.Parameters.AddWithValue("@EditSequence", qbrecord.EditSequence)
							insertSQL = insertSQL & ",EditSequence=@EditSequence"
						End If

						' VB's <> treats a Nothing string the same as "", so a field that was
						' never set takes the empty branch everywhere in this method.
						If qbrecord.Name <> "" Then
							.Parameters.AddWithValue("@Name", qbrecord.Name)
							insertSQL = insertSQL & ",Name=@Name"
						End If

						If qbrecord.IsActive <> "" Then
							' Convert.ToBoolean on a string accepts only "true" or "false",
							' ignoring case and surrounding spaces. Text such as "1" or "Y" throws
							' FormatException.
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbrecord.IsActive))
							insertSQL = insertSQL & ",IsActive=@IsActive"
						End If

						' From here the UPDATE splits fields into two kinds. Fields with an Else
						' branch are always in the SET list, so an empty source value writes NULL
						' over the stored one. That makes 76 such items, from Salutation through
						' CustomField15. The 18 fields without an Else are left out when empty, so
						' their stored values stay as they are. UserData never appears in the SET
						' list. An UPDATE therefore binds between 77 and 95 parameters, counting
						' @ListID.
						If qbrecord.Salutation <> "" Then
							' Salutation is the first field that is written on every update, bound
							' as NULL when empty.
							.Parameters.AddWithValue("@Salutation", qbrecord.Salutation)
						Else
							.Parameters.AddWithValue("@Salutation", Convert.DBNull)
						End If
						' The append sits outside the If, so the placeholder is written in both
						' branches and matches the single parameter either branch adds.
						insertSQL = insertSQL & ",Salutation=@Salutation"

						If qbrecord.FirstName <> "" Then
							.Parameters.AddWithValue("@FirstName", qbrecord.FirstName)
						Else
							.Parameters.AddWithValue("@FirstName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",FirstName=@FirstName"

						If qbrecord.MiddleName <> "" Then
							.Parameters.AddWithValue("@MiddleName", qbrecord.MiddleName)
						Else
							.Parameters.AddWithValue("@MiddleName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",MiddleName=@MiddleName"

						If qbrecord.LastName <> "" Then
							.Parameters.AddWithValue("@LastName", qbrecord.LastName)
						Else
							.Parameters.AddWithValue("@LastName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",LastName=@LastName"

						If qbrecord.Suffix <> "" Then
							.Parameters.AddWithValue("@Suffix", qbrecord.Suffix)
						Else
							.Parameters.AddWithValue("@Suffix", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Suffix=@Suffix"

						If qbrecord.JobTitle <> "" Then
							.Parameters.AddWithValue("@JobTitle", qbrecord.JobTitle)
						Else
							.Parameters.AddWithValue("@JobTitle", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",JobTitle=@JobTitle"

						If qbrecord.SupervisorRef_ListID <> "" Then
							.Parameters.AddWithValue("@SupervisorRef_ListID", qbrecord.SupervisorRef_ListID)
						Else
							.Parameters.AddWithValue("@SupervisorRef_ListID", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SupervisorRef_ListID=@SupervisorRef_ListID"

						If qbrecord.SupervisorRef_FullName <> "" Then
							.Parameters.AddWithValue("@SupervisorRef_FullName", qbrecord.SupervisorRef_FullName)
						Else
							.Parameters.AddWithValue("@SupervisorRef_FullName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SupervisorRef_FullName=@SupervisorRef_FullName"

						If qbrecord.Department <> "" Then
							' Department, like the name parts above, is bound as plain text with
							' no conversion.
							.Parameters.AddWithValue("@Department", qbrecord.Department)
						Else
							.Parameters.AddWithValue("@Department", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Department=@Department"

						If qbrecord.Description <> "" Then
							.Parameters.AddWithValue("@Description", qbrecord.Description)
						Else
							.Parameters.AddWithValue("@Description", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Description=@Description"

						If qbrecord.TargetBonus <> "" Then
							' Convert.ToDecimal follows the current culture. Under a culture that
							' uses "." as the group separator, "12.50" parses as 1250.
							.Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(qbrecord.TargetBonus))
							insertSQL = insertSQL & ",TargetBonus=@TargetBonus"
						End If

						' An empty address part writes NULL over the stored one. An address that
						' has lost its second line at the source loses it here too.
						If qbrecord.EmployeeAddress_Addr1 <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Addr1", qbrecord.EmployeeAddress_Addr1)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_Addr1", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_Addr1=@EmployeeAddress_Addr1"

						If qbrecord.EmployeeAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Addr2", qbrecord.EmployeeAddress_Addr2)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_Addr2", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_Addr2=@EmployeeAddress_Addr2"

						If qbrecord.EmployeeAddress_City <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_City", qbrecord.EmployeeAddress_City)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_City", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_City=@EmployeeAddress_City"

						If qbrecord.EmployeeAddress_State <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_State", qbrecord.EmployeeAddress_State)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_State", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_State=@EmployeeAddress_State"

						If qbrecord.EmployeeAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_PostalCode", qbrecord.EmployeeAddress_PostalCode)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_PostalCode", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_PostalCode=@EmployeeAddress_PostalCode"

						If qbrecord.EmployeeAddress_Country <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Country", qbrecord.EmployeeAddress_Country)
						Else
							.Parameters.AddWithValue("@EmployeeAddress_Country", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeAddress_Country=@EmployeeAddress_Country"

						If qbrecord.PrintAs <> "" Then
							.Parameters.AddWithValue("@PrintAs", qbrecord.PrintAs)
						Else
							.Parameters.AddWithValue("@PrintAs", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",PrintAs=@PrintAs"

						' The phone, mobile, pager, fax and email fields are bound as plain text,
						' with no length or format check in this method.
						If qbrecord.Phone <> "" Then
							.Parameters.AddWithValue("@Phone", qbrecord.Phone)
						Else
							.Parameters.AddWithValue("@Phone", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Phone=@Phone"

						If qbrecord.Mobile <> "" Then
							.Parameters.AddWithValue("@Mobile", qbrecord.Mobile)
						Else
							.Parameters.AddWithValue("@Mobile", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Mobile=@Mobile"

						If qbrecord.Pager <> "" Then
							.Parameters.AddWithValue("@Pager", qbrecord.Pager)
						Else
							.Parameters.AddWithValue("@Pager", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Pager=@Pager"

						If qbrecord.PagerPIN <> "" Then
							.Parameters.AddWithValue("@PagerPIN", qbrecord.PagerPIN)
						Else
							.Parameters.AddWithValue("@PagerPIN", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",PagerPIN=@PagerPIN"

						If qbrecord.AltPhone <> "" Then
							.Parameters.AddWithValue("@AltPhone", qbrecord.AltPhone)
						Else
							.Parameters.AddWithValue("@AltPhone", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",AltPhone=@AltPhone"

						If qbrecord.Fax <> "" Then
							.Parameters.AddWithValue("@Fax", qbrecord.Fax)
						Else
							.Parameters.AddWithValue("@Fax", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Fax=@Fax"

						If qbrecord.SSN <> "" Then
							.Parameters.AddWithValue("@SSN", qbrecord.SSN)
						Else
							.Parameters.AddWithValue("@SSN", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SSN=@SSN"

						If qbrecord.Email <> "" Then
							.Parameters.AddWithValue("@Email", qbrecord.Email)
						Else
							.Parameters.AddWithValue("@Email", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Email=@Email"

						If qbrecord.EmployeeType <> "" Then
							.Parameters.AddWithValue("@EmployeeType", qbrecord.EmployeeType)
						Else
							.Parameters.AddWithValue("@EmployeeType", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmployeeType=@EmployeeType"

						If qbrecord.Gender <> "" Then
							.Parameters.AddWithValue("@Gender", qbrecord.Gender)
						Else
							.Parameters.AddWithValue("@Gender", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Gender=@Gender"

						' HiredDate, ReleasedDate and BirthDate use the same culture-dependent
						' Convert.ToDateTime as TimeCreated. A single unreadable date fails the
						' whole UPDATE for this employee before anything is sent.
						If qbrecord.HiredDate <> "" Then
							.Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(qbrecord.HiredDate))
							insertSQL = insertSQL & ",HiredDate=@HiredDate"
						End If

						If qbrecord.ReleasedDate <> "" Then
							.Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(qbrecord.ReleasedDate))
							insertSQL = insertSQL & ",ReleasedDate=@ReleasedDate"
						End If

						If qbrecord.BirthDate <> "" Then
							.Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(qbrecord.BirthDate))
							insertSQL = insertSQL & ",BirthDate=@BirthDate"
						End If

						If qbrecord.AccountNumber <> "" Then
							.Parameters.AddWithValue("@AccountNumber", qbrecord.AccountNumber)
						Else
							.Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",AccountNumber=@AccountNumber"

						If qbrecord.Notes <> "" Then
							.Parameters.AddWithValue("@Notes", qbrecord.Notes)
						Else
							.Parameters.AddWithValue("@Notes", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Notes=@Notes"

						If qbrecord.BillingRateRef_ListID <> "" Then
							.Parameters.AddWithValue("@BillingRateRef_ListID", qbrecord.BillingRateRef_ListID)
						Else
							.Parameters.AddWithValue("@BillingRateRef_ListID", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",BillingRateRef_ListID=@BillingRateRef_ListID"

						If qbrecord.BillingRateRef_FullName <> "" Then
							.Parameters.AddWithValue("@BillingRateRef_FullName", qbrecord.BillingRateRef_FullName)
						Else
							.Parameters.AddWithValue("@BillingRateRef_FullName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",BillingRateRef_FullName=@BillingRateRef_FullName"

						If qbrecord.EmergContactPrimaryName <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryName", qbrecord.EmergContactPrimaryName)
						Else
							.Parameters.AddWithValue("@EmergContactPrimaryName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactPrimaryName=@EmergContactPrimaryName"

						If qbrecord.EmergContactPrimaryValue <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryValue", qbrecord.EmergContactPrimaryValue)
						Else
							.Parameters.AddWithValue("@EmergContactPrimaryValue", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactPrimaryValue=@EmergContactPrimaryValue"

						If qbrecord.EmergContactPrimaryRelation <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryRelation", qbrecord.EmergContactPrimaryRelation)
						Else
							.Parameters.AddWithValue("@EmergContactPrimaryRelation", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactPrimaryRelation=@EmergContactPrimaryRelation"

						If qbrecord.EmergContactSecondaryName <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryName", qbrecord.EmergContactSecondaryName)
						Else
							.Parameters.AddWithValue("@EmergContactSecondaryName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactSecondaryName=@EmergContactSecondaryName"

						If qbrecord.EmergContactSecondaryValue <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryValue", qbrecord.EmergContactSecondaryValue)
						Else
							.Parameters.AddWithValue("@EmergContactSecondaryValue", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactSecondaryValue=@EmergContactSecondaryValue"

						If qbrecord.EmergContactSecondaryRelation <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryRelation", qbrecord.EmergContactSecondaryRelation)
						Else
							.Parameters.AddWithValue("@EmergContactSecondaryRelation", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",EmergContactSecondaryRelation=@EmergContactSecondaryRelation"

						If qbrecord.PartOrFullTime <> "" Then
							.Parameters.AddWithValue("@PartOrFullTime", qbrecord.PartOrFullTime)
						Else
							.Parameters.AddWithValue("@PartOrFullTime", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",PartOrFullTime=@PartOrFullTime"

						' Exempt, KeyEmployee, USCitizen, Disabled, OnFile and USVeteran are bound
						' as the raw string. IsActive and ClearEarnings, by contrast, go through
						' Convert.ToBoolean.
						If qbrecord.Exempt <> "" Then
							.Parameters.AddWithValue("@Exempt", qbrecord.Exempt)
						Else
							.Parameters.AddWithValue("@Exempt", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Exempt=@Exempt"

						If qbrecord.KeyEmployee <> "" Then
							.Parameters.AddWithValue("@KeyEmployee", qbrecord.KeyEmployee)
						Else
							.Parameters.AddWithValue("@KeyEmployee", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",KeyEmployee=@KeyEmployee"

						If qbrecord.OriginalHireDate <> "" Then
							' OriginalHireDate, AdjustedServiceDate and WorkAuthExpireDate follow
							' the other dates: parsed when set, and left out of the SET list when
							' empty.
							.Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(qbrecord.OriginalHireDate))
							insertSQL = insertSQL & ",OriginalHireDate=@OriginalHireDate"
						End If

						If qbrecord.AdjustedServiceDate <> "" Then
							.Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(qbrecord.AdjustedServiceDate))
							insertSQL = insertSQL & ",AdjustedServiceDate=@AdjustedServiceDate"
						End If

						If qbrecord.USCitizen <> "" Then
							.Parameters.AddWithValue("@USCitizen", qbrecord.USCitizen)
						Else
							.Parameters.AddWithValue("@USCitizen", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",USCitizen=@USCitizen"

						If qbrecord.Ethnicity <> "" Then
							.Parameters.AddWithValue("@Ethnicity", qbrecord.Ethnicity)
						Else
							.Parameters.AddWithValue("@Ethnicity", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Ethnicity=@Ethnicity"

						If qbrecord.Disabled <> "" Then
							.Parameters.AddWithValue("@Disabled", qbrecord.Disabled)
						Else
							.Parameters.AddWithValue("@Disabled", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",Disabled=@Disabled"

						If qbrecord.DisabilityDesc <> "" Then
							.Parameters.AddWithValue("@DisabilityDesc", qbrecord.DisabilityDesc)
						Else
							.Parameters.AddWithValue("@DisabilityDesc", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",DisabilityDesc=@DisabilityDesc"

						If qbrecord.OnFile <> "" Then
							.Parameters.AddWithValue("@OnFile", qbrecord.OnFile)
						Else
							.Parameters.AddWithValue("@OnFile", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",OnFile=@OnFile"

						If qbrecord.WorkAuthExpireDate <> "" Then
							.Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(qbrecord.WorkAuthExpireDate))
							insertSQL = insertSQL & ",WorkAuthExpireDate=@WorkAuthExpireDate"
						End If

						If qbrecord.USVeteran <> "" Then
							.Parameters.AddWithValue("@USVeteran", qbrecord.USVeteran)
						Else
							.Parameters.AddWithValue("@USVeteran", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",USVeteran=@USVeteran"

						If qbrecord.MilitaryStatus <> "" Then
							.Parameters.AddWithValue("@MilitaryStatus", qbrecord.MilitaryStatus)
						Else
							.Parameters.AddWithValue("@MilitaryStatus", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",MilitaryStatus=@MilitaryStatus"

						' PayPeriod and the class reference are bound as text and become NULL when
						' empty.
						If qbrecord.PayPeriod <> "" Then
							.Parameters.AddWithValue("@PayPeriod", qbrecord.PayPeriod)
						Else
							.Parameters.AddWithValue("@PayPeriod", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",PayPeriod=@PayPeriod"

						If qbrecord.ClassRef_ListID <> "" Then
							.Parameters.AddWithValue("@ClassRef_ListID", qbrecord.ClassRef_ListID)
						Else
							.Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",ClassRef_ListID=@ClassRef_ListID"

						If qbrecord.ClassRef_FullName <> "" Then
							.Parameters.AddWithValue("@ClassRef_FullName", qbrecord.ClassRef_FullName)
						Else
							.Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",ClassRef_FullName=@ClassRef_FullName"

						If qbrecord.ClearEarnings <> "" Then
							' ClearEarnings uses the same Convert.ToBoolean as IsActive, so "true"
							' or "False" works and "1" throws.
							.Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(qbrecord.ClearEarnings))
							insertSQL = insertSQL & ",ClearEarnings=@ClearEarnings"
						End If

						If qbrecord.IsUsingTimeDataToCreatePaychecks <> "" Then
							.Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(qbrecord.IsUsingTimeDataToCreatePaychecks))
							insertSQL = insertSQL & ",IsUsingTimeDataToCreatePaychecks=@IsUsingTimeDataToCreatePaychecks"
						End If

						' UseTimeDataToCreatePaychecks is bound as text and gets NULL when empty.
						' IsUsingTimeDataToCreatePaychecks above is converted to Boolean and is
						' left unchanged when empty.
						If qbrecord.UseTimeDataToCreatePaychecks <> "" Then
							.Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", qbrecord.UseTimeDataToCreatePaychecks)
						Else
							.Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",UseTimeDataToCreatePaychecks=@UseTimeDataToCreatePaychecks"

						If qbrecord.SH_HoursAvailable <> "" Then
							' The hours fields are passed as the raw string. Any conversion to the
							' column's type happens in the database, not here.
							.Parameters.AddWithValue("@SH_HoursAvailable", qbrecord.SH_HoursAvailable)
						Else
							.Parameters.AddWithValue("@SH_HoursAvailable", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SH_HoursAvailable=@SH_HoursAvailable"

						If qbrecord.SH_AccrualPeriod <> "" Then
							.Parameters.AddWithValue("@SH_AccrualPeriod", qbrecord.SH_AccrualPeriod)
						Else
							.Parameters.AddWithValue("@SH_AccrualPeriod", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SH_AccrualPeriod=@SH_AccrualPeriod"

						If qbrecord.SH_HoursAccrued <> "" Then
							.Parameters.AddWithValue("@SH_HoursAccrued", qbrecord.SH_HoursAccrued)
						Else
							.Parameters.AddWithValue("@SH_HoursAccrued", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SH_HoursAccrued=@SH_HoursAccrued"

						If qbrecord.SH_MaximumHours <> "" Then
							.Parameters.AddWithValue("@SH_MaximumHours", qbrecord.SH_MaximumHours)
						Else
							.Parameters.AddWithValue("@SH_MaximumHours", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SH_MaximumHours=@SH_MaximumHours"

						If qbrecord.SH_IsResettingHoursEachNewYear <> "" Then
							' The two IsResettingHoursEachNewYear flags are the only Boolean hour
							' fields. Having no Else, each keeps its stored value when the source
							' is empty.
							.Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(qbrecord.SH_IsResettingHoursEachNewYear))
							insertSQL = insertSQL & ",SH_IsResettingHoursEachNewYear=@SH_IsResettingHoursEachNewYear"
						End If

						If qbrecord.SH_HoursUsed <> "" Then
							.Parameters.AddWithValue("@SH_HoursUsed", qbrecord.SH_HoursUsed)
						Else
							.Parameters.AddWithValue("@SH_HoursUsed", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",SH_HoursUsed=@SH_HoursUsed"

						If qbrecord.SH_AccrualStartDate <> "" Then
							' The accrual start dates follow the other date fields: parsed with
							' the current culture when set, and left out when empty.
							.Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(qbrecord.SH_AccrualStartDate))
							insertSQL = insertSQL & ",SH_AccrualStartDate=@SH_AccrualStartDate"
						End If

						' The VH_ block repeats the SH_ block field for field, in the same order
						' and with the same conversions. An edit to one usually belongs in the
						' other.
						If qbrecord.VH_HoursAvailable <> "" Then
							.Parameters.AddWithValue("@VH_HoursAvailable", qbrecord.VH_HoursAvailable)
						Else
							.Parameters.AddWithValue("@VH_HoursAvailable", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",VH_HoursAvailable=@VH_HoursAvailable"

						If qbrecord.VH_AccrualPeriod <> "" Then
							.Parameters.AddWithValue("@VH_AccrualPeriod", qbrecord.VH_AccrualPeriod)
						Else
							.Parameters.AddWithValue("@VH_AccrualPeriod", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",VH_AccrualPeriod=@VH_AccrualPeriod"

						If qbrecord.VH_HoursAccrued <> "" Then
							.Parameters.AddWithValue("@VH_HoursAccrued", qbrecord.VH_HoursAccrued)
						Else
							.Parameters.AddWithValue("@VH_HoursAccrued", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",VH_HoursAccrued=@VH_HoursAccrued"

						If qbrecord.VH_MaximumHours <> "" Then
							.Parameters.AddWithValue("@VH_MaximumHours", qbrecord.VH_MaximumHours)
						Else
							.Parameters.AddWithValue("@VH_MaximumHours", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",VH_MaximumHours=@VH_MaximumHours"

						If qbrecord.VH_IsResettingHoursEachNewYear <> "" Then
							.Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(qbrecord.VH_IsResettingHoursEachNewYear))
							insertSQL = insertSQL & ",VH_IsResettingHoursEachNewYear=@VH_IsResettingHoursEachNewYear"
						End If

						If qbrecord.VH_HoursUsed <> "" Then
							.Parameters.AddWithValue("@VH_HoursUsed", qbrecord.VH_HoursUsed)
						Else
							.Parameters.AddWithValue("@VH_HoursUsed", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",VH_HoursUsed=@VH_HoursUsed"

						If qbrecord.VH_AccrualStartDate <> "" Then
							.Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(qbrecord.VH_AccrualStartDate))
							insertSQL = insertSQL & ",VH_AccrualStartDate=@VH_AccrualStartDate"
						End If

						' Each custom field is written on every update, so clearing a custom field
						' at the source sets the stored value to NULL.
						If qbrecord.CustomField1 <> "" Then
							.Parameters.AddWithValue("@CustomField1", qbrecord.CustomField1)
						Else
							.Parameters.AddWithValue("@CustomField1", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField1=@CustomField1"

						If qbrecord.CustomField2 <> "" Then
							.Parameters.AddWithValue("@CustomField2", qbrecord.CustomField2)
						Else
							.Parameters.AddWithValue("@CustomField2", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField2=@CustomField2"

						If qbrecord.CustomField3 <> "" Then
							.Parameters.AddWithValue("@CustomField3", qbrecord.CustomField3)
						Else
							.Parameters.AddWithValue("@CustomField3", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField3=@CustomField3"

						If qbrecord.CustomField4 <> "" Then
							.Parameters.AddWithValue("@CustomField4", qbrecord.CustomField4)
						Else
							.Parameters.AddWithValue("@CustomField4", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField4=@CustomField4"

						If qbrecord.CustomField5 <> "" Then
							.Parameters.AddWithValue("@CustomField5", qbrecord.CustomField5)
						Else
							.Parameters.AddWithValue("@CustomField5", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField5=@CustomField5"

						If qbrecord.CustomField6 <> "" Then
							.Parameters.AddWithValue("@CustomField6", qbrecord.CustomField6)
						Else
							.Parameters.AddWithValue("@CustomField6", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField6=@CustomField6"

						If qbrecord.CustomField7 <> "" Then
							.Parameters.AddWithValue("@CustomField7", qbrecord.CustomField7)
						Else
							.Parameters.AddWithValue("@CustomField7", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField7=@CustomField7"

						If qbrecord.CustomField8 <> "" Then
							.Parameters.AddWithValue("@CustomField8", qbrecord.CustomField8)
						Else
							.Parameters.AddWithValue("@CustomField8", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField8=@CustomField8"

						If qbrecord.CustomField9 <> "" Then
							.Parameters.AddWithValue("@CustomField9", qbrecord.CustomField9)
						Else
							.Parameters.AddWithValue("@CustomField9", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField9=@CustomField9"

						If qbrecord.CustomField10 <> "" Then
							.Parameters.AddWithValue("@CustomField10", qbrecord.CustomField10)
						Else
							.Parameters.AddWithValue("@CustomField10", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField10=@CustomField10"

						If qbrecord.CustomField11 <> "" Then
							.Parameters.AddWithValue("@CustomField11", qbrecord.CustomField11)
						Else
							.Parameters.AddWithValue("@CustomField11", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField11=@CustomField11"

						If qbrecord.CustomField12 <> "" Then
							.Parameters.AddWithValue("@CustomField12", qbrecord.CustomField12)
						Else
							.Parameters.AddWithValue("@CustomField12", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField12=@CustomField12"

						If qbrecord.CustomField13 <> "" Then
							.Parameters.AddWithValue("@CustomField13", qbrecord.CustomField13)
						Else
							.Parameters.AddWithValue("@CustomField13", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField13=@CustomField13"

						If qbrecord.CustomField14 <> "" Then
							.Parameters.AddWithValue("@CustomField14", qbrecord.CustomField14)
						Else
							.Parameters.AddWithValue("@CustomField14", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField14=@CustomField14"

						If qbrecord.CustomField15 <> "" Then
							.Parameters.AddWithValue("@CustomField15", qbrecord.CustomField15)
						Else
							.Parameters.AddWithValue("@CustomField15", Convert.DBNull)
						End If
						insertSQL = insertSQL & ",CustomField15=@CustomField15"

						' The WHERE clause is appended last, and @ListID is added last to match
						' its position in the text.
						If qbrecord.ListID <> "" Then
							' @ListID is the last parameter added, matching its place at the end
							' of the text after every SET item.
							.Parameters.AddWithValue("@ListID", qbrecord.ListID)
							insertSQL = insertSQL & " WHERE ListID=@ListID"
						End If

						' The command is created without a connection; it gets one only after the
						' statement text is complete.
						.Connection = oConnAccess
						.CommandType = CommandType.Text
						'------------------------------------------
						.CommandText = insertSQL
						'------------------------------------------
					End With

					' The affected-row count is not read. gRowsUpdated rises by one per statement,
					' however many rows the WHERE matched.
					commandAccess.ExecuteNonQuery()
					commandAccess.Dispose()

					' gRowsUpdated is a global that this method adds to but does not reset, so it
					' continues from the value it had when the method was called.
					GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1

				Else
					' Emptying both lists per record stops the previous employee's columns from
					' being carried into this INSERT.
					columns = ""
					values = ""
					insertSQL = "INSERT INTO employee ( "
					commandAccess = New OleDb.OleDbCommand()
					With commandAccess
						.Parameters.Clear()
						If qbrecord.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", qbrecord.ListID)
							' ListID is the only column written without a leading comma, so it has
							' to stay first. Each later column prepends its own comma.
							columns &= "ListID"
							values &= "@ListID"
						End If

						If qbrecord.TimeCreated <> "" Then
							' From here each field is checked in the same order as in the UPDATE.
							' An empty value is simply left out of the column list rather than
							' bound as NULL, so the table default applies.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbrecord.TimeCreated))
							columns &= ",TimeCreated"
							values &= ",@TimeCreated"
						End If

						If qbrecord.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbrecord.TimeModified))
							columns &= ",TimeModified"
							values &= ",@TimeModified"
						End If

						If qbrecord.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", qbrecord.EditSequence)
							columns &= ",EditSequence"
							values &= ",@EditSequence"
						End If

						If qbrecord.Name <> "" Then
							.Parameters.AddWithValue("@Name", qbrecord.Name)
							columns &= ",Name"
							values &= ",@Name"
						End If

						If qbrecord.IsActive <> "" Then
							' IsActive is converted to Boolean here as in the UPDATE, so the same
							' text that fails there fails here.
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbrecord.IsActive))
							columns &= ",IsActive"
							values &= ",@IsActive"
						End If

						If qbrecord.Salutation <> "" Then
							.Parameters.AddWithValue("@Salutation", qbrecord.Salutation)
							columns &= ",Salutation"
							values &= ",@Salutation"
						End If

						If qbrecord.FirstName <> "" Then
							.Parameters.AddWithValue("@FirstName", qbrecord.FirstName)
							columns &= ",FirstName"
							values &= ",@FirstName"
						End If

						If qbrecord.MiddleName <> "" Then
							.Parameters.AddWithValue("@MiddleName", qbrecord.MiddleName)
							columns &= ",MiddleName"
							values &= ",@MiddleName"
						End If

						If qbrecord.LastName <> "" Then
							.Parameters.AddWithValue("@LastName", qbrecord.LastName)
							columns &= ",LastName"
							values &= ",@LastName"
						End If

						If qbrecord.Suffix <> "" Then
							.Parameters.AddWithValue("@Suffix", qbrecord.Suffix)
							columns &= ",Suffix"
							values &= ",@Suffix"
						End If

						If qbrecord.JobTitle <> "" Then
							.Parameters.AddWithValue("@JobTitle", qbrecord.JobTitle)
							columns &= ",JobTitle"
							values &= ",@JobTitle"
						End If

						If qbrecord.SupervisorRef_ListID <> "" Then
							.Parameters.AddWithValue("@SupervisorRef_ListID", qbrecord.SupervisorRef_ListID)
							columns &= ",SupervisorRef_ListID"
							values &= ",@SupervisorRef_ListID"
						End If

						If qbrecord.SupervisorRef_FullName <> "" Then
							.Parameters.AddWithValue("@SupervisorRef_FullName", qbrecord.SupervisorRef_FullName)
							columns &= ",SupervisorRef_FullName"
							values &= ",@SupervisorRef_FullName"
						End If

						If qbrecord.Department <> "" Then
							.Parameters.AddWithValue("@Department", qbrecord.Department)
							columns &= ",Department"
							values &= ",@Department"
						End If

						If qbrecord.Description <> "" Then
							.Parameters.AddWithValue("@Description", qbrecord.Description)
							columns &= ",Description"
							values &= ",@Description"
						End If

						If qbrecord.TargetBonus <> "" Then
							' TargetBonus is converted with Convert.ToDecimal exactly as in the
							' UPDATE path, with the same culture dependence.
							.Parameters.AddWithValue("@TargetBonus", Convert.ToDecimal(qbrecord.TargetBonus))
							columns &= ",TargetBonus"
							values &= ",@TargetBonus"
						End If

						If qbrecord.EmployeeAddress_Addr1 <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Addr1", qbrecord.EmployeeAddress_Addr1)
							columns &= ",EmployeeAddress_Addr1"
							values &= ",@EmployeeAddress_Addr1"
						End If

						If qbrecord.EmployeeAddress_Addr2 <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Addr2", qbrecord.EmployeeAddress_Addr2)
							columns &= ",EmployeeAddress_Addr2"
							values &= ",@EmployeeAddress_Addr2"
						End If

						If qbrecord.EmployeeAddress_City <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_City", qbrecord.EmployeeAddress_City)
							columns &= ",EmployeeAddress_City"
							values &= ",@EmployeeAddress_City"
						End If

						If qbrecord.EmployeeAddress_State <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_State", qbrecord.EmployeeAddress_State)
							columns &= ",EmployeeAddress_State"
							values &= ",@EmployeeAddress_State"
						End If

						If qbrecord.EmployeeAddress_PostalCode <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_PostalCode", qbrecord.EmployeeAddress_PostalCode)
							columns &= ",EmployeeAddress_PostalCode"
							values &= ",@EmployeeAddress_PostalCode"
						End If

						If qbrecord.EmployeeAddress_Country <> "" Then
							.Parameters.AddWithValue("@EmployeeAddress_Country", qbrecord.EmployeeAddress_Country)
							columns &= ",EmployeeAddress_Country"
							values &= ",@EmployeeAddress_Country"
						End If

						If qbrecord.PrintAs <> "" Then
							.Parameters.AddWithValue("@PrintAs", qbrecord.PrintAs)
							columns &= ",PrintAs"
							values &= ",@PrintAs"
						End If

						If qbrecord.Phone <> "" Then
							.Parameters.AddWithValue("@Phone", qbrecord.Phone)
							columns &= ",Phone"
							values &= ",@Phone"
						End If

						If qbrecord.Mobile <> "" Then
							.Parameters.AddWithValue("@Mobile", qbrecord.Mobile)
							columns &= ",Mobile"
							values &= ",@Mobile"
						End If

						If qbrecord.Pager <> "" Then
							.Parameters.AddWithValue("@Pager", qbrecord.Pager)
							columns &= ",Pager"
							values &= ",@Pager"
						End If

						If qbrecord.PagerPIN <> "" Then
							.Parameters.AddWithValue("@PagerPIN", qbrecord.PagerPIN)
							columns &= ",PagerPIN"
							values &= ",@PagerPIN"
						End If

						If qbrecord.AltPhone <> "" Then
							.Parameters.AddWithValue("@AltPhone", qbrecord.AltPhone)
							columns &= ",AltPhone"
							values &= ",@AltPhone"
						End If

						If qbrecord.Fax <> "" Then
							.Parameters.AddWithValue("@Fax", qbrecord.Fax)
							columns &= ",Fax"
							values &= ",@Fax"
						End If

						If qbrecord.SSN <> "" Then
							.Parameters.AddWithValue("@SSN", qbrecord.SSN)
							columns &= ",SSN"
							values &= ",@SSN"
						End If

						If qbrecord.Email <> "" Then
							.Parameters.AddWithValue("@Email", qbrecord.Email)
							columns &= ",Email"
							values &= ",@Email"
						End If

						If qbrecord.EmployeeType <> "" Then
							.Parameters.AddWithValue("@EmployeeType", qbrecord.EmployeeType)
							columns &= ",EmployeeType"
							values &= ",@EmployeeType"
						End If

						If qbrecord.Gender <> "" Then
							.Parameters.AddWithValue("@Gender", qbrecord.Gender)
							columns &= ",Gender"
							values &= ",@Gender"
						End If

						If qbrecord.HiredDate <> "" Then
							' The date fields throw on unreadable text here as in the UPDATE. The
							' INSERT for this employee is then never run, and the Catch logs the
							' partial text.
							.Parameters.AddWithValue("@HiredDate", Convert.ToDateTime(qbrecord.HiredDate))
							columns &= ",HiredDate"
							values &= ",@HiredDate"
						End If

						If qbrecord.ReleasedDate <> "" Then
							.Parameters.AddWithValue("@ReleasedDate", Convert.ToDateTime(qbrecord.ReleasedDate))
							columns &= ",ReleasedDate"
							values &= ",@ReleasedDate"
						End If

						If qbrecord.BirthDate <> "" Then
							.Parameters.AddWithValue("@BirthDate", Convert.ToDateTime(qbrecord.BirthDate))
							columns &= ",BirthDate"
							values &= ",@BirthDate"
						End If

						If qbrecord.AccountNumber <> "" Then
							.Parameters.AddWithValue("@AccountNumber", qbrecord.AccountNumber)
							columns &= ",AccountNumber"
							values &= ",@AccountNumber"
						End If

						If qbrecord.Notes <> "" Then
							.Parameters.AddWithValue("@Notes", qbrecord.Notes)
							columns &= ",Notes"
							values &= ",@Notes"
						End If

						If qbrecord.BillingRateRef_ListID <> "" Then
							.Parameters.AddWithValue("@BillingRateRef_ListID", qbrecord.BillingRateRef_ListID)
							columns &= ",BillingRateRef_ListID"
							values &= ",@BillingRateRef_ListID"
						End If

						If qbrecord.BillingRateRef_FullName <> "" Then
							.Parameters.AddWithValue("@BillingRateRef_FullName", qbrecord.BillingRateRef_FullName)
							columns &= ",BillingRateRef_FullName"
							values &= ",@BillingRateRef_FullName"
						End If

						If qbrecord.EmergContactPrimaryName <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryName", qbrecord.EmergContactPrimaryName)
							columns &= ",EmergContactPrimaryName"
							values &= ",@EmergContactPrimaryName"
						End If

						If qbrecord.EmergContactPrimaryValue <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryValue", qbrecord.EmergContactPrimaryValue)
							columns &= ",EmergContactPrimaryValue"
							values &= ",@EmergContactPrimaryValue"
						End If

						If qbrecord.EmergContactPrimaryRelation <> "" Then
							.Parameters.AddWithValue("@EmergContactPrimaryRelation", qbrecord.EmergContactPrimaryRelation)
							columns &= ",EmergContactPrimaryRelation"
							values &= ",@EmergContactPrimaryRelation"
						End If

						If qbrecord.EmergContactSecondaryName <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryName", qbrecord.EmergContactSecondaryName)
							columns &= ",EmergContactSecondaryName"
							values &= ",@EmergContactSecondaryName"
						End If

						If qbrecord.EmergContactSecondaryValue <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryValue", qbrecord.EmergContactSecondaryValue)
							columns &= ",EmergContactSecondaryValue"
							values &= ",@EmergContactSecondaryValue"
						End If

						If qbrecord.EmergContactSecondaryRelation <> "" Then
							.Parameters.AddWithValue("@EmergContactSecondaryRelation", qbrecord.EmergContactSecondaryRelation)
							columns &= ",EmergContactSecondaryRelation"
							values &= ",@EmergContactSecondaryRelation"
						End If

						If qbrecord.PartOrFullTime <> "" Then
							.Parameters.AddWithValue("@PartOrFullTime", qbrecord.PartOrFullTime)
							columns &= ",PartOrFullTime"
							values &= ",@PartOrFullTime"
						End If

						If qbrecord.Exempt <> "" Then
							' As in the UPDATE, Exempt and the other flag-like fields from here to
							' MilitaryStatus are stored as the text received.
							.Parameters.AddWithValue("@Exempt", qbrecord.Exempt)
							columns &= ",Exempt"
							values &= ",@Exempt"
						End If

						If qbrecord.KeyEmployee <> "" Then
							.Parameters.AddWithValue("@KeyEmployee", qbrecord.KeyEmployee)
							columns &= ",KeyEmployee"
							values &= ",@KeyEmployee"
						End If

						If qbrecord.OriginalHireDate <> "" Then
							.Parameters.AddWithValue("@OriginalHireDate", Convert.ToDateTime(qbrecord.OriginalHireDate))
							columns &= ",OriginalHireDate"
							values &= ",@OriginalHireDate"
						End If

						If qbrecord.AdjustedServiceDate <> "" Then
							.Parameters.AddWithValue("@AdjustedServiceDate", Convert.ToDateTime(qbrecord.AdjustedServiceDate))
							columns &= ",AdjustedServiceDate"
							values &= ",@AdjustedServiceDate"
						End If

						If qbrecord.USCitizen <> "" Then
							.Parameters.AddWithValue("@USCitizen", qbrecord.USCitizen)
							columns &= ",USCitizen"
							values &= ",@USCitizen"
						End If

						If qbrecord.Ethnicity <> "" Then
							.Parameters.AddWithValue("@Ethnicity", qbrecord.Ethnicity)
							columns &= ",Ethnicity"
							values &= ",@Ethnicity"
						End If

						If qbrecord.Disabled <> "" Then
							.Parameters.AddWithValue("@Disabled", qbrecord.Disabled)
							columns &= ",Disabled"
							values &= ",@Disabled"
						End If

						If qbrecord.DisabilityDesc <> "" Then
							.Parameters.AddWithValue("@DisabilityDesc", qbrecord.DisabilityDesc)
							columns &= ",DisabilityDesc"
							values &= ",@DisabilityDesc"
						End If

						If qbrecord.OnFile <> "" Then
							.Parameters.AddWithValue("@OnFile", qbrecord.OnFile)
							columns &= ",OnFile"
							values &= ",@OnFile"
						End If

						If qbrecord.WorkAuthExpireDate <> "" Then
							.Parameters.AddWithValue("@WorkAuthExpireDate", Convert.ToDateTime(qbrecord.WorkAuthExpireDate))
							columns &= ",WorkAuthExpireDate"
							values &= ",@WorkAuthExpireDate"
						End If

						If qbrecord.USVeteran <> "" Then
							.Parameters.AddWithValue("@USVeteran", qbrecord.USVeteran)
							columns &= ",USVeteran"
							values &= ",@USVeteran"
						End If

						If qbrecord.MilitaryStatus <> "" Then
							.Parameters.AddWithValue("@MilitaryStatus", qbrecord.MilitaryStatus)
							columns &= ",MilitaryStatus"
							values &= ",@MilitaryStatus"
						End If

						If qbrecord.PayPeriod <> "" Then
							.Parameters.AddWithValue("@PayPeriod", qbrecord.PayPeriod)
							columns &= ",PayPeriod"
							values &= ",@PayPeriod"
						End If

						If qbrecord.ClassRef_ListID <> "" Then
							.Parameters.AddWithValue("@ClassRef_ListID", qbrecord.ClassRef_ListID)
							columns &= ",ClassRef_ListID"
							values &= ",@ClassRef_ListID"
						End If

						If qbrecord.ClassRef_FullName <> "" Then
							.Parameters.AddWithValue("@ClassRef_FullName", qbrecord.ClassRef_FullName)
							columns &= ",ClassRef_FullName"
							values &= ",@ClassRef_FullName"
						End If

						If qbrecord.ClearEarnings <> "" Then
							' ClearEarnings, IsUsingTimeDataToCreatePaychecks and the two
							' IsResettingHoursEachNewYear flags are the Boolean conversions in
							' this INSERT besides IsActive.
							.Parameters.AddWithValue("@ClearEarnings", Convert.ToBoolean(qbrecord.ClearEarnings))
							columns &= ",ClearEarnings"
							values &= ",@ClearEarnings"
						End If

						If qbrecord.IsUsingTimeDataToCreatePaychecks <> "" Then
							.Parameters.AddWithValue("@IsUsingTimeDataToCreatePaychecks", Convert.ToBoolean(qbrecord.IsUsingTimeDataToCreatePaychecks))
							columns &= ",IsUsingTimeDataToCreatePaychecks"
							values &= ",@IsUsingTimeDataToCreatePaychecks"
						End If

						If qbrecord.UseTimeDataToCreatePaychecks <> "" Then
							.Parameters.AddWithValue("@UseTimeDataToCreatePaychecks", qbrecord.UseTimeDataToCreatePaychecks)
							columns &= ",UseTimeDataToCreatePaychecks"
							values &= ",@UseTimeDataToCreatePaychecks"
						End If

						If qbrecord.SH_HoursAvailable <> "" Then
							' The hour counts are bound as raw strings, the same as in the UPDATE.
							.Parameters.AddWithValue("@SH_HoursAvailable", qbrecord.SH_HoursAvailable)
							columns &= ",SH_HoursAvailable"
							values &= ",@SH_HoursAvailable"
						End If

						If qbrecord.SH_AccrualPeriod <> "" Then
							.Parameters.AddWithValue("@SH_AccrualPeriod", qbrecord.SH_AccrualPeriod)
							columns &= ",SH_AccrualPeriod"
							values &= ",@SH_AccrualPeriod"
						End If

						If qbrecord.SH_HoursAccrued <> "" Then
							.Parameters.AddWithValue("@SH_HoursAccrued", qbrecord.SH_HoursAccrued)
							columns &= ",SH_HoursAccrued"
							values &= ",@SH_HoursAccrued"
						End If

						If qbrecord.SH_MaximumHours <> "" Then
							.Parameters.AddWithValue("@SH_MaximumHours", qbrecord.SH_MaximumHours)
							columns &= ",SH_MaximumHours"
							values &= ",@SH_MaximumHours"
						End If

						If qbrecord.SH_IsResettingHoursEachNewYear <> "" Then
							.Parameters.AddWithValue("@SH_IsResettingHoursEachNewYear", Convert.ToBoolean(qbrecord.SH_IsResettingHoursEachNewYear))
							columns &= ",SH_IsResettingHoursEachNewYear"
							values &= ",@SH_IsResettingHoursEachNewYear"
						End If

						If qbrecord.SH_HoursUsed <> "" Then
							.Parameters.AddWithValue("@SH_HoursUsed", qbrecord.SH_HoursUsed)
							columns &= ",SH_HoursUsed"
							values &= ",@SH_HoursUsed"
						End If

						If qbrecord.SH_AccrualStartDate <> "" Then
							.Parameters.AddWithValue("@SH_AccrualStartDate", Convert.ToDateTime(qbrecord.SH_AccrualStartDate))
							columns &= ",SH_AccrualStartDate"
							values &= ",@SH_AccrualStartDate"
						End If

						If qbrecord.VH_HoursAvailable <> "" Then
							.Parameters.AddWithValue("@VH_HoursAvailable", qbrecord.VH_HoursAvailable)
							columns &= ",VH_HoursAvailable"
							values &= ",@VH_HoursAvailable"
						End If

						If qbrecord.VH_AccrualPeriod <> "" Then
							.Parameters.AddWithValue("@VH_AccrualPeriod", qbrecord.VH_AccrualPeriod)
							columns &= ",VH_AccrualPeriod"
							values &= ",@VH_AccrualPeriod"
						End If

						If qbrecord.VH_HoursAccrued <> "" Then
							.Parameters.AddWithValue("@VH_HoursAccrued", qbrecord.VH_HoursAccrued)
							columns &= ",VH_HoursAccrued"
							values &= ",@VH_HoursAccrued"
						End If

						If qbrecord.VH_MaximumHours <> "" Then
							.Parameters.AddWithValue("@VH_MaximumHours", qbrecord.VH_MaximumHours)
							columns &= ",VH_MaximumHours"
							values &= ",@VH_MaximumHours"
						End If

						If qbrecord.VH_IsResettingHoursEachNewYear <> "" Then
							.Parameters.AddWithValue("@VH_IsResettingHoursEachNewYear", Convert.ToBoolean(qbrecord.VH_IsResettingHoursEachNewYear))
							columns &= ",VH_IsResettingHoursEachNewYear"
							values &= ",@VH_IsResettingHoursEachNewYear"
						End If

						If qbrecord.VH_HoursUsed <> "" Then
							.Parameters.AddWithValue("@VH_HoursUsed", qbrecord.VH_HoursUsed)
							columns &= ",VH_HoursUsed"
							values &= ",@VH_HoursUsed"
						End If

						If qbrecord.VH_AccrualStartDate <> "" Then
							.Parameters.AddWithValue("@VH_AccrualStartDate", Convert.ToDateTime(qbrecord.VH_AccrualStartDate))
							columns &= ",VH_AccrualStartDate"
							values &= ",@VH_AccrualStartDate"
						End If

						' In the INSERT, empty fields are normally left out of the column list, so
						' the table's default applies. CustomField1 to CustomField15 are the
						' exception and are always listed, as NULL when empty. A record with only
						' ListID and Name set gives 2 + 15 = 17 columns and 17 parameters.
						If qbrecord.CustomField1 <> "" Then
							.Parameters.AddWithValue("@CustomField1", qbrecord.CustomField1)
						Else
							.Parameters.AddWithValue("@CustomField1", Convert.DBNull)
						End If
						' The column name and placeholder are appended outside the If, so each
						' branch adds exactly one column and one parameter.
						columns &= ",CustomField1"
						values &= ",@CustomField1"

						If qbrecord.CustomField2 <> "" Then
							.Parameters.AddWithValue("@CustomField2", qbrecord.CustomField2)
						Else
							.Parameters.AddWithValue("@CustomField2", Convert.DBNull)
						End If
						columns &= ",CustomField2"
						values &= ",@CustomField2"

						If qbrecord.CustomField3 <> "" Then
							.Parameters.AddWithValue("@CustomField3", qbrecord.CustomField3)
						Else
							.Parameters.AddWithValue("@CustomField3", Convert.DBNull)
						End If
						columns &= ",CustomField3"
						values &= ",@CustomField3"

						If qbrecord.CustomField4 <> "" Then
							.Parameters.AddWithValue("@CustomField4", qbrecord.CustomField4)
						Else
							.Parameters.AddWithValue("@CustomField4", Convert.DBNull)
						End If
						columns &= ",CustomField4"
						values &= ",@CustomField4"

						If qbrecord.CustomField5 <> "" Then
							.Parameters.AddWithValue("@CustomField5", qbrecord.CustomField5)
						Else
							.Parameters.AddWithValue("@CustomField5", Convert.DBNull)
						End If
						columns &= ",CustomField5"
						values &= ",@CustomField5"

						If qbrecord.CustomField6 <> "" Then
							.Parameters.AddWithValue("@CustomField6", qbrecord.CustomField6)
						Else
							.Parameters.AddWithValue("@CustomField6", Convert.DBNull)
						End If
						columns &= ",CustomField6"
						values &= ",@CustomField6"

						If qbrecord.CustomField7 <> "" Then
							.Parameters.AddWithValue("@CustomField7", qbrecord.CustomField7)
						Else
							.Parameters.AddWithValue("@CustomField7", Convert.DBNull)
						End If
						columns &= ",CustomField7"
						values &= ",@CustomField7"

						If qbrecord.CustomField8 <> "" Then
							.Parameters.AddWithValue("@CustomField8", qbrecord.CustomField8)
						Else
							.Parameters.AddWithValue("@CustomField8", Convert.DBNull)
						End If
						columns &= ",CustomField8"
						values &= ",@CustomField8"

						If qbrecord.CustomField9 <> "" Then
							.Parameters.AddWithValue("@CustomField9", qbrecord.CustomField9)
						Else
							.Parameters.AddWithValue("@CustomField9", Convert.DBNull)
						End If
						columns &= ",CustomField9"
						values &= ",@CustomField9"

						If qbrecord.CustomField10 <> "" Then
							.Parameters.AddWithValue("@CustomField10", qbrecord.CustomField10)
						Else
							.Parameters.AddWithValue("@CustomField10", Convert.DBNull)
						End If
						columns &= ",CustomField10"
						values &= ",@CustomField10"

						If qbrecord.CustomField11 <> "" Then
							.Parameters.AddWithValue("@CustomField11", qbrecord.CustomField11)
						Else
							.Parameters.AddWithValue("@CustomField11", Convert.DBNull)
						End If
						columns &= ",CustomField11"
						values &= ",@CustomField11"

						If qbrecord.CustomField12 <> "" Then
							.Parameters.AddWithValue("@CustomField12", qbrecord.CustomField12)
						Else
							.Parameters.AddWithValue("@CustomField12", Convert.DBNull)
						End If
						columns &= ",CustomField12"
						values &= ",@CustomField12"

						If qbrecord.CustomField13 <> "" Then
							.Parameters.AddWithValue("@CustomField13", qbrecord.CustomField13)
						Else
							.Parameters.AddWithValue("@CustomField13", Convert.DBNull)
						End If
						columns &= ",CustomField13"
						values &= ",@CustomField13"

						If qbrecord.CustomField14 <> "" Then
							.Parameters.AddWithValue("@CustomField14", qbrecord.CustomField14)
						Else
							.Parameters.AddWithValue("@CustomField14", Convert.DBNull)
						End If
						columns &= ",CustomField14"
						values &= ",@CustomField14"

						If qbrecord.CustomField15 <> "" Then
							.Parameters.AddWithValue("@CustomField15", qbrecord.CustomField15)
						Else
							.Parameters.AddWithValue("@CustomField15", Convert.DBNull)
						End If
						columns &= ",CustomField15"
						values &= ",@CustomField15"

						' UserData is only ever written by an insert. An existing row keeps its
						' stored UserData through the update path.
						If qbrecord.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", qbrecord.UserData)
							columns &= ",UserData"
							values &= ",@UserData"
						End If

						' The result has the form INSERT INTO employee ( ListID,Name,... ) VALUES
						' ( @ListID,@Name,... ), with one placeholder per column in the same
						' order.
						insertSQL = insertSQL & columns & " ) VALUES ( " & values & " )"

						' The connection is attached only once the statement text is complete, as
						' in the UPDATE path.
						.Connection = oConnAccess
						.CommandType = CommandType.Text
						'------------------------------------------
						.CommandText = insertSQL
						'------------------------------------------
					End With

					Try
						' The Finally disposes the command even when ExecuteNonQuery throws. The
						' exception still reaches the outer Catch, so gRowsAdded is not
						' incremented for this employee.
						commandAccess.ExecuteNonQuery()
					Finally
						commandAccess.Dispose()
					End Try

					' Like gRowsUpdated, this global is added to and never reset here. The sum of
					' the two is what RecordEvent reports.
					GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1

				End If

				' Failed records are in neither counter. After a failure, the reported position
				' stays below the number of records actually handled.
				RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

				'Add count
				totalAdditionalContactCount += qbrecord.additionalContactList.Count
				' This line runs only when no exception occurred above for this employee, which is
				' why failed employees drop out of the totals.
				totalAdditionalNotesCount += qbrecord.AdditionalNotesRetList.Count
				totalEarningsCount += qbrecord.earningsList.Count
			Catch ex As Exception
				' insertSQL holds only placeholder names, so the logged text never contains the
				' bound values. A conversion failure while the statement is being built logs only
				' the part built so far, for example just "INSERT INTO employee ( ".
				glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbrecord.ListID & ". " & insertSQL & " " & ex.Message, gMyName, False)
				' One error entry is recorded per failed record, keyed by the table name rather
				' than the ListID. The ListID appears only in the log line above.
				NewError(TableNameQB, "Populating Access", ex.Message, "")
			End Try
		Next

		' Each child table gets its own full pass over the list, after every employee row has been
		' handled. The passes include employees whose own row failed above.
		If gSupportSubTablesPopulate = True Then
			'Do Additional Contact -------------------------------------------------------------------
			For Each qbrecord In _employeeList
				' An employee whose list is empty only has its stored rows for this table
				' deleted, in the Else branch below.
				If qbrecord.additionalContactList.Count > 0 Then
					' Each employee's contacts run in their own Try, so a failure for one employee
					' does not stop the pass for the next.
					Try
						' Cancellation is checked per employee, not per child row. Rows of the
						' current employee that have already started are all attempted before the
						' next check.
						If gCancel = True Then
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						' This call comes before the inserts for this employee. If it throws, the
						' Catch skips every row of this employee for this table.
						DeleteChildRecordFromDB("additionalcontactret", qbrecord.ListID)

						' ChildTableEvent carries the child table's name when an employee's rows
						' begin, and "" when they finish.
						RaiseEvent ChildTableEvent("AdditionalContactRef")
						RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

						' The counter restarts at 1 for each employee.
						Dim cntrChild As Long = 0
						' The rows are inserted in list order, one statement per row.
						For Each qbChildrecord In qbrecord.additionalContactList
							cntrChild += 1
							' cntrChild is the row's number within this employee, while the total
							' covers all employees. With 3 employees of 2 contacts each, the
							' events are (1,6), (2,6), (1,6), (2,6), (1,6), (2,6). CInt narrows
							' both Long values to Integer for the event.
							RaiseEvent ChildRecordEvent(CInt(cntrChild), CInt(totalAdditionalContactCount))

							columns = ""
							values = ""
							insertSQL = "INSERT INTO additionalcontactret ( "
							' Each child row gets a fresh command, with its own statement text and
							' column lists.
							commandAccess = New OleDb.OleDbCommand()
							With commandAccess
								.Parameters.Clear()

								' ContactName is the only column without a leading comma, so it
								' must stay first.
								If qbChildrecord.ContactName <> "" Then
									.Parameters.AddWithValue("@ContactName", qbChildrecord.ContactName)
									columns &= "ContactName"
									values &= "@ContactName"
								End If

								If qbChildrecord.ContactValue <> "" Then
									.Parameters.AddWithValue("@ContactValue", qbChildrecord.ContactValue)
									columns &= ",ContactValue"
									values &= ",@ContactValue"
								End If

								If qbChildrecord.PARENT_IDKEY <> "" Then
									' PARENT_IDKEY is taken from the child object, not from
									' qbrecord.ListID, so the stored link to the employee is
									' whatever value the child carried. When it is empty, the
									' column is left out.
									.Parameters.AddWithValue("@PARENT_IDKEY", qbChildrecord.PARENT_IDKEY)
									columns &= ",PARENT_IDKEY"
									values &= ",@PARENT_IDKEY"
								End If

								' A SeqNum of -1 leaves the column out. Any other value is passed
								' as text.
								If qbChildrecord.SeqNum <> -1 Then
									' A SeqNum of 0 binds as "0" and 2 as "2". Only -1 is left
									' out.
									.Parameters.AddWithValue("@SeqNum", qbChildrecord.SeqNum.ToString)
									columns &= ",SeqNum"
									values &= ",@SeqNum"
								End If

								' With all four fields set, the text is INSERT INTO
								' additionalcontactret (
								' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
								' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum ).
								insertSQL = insertSQL & columns & " ) VALUES ( " & values & " )"

								.Connection = oConnAccess
								.CommandType = CommandType.Text
								'------------------------------------------
								.CommandText = insertSQL
								'------------------------------------------
							End With

							' An exception on one row ends this employee's pass. Rows already
							' inserted stay, and the rest of this employee's rows are not
							' attempted.
							commandAccess.ExecuteNonQuery()
							' The command is disposed after each row, because the next row creates
							' a new one.
							commandAccess.Dispose()

						Next

						' ChildTableEvent("") is raised only when every row of this employee went
						' in. After a failure the event is skipped.
						RaiseEvent ChildTableEvent("")

					Catch ex As Exception
						' The logged statement is the last one built, which may belong to the
						' child row that failed rather than to the parent record.
						glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbrecord.ListID & ". " & insertSQL & " " & ex.Message, gMyName, False)
						' NewError files the failure under TableNameQB, the employee class's name,
						' not under the child table's name.
						NewError(TableNameQB, "Populating Access", ex.Message, "")
					End Try
				Else
					' This clears stored contacts for an employee that now has none. This branch
					' runs without a gCancel check.
					DeleteChildRecordFromDB("additionalcontactret", qbrecord.ListID)
				End If
			Next

			'Do Additional Notes-------------------------------------------------------------------
			For Each qbrecord In _employeeList
				' As with contacts, an employee without notes only has its stored rows for this
				' table deleted, in the Else branch below.
				If qbrecord.AdditionalNotesRetList.Count > 0 Then
					' Notes follow the same pattern as contacts: a cancel check, a delete for this
					' ListID, then one INSERT per note.
					Try
						If gCancel = True Then
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						' The delete runs before any insert. A failure partway through therefore
						' leaves only the notes inserted so far for this employee, and the earlier
						' stored notes are already gone.
						DeleteChildRecordFromDB("additionalnotesret", qbrecord.ListID)

						RaiseEvent ChildTableEvent("AdditionalNotesRet")
						RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

						Dim cntrChild As Long = 0
						For Each qbChildrecord In qbrecord.AdditionalNotesRetList
							cntrChild += 1
							' The position counts within this employee, and the total is
							' totalAdditionalNotesCount across all employees, as for contacts.
							RaiseEvent ChildRecordEvent(CInt(cntrChild), CInt(totalAdditionalNotesCount))

							columns = ""
							values = ""
							insertSQL = "INSERT INTO additionalnotesret ( "
							commandAccess = New OleDb.OleDbCommand()
							With commandAccess
								.Parameters.Clear()

								' NoteID is the only column without a leading comma, so it must
								' stay first.
								If qbChildrecord.NoteID <> "" Then
									' Integer.Parse throws on text that is not a whole number or
									' falls outside -2147483648 to 2147483647. The exception ends
									' this employee's notes pass.
									.Parameters.AddWithValue("@NoteID", Integer.Parse(qbChildrecord.NoteID))
									columns &= "NoteID"
									values &= "@NoteID"
								End If

								If qbChildrecord.DateNote <> "" Then
									' DateNote is parsed with the current culture, the same as the
									' employee dates.
									.Parameters.AddWithValue("@DateNote", Convert.ToDateTime(qbChildrecord.DateNote))
									columns &= ",DateNote"
									values &= ",@DateNote"
								End If

								If qbChildrecord.Notes <> "" Then
									' Note text is bound as a plain string with no conversion.
									.Parameters.AddWithValue("@Notes", qbChildrecord.Notes)
									columns &= ",Notes"
									values &= ",@Notes"
								End If

								If qbChildrecord.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", qbChildrecord.PARENT_IDKEY)
									' As for contacts, the parent link comes from the child's own
									' PARENT_IDKEY.
									columns &= ",PARENT_IDKEY"
									values &= ",@PARENT_IDKEY"
								End If

								If qbChildrecord.SeqNum <> -1 Then
									.Parameters.AddWithValue("@SeqNum", qbChildrecord.SeqNum.ToString)
									columns &= ",SeqNum"
									values &= ",@SeqNum"
								End If

								' With every field set, the text is INSERT INTO additionalnotesret
								' ( NoteID,DateNote,Notes,PARENT_IDKEY,SeqNum ) VALUES (
								' @NoteID,@DateNote,@Notes,@PARENT_IDKEY,@SeqNum ).
								insertSQL = insertSQL & columns & " ) VALUES ( " & values & " )"

								.Connection = oConnAccess
								.CommandType = CommandType.Text
								'------------------------------------------
								.CommandText = insertSQL
								'------------------------------------------
							End With

							commandAccess.ExecuteNonQuery()
							commandAccess.Dispose()
						Next

						RaiseEvent ChildTableEvent("")

					Catch ex As Exception
						' The logged ListID is the employee's, while insertSQL may hold the note
						' statement that failed.
						glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbrecord.ListID & ". " & insertSQL & " " & ex.Message, gMyName, False)
						NewError(TableNameQB, "Populating Access", ex.Message, "")
					End Try
				Else
					' This removes stored notes for an employee whose note list is now empty.
					DeleteChildRecordFromDB("additionalnotesret", qbrecord.ListID)
				End If
			Next

			'Do Earnings-------------------------------------------------------------------
			For Each qbrecord In _employeeList
				' As with contacts, only employees with earnings reach DeleteChildRecordFromDB for
				' this table.
				If qbrecord.earningsList.Count > 0 Then
					Try
						If gCancel = True Then
							RaiseEvent CancelEvent()
							Exit Sub
						End If

						' Stored earnings rows for this ListID are deleted before the new rows go
						' in, so a failure partway leaves only the rows inserted so far.
						DeleteChildRecordFromDB("earningsret", qbrecord.ListID)

						RaiseEvent ChildTableEvent("Earnings")
						RaiseEvent StatusEvent("Sending to database: Earnings")

						Dim cntrChild As Long = 0
						For Each qbChildrecord In qbrecord.earningsList
							cntrChild += 1
							' As in the other passes, the position restarts for each employee,
							' while totalEarningsCount covers all employees.
							RaiseEvent ChildRecordEvent(CInt(cntrChild), CInt(totalEarningsCount))

							columns = ""
							values = ""
							insertSQL = "INSERT INTO earningsret ( "
							commandAccess = New OleDb.OleDbCommand()
							With commandAccess
								.Parameters.Clear()

								' PayrollItemWageRef_ListID is the only column without a leading
								' comma, so it must stay first.
								If qbChildrecord.PayrollItemWageRef_ListID <> "" Then
									' The wage item's ListID is stored as text. An earnings row
									' may carry the ListID, the FullName or both.
									.Parameters.AddWithValue("@PayrollItemWageRef_ListID", qbChildrecord.PayrollItemWageRef_ListID)
									columns &= "PayrollItemWageRef_ListID"
									values &= "@PayrollItemWageRef_ListID"
								End If

								If qbChildrecord.PayrollItemWageRef_FullName <> "" Then
									.Parameters.AddWithValue("@PayrollItemWageRef_FullName", qbChildrecord.PayrollItemWageRef_FullName)
									columns &= ",PayrollItemWageRef_FullName"
									values &= ",@PayrollItemWageRef_FullName"
								End If

								If qbChildrecord.Rate <> "" Then
									' Rate and RatePercent follow the current culture. Unreadable
									' text throws and ends this employee's earnings pass.
									.Parameters.AddWithValue("@Rate", Convert.ToDecimal(qbChildrecord.Rate))
									columns &= ",Rate"
									values &= ",@Rate"
								End If

								If qbChildrecord.RatePercent <> "" Then
									' Unlike BuildXml_AddRq, which writes only one of Rate and
									' RatePercent, this INSERT stores both when both are set.
									.Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(qbChildrecord.RatePercent))
									columns &= ",RatePercent"
									values &= ",@RatePercent"
								End If

								If qbChildrecord.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", qbChildrecord.PARENT_IDKEY)
									' The parent link is the child's own PARENT_IDKEY, as in the
									' other child tables.
									columns &= ",PARENT_IDKEY"
									values &= ",@PARENT_IDKEY"
								End If

								' A SeqNum of -1 leaves the column out, as in the other child
								' tables.
								If qbChildrecord.SeqNum <> -1 Then
									.Parameters.AddWithValue("@SeqNum", qbChildrecord.SeqNum.ToString)
									columns &= ",SeqNum"
									values &= ",@SeqNum"
								End If

								' With every field set, the text is INSERT INTO earningsret (
								' PayrollItemWageRef_ListID,PayrollItemWageRef_FullName,Rate,RatePercent,PARENT_IDKEY,SeqNum
								' ) VALUES (
								' @PayrollItemWageRef_ListID,@PayrollItemWageRef_FullName,@Rate,@RatePercent,@PARENT_IDKEY,@SeqNum
								' ).
								insertSQL = insertSQL & columns & " ) VALUES ( " & values & " )"

								.Connection = oConnAccess
								.CommandType = CommandType.Text
								'------------------------------------------
								.CommandText = insertSQL
								'------------------------------------------
							End With

							' A failure here skips this employee's remaining earnings rows and the
							' closing ChildTableEvent.
							commandAccess.ExecuteNonQuery()
							commandAccess.Dispose()
						Next

						' This is reached only after every earnings row of this employee has been
						' inserted.
						RaiseEvent ChildTableEvent("")

					Catch ex As Exception
						glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbrecord.ListID & ". " & insertSQL & " " & ex.Message, gMyName, False)
						' As in the other passes, one error entry is recorded per employee whose
						' earnings pass failed, not one per row.
						NewError(TableNameQB, "Populating Access", ex.Message, "")
					End Try
				End If
			Next
		End If
	End Sub
End Class
