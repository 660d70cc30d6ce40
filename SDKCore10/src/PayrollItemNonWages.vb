' Copies PayrollItemNonWage records from QuickBooks into a relational table. Populate and
' RefreshFromQB send a request through shared helpers, which leave the XML reply in gResponse and
' its status in gStatusCode and gStatusMessage. WalkPayrollItemNonWageQueryRs then parses that
' reply into payrollItemNonWageList, and SendResponseToDatabase passes the list to the writer for
' the configured database type. Each writer looks up a record by ListID and issues an UPDATE if
' the row exists or an INSERT if it does not, using only fields that are not empty. Progress and
' cancellation are reported through the three events, and the shared gCancel flag is checked
' between steps and before each record.
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

Public Class PayrollItemNonWages

#Region "Public Variables"
	''' <summary>
	''' Holds the records parsed from the latest reply. Populate and RefreshFromQB each replace it
	''' with a new empty list before querying, and the writers read it in order.
	''' </summary>
	Public payrollItemNonWageList As List(Of PayrollItemNonWage)

#End Region

#Region "Public Constants"
	''' <summary>
	''' Table name used in QuickBooks requests, in log text and in NewError entries.
	''' </summary>
	Public Const TableNameQB As String = "PayrollItemNonWage"
	''' <summary>
	''' Passed to CreateTable and the delete helpers. The writers' SQL spells payrollitemnonwage
	''' literally instead of reading this constant, so renaming the table means changing both.
	''' </summary>
	Public Const TableNameDB As String = "payrollitemnonwage"
	''' <summary>
	''' Passed together with TableNameQB to each request helper so it knows which QuickBooks query
	''' to build.
	''' </summary>
	Public Const EnumTableName  As qbTableName = qbTableName.PayrollItemNonWage
	''' <summary>
	''' None of the methods in this class read these four flags. Data here only flows from
	''' QuickBooks into the database.
	''' </summary>
	Public Const InsertAllows As Boolean = False
	Public Const UpdateAllows As Boolean = False
	Public Const DeleteAllows As Boolean = False
	Public Const FullPopulate As Boolean = True
#End Region

#Region "Public Methods"
#Region "Constructors/Destructors/Error handler"
	''' <summary>
	''' Starts with an empty list, so the field is not Nothing before the first Populate or
	''' RefreshFromQB.
	''' </summary>
	Public Sub New()
		payrollItemNonWageList = New List(Of PayrollItemNonWage)()
	End Sub
#End Region

#Region "Populate schema"
	''' <summary>
	''' Populate PayrollItemNonWage Table.
	''' </summary>
	''' <returns>True if successful</returns>
	Public Function Populate() As Boolean
		' Returns False on cancellation, on an empty reply, on status -1, on a failed connection
		' or on an exception. It returns True after writing, and also when the count is 0 or the
		' status is some other non-zero code, so an empty or unsupported table is not reported as
		' a failure.
		Try
			glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
			RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")

			' Progress counter read by RecordEvent. It is reset here and again once the record
			' total is known.
			gRecordSent = 0
			payrollItemNonWageList = New List(Of PayrollItemNonWage)

			RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
			' Cancellation is checked between each long step. The caller gets False plus a
			' CancelEvent, and at this point nothing has been written.
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If

			' Fills gRetCount through a shared helper. Its string form is compared below: a count
			' of "0" skips the query and falls through to the status-message check.
			GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

			If gRetCount <> "0" Then
				RaiseEvent StatusEvent("Querying QuickBooks")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				' Sends the full query. The reply lands in gResponse, which GetAttributes and the
				' walker read afterward.
				SendRequestToQB(TableNameQB, EnumTableName)

				RaiseEvent StatusEvent("QuickBooks Queried")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				' An empty reply means the request produced nothing to parse. The log uses
				' gStatusMessage for the reason.
				If gResponse = "" Then
					glog.LogEntry(gError, "PayrollItemNonWage: " & gStatusMessage, gMyName, False)
					Return False
				End If

				' Reads the reply's status into gStatusCode and gStatusMessage, which decide every
				' branch below.
				GetAttributes(TableNameQB)

				' -1 is the only code treated as a hard error here. Any other non-zero code skips
				' writing and reaches the message check at the end, which returns True.
				If gStatusCode = "-1" Then
					glog.LogEntry(gError, "PayrollItemNonWage: " & gStatusMessage, gMyName, False)
					Return False
				End If


				If gStatusCode = "0" Then
					TracePopulateSave(TableNameQB, "")
					' Fills payrollItemNonWageList from gResponse. Parse errors are logged inside
					' the walker and not rethrown, so the list may be partial or empty after this
					' call.
					WalkPayrollItemNonWageQueryRs()
					RaiseEvent StatusEvent("Sending records to database")
					If gCancel Then
						RaiseEvent CancelEvent()
						Return False
					End If
					' gtotalRecord is the denominator for RecordEvent. With 3 parsed records, the
					' writers report (1,3), (2,3) and (3,3).
					gtotalRecord = payrollItemNonWageList.Count
					gRecordSent = 0
					' Table preparation runs only in "del" mode and only when gTableHasRecords is
					' False. With gCreateTablesFromScratch it calls CreateTable; without it, it
					' calls DeleteRecordFromDB on the table. In any other mode the existing rows
					' stay, and the writers update or insert over them.
					If (gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False) Then
						gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
					Else
						If (gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False) Then
							DeleteRecordFromDB(TableNameDB, True)
						End If
					End If

					' The connection has to be open before SendResponseToDatabase, because every
					' writer uses the shared oConn object for its database type. A failed open is
					' reported through CancelEvent as well as the log.
					If (Not OpenDatabaseConnection()) Then
						glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
						RaiseEvent CancelEvent()
						Return False
					End If

					' Per-record write errors are logged inside the writers, so Populate returns
					' True here even if some rows failed.
					SendResponseToDatabase()
					Return True
				End If
			End If

			' Reached when the count was 0 or the status code was neither 0 nor -1. The exact
			' no-match text is logged as information and anything else as a warning, but both
			' return True.
			If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
				glog.LogEntry(gInfo, "PayrollItemNonWage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
				Return True
			Else
				glog.LogEntry(gWarning, "Could not populate " & TableNameQB & " Table. " & gStatusMessage, gMyName, False)
				Return True
			End If

		Catch ex As Exception
			glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "Error Populating ", ex.Message, "")
			Return False
		End Try
	End Function

	''' <summary>
	''' Populate PayrollItemNonWage table and refresh PayrollItemNonWage table.
	''' </summary>
	''' <returns>True if successful</returns>
	Public Function RefreshFromQB() As Boolean
		' Follows the same request, parse and write sequence as Populate, with these differences:
		' it first handles records deleted in QuickBooks, queries through the refresh helper,
		' skips table preparation and does not open a connection. The oConn object for the
		' database type must therefore already be open. Every outcome other than a completed write
		' returns False, including the no-changes case.
		Try
			glog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)
			RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")

			gRecordSent = 0
			payrollItemNonWageList = New List(Of PayrollItemNonWage)

			RaiseEvent StatusEvent("Querying QuickBooks")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If

			' Deletions are processed before the changed-records query. Errors in that step are
			' logged and swallowed, so the refresh continues even if it fails.
			HandlesDeletedListFromQB()

			' Refresh variant of the request helper. It sets the same gResponse, gStatusCode and
			' gStatusMessage globals that the checks below read.
			SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

			RaiseEvent StatusEvent("QuickBooks Queried")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If

			If gResponse = "" Then
				glog.LogEntry(gError, "PayrollItemNonWage: " & gStatusMessage, gMyName, False)
				Return False
			End If

			' Sets gStatusCode and gStatusMessage from the refresh reply, as in Populate.
			GetAttributes(TableNameQB)

			If gStatusCode = "-1" Then
				glog.LogEntry(gError, "PayrollItemNonWage: " & gStatusMessage, gMyName, False)
				Return False
			End If


			If gStatusCode = "0" Then
				TraceRefreshSave(TableNameQB)
				WalkPayrollItemNonWageQueryRs()
				RaiseEvent StatusEvent("Sending records to database")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				' Counters are reset just before writing so RecordEvent counts from 1 against the
				' parsed total.
				gtotalRecord = payrollItemNonWageList.Count
				gRecordSent = 0
				SendResponseToDatabase()
				Return True
			Else
				' The bare no-match message is read as "nothing changed since the last run". It is
				' logged as information, yet the method still returns False.
				If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
					glog.LogEntry(gInfo, "PayrollItemNonWage table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
					Return False
				Else
					' The table-prefixed no-match text and subscription messages are logged as
					' information, and any other message as an error. All three branches return
					' False.
					If gStatusMessage = "PayrollItemNonWage table. A query request did not find a matching object in QuickBooks" Or gStatusMessage.Contains("has to be subscribed") Then
						glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
						Return False
					Else
						glog.LogEntry(gError, "Error Refreshing PayrollItemNonWage table. " & gStatusMessage, gMyName, False)
						Return False
					End If
				End If
			End If
		Catch ex As Exception
			glog.LogEntry(gError, "Error Refreshing PayrollItemNonWage table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
			Return False
		End Try
	End Function

	''' <summary>
	''' Send request to QB for all ListDeleted transaction based on ListDeleted type
	''' Read the response
	''' If successful then delete the records from the database or send the deleted records out
	''' </summary>
	Private Sub HandlesDeletedListFromQB()
		' Queries the list-deleted records for this table and parses them into the shared
		' gListDeletedRetList. Two independent global switches then decide whether matching rows
		' are removed by ListID, whether the deletions are recorded in the database, or both.
		Try
			SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
			GetAttributesListDeleted()
			' Only status 0 is processed. Any other status ends this step without a log entry and
			' leaves existing rows untouched.
			If (gStatusCode = "0") Then
				WalkListDeletedRetQueryRs()
				If (gDeleteDeletedRecordsFromDatabase) Then
					' Declared once outside the loop and passed to DeleteListRecordFromDB with
					' each item. The log line is written only when it is True after the call, and
					' its value carries into the next iteration unless the call changes it.
					Dim wasDeleted As Boolean = True
					For Each Item In gListDeletedRetList
						DeleteListRecordFromDB(TableNameDB, Item.ListID, wasDeleted)
						If (wasDeleted) Then glog.LogEntry(gInfo, Item.PrintData(), "ListDeleted", False)
					Next
				End If
				If (gSendDeletedRecordsToDatabase) Then
					' Runs after the deletion loop when both switches are on, so each deleted item
					' is both removed and recorded.
					For Each Item In gListDeletedRetList
						SendListDeletedRecordsToDatabase(Item)
					Next
				End If
			End If
		Catch ex As Exception
			' Not rethrown, so RefreshFromQB cannot tell that this step failed.
			glog.LogEntry(gError, "Error HandlesDeletedListFromQB PayrollItemNonWage table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
		End Try
	End Sub

	''' <summary>
	''' Send PayrollItemNonWage response to database
	''' </summary>
	Private Sub SendResponseToDatabase()
		' Exceptions that escape a writer are only logged here. No NewError entry is added, and
		' the caller still returns True.
		Try
			' SQLServer and Azure share one writer. Any other DbType writes nothing and raises no
			' error.
			Select Case (gDatabaseSchema.DbType)
				Case DatabaseType.Access
					AccessPopulate()
				Case DatabaseType.SQLServer
					SQLServerPopulate()
				Case DatabaseType.Azure
					SQLServerPopulate()
				Case DatabaseType.MySQL
					MySQLServerPopulate()
				Case DatabaseType.Oracle
					OraclePopulate()
			End Select
		Catch ex As Exception
			glog.LogEntry(gError, "Error Sending PayrollItemNonWage Response to database. " & ex.Message, gMyName, False)
		End Try
	End Sub

	''' <summary>
	''' Send PayrollItemNonWage response to Access database
	''' </summary>
	Private Sub AccessPopulate()
		' cnt is an Object because ExecuteScalar returns Object, and the comparison with 0 below
		' is late-bound. It is declared outside the loop and not reset per record. When the lookup
		' is skipped, it keeps its starting 0, so the record takes the INSERT branch.
		Dim cnt As Object = 0
		Dim appendSQL As String = ""
		Dim prefixSQL As String = ""
		Dim tmpSQL As String = ""

		' Each record is written in its own Try, so a conversion or SQL error is logged with that
		' record's ListID and the loop moves on. Cancellation returns at once, and records already
		' written stay.
		For Each payrollItemNonWage In payrollItemNonWageList
			Try
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				' Incremented before the write, so the progress count includes a record whose
				' write later fails.
				gRecordSent += 1

				prefixSQL = ""

				RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				' The existence lookup runs when user data is supported, when gAppendData is
				' empty, or when the table already had rows. Otherwise no lookup is made and each
				' record is inserted.
				If (gSupportUserDataField) Or gAppendData = "" Or gTableHasRecords Then
					appendSQL = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
					commandAccess = New OleDbCommand(appendSQL, oConnAccess)
					' If() substitutes an empty string when ListID is Nothing, so the parameter
					' always carries a value.
					commandAccess.Parameters.AddWithValue("@ListID", If(payrollItemNonWage.ListID, ""))
					cnt = commandAccess.ExecuteScalar()
					commandAccess.Dispose()
				End If

				' A count above zero means a row with this ListID exists, so it is updated in
				' place.
				If cnt > 0 Then
					' Only non-empty fields join the SET list, so a field that is blank in the
					' reply leaves the stored column as it was instead of clearing it.
					prefixSQL = "UPDATE payrollitemnonwage Set "
					commandAccess = New OleDbCommand

					With commandAccess
						.Parameters.Clear()

						' TimeCreated is the only SET clause written without a leading comma; the
						' Replace below removes the stray comma when TimeCreated is empty.
						If (payrollItemNonWage.TimeCreated <> "") Then
							' Date and Boolean fields are converted from text here. Text that
							' Convert cannot parse throws, and the error is caught for this record
							' only.
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							prefixSQL = prefixSQL & "TimeCreated=@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							prefixSQL = prefixSQL & ",TimeModified=@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							prefixSQL = prefixSQL & ",EditSequence=@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							prefixSQL = prefixSQL & ",Name=@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							prefixSQL = prefixSQL & ",IsActive=@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							prefixSQL = prefixSQL & ",NonWageType=@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							prefixSQL = prefixSQL & ",UserData=@UserData"
						End If

						' Example: with TimeCreated empty and Name set, the text is "UPDATE
						' payrollitemnonwage Set ,Name=@Name", which becomes "UPDATE
						' payrollitemnonwage Set Name=@Name".
						prefixSQL = prefixSQL.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")

						' OleDb binds parameters by position, not by name. @ListID is therefore
						' added last to match the WHERE clause at the end of the text; adding it
						' first would bind ListID to the first SET placeholder.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							prefixSQL = prefixSQL & " WHERE ListID=@ListID"
						End If

						.Connection = oConnAccess
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandAccess.ExecuteNonQuery()
					commandAccess.Dispose()
					' The shared update and insert counters are bumped only after the command
					' succeeds.
					GlobalVariable.gRowsUpdated += 1
				Else
					appendSQL = ""
					tmpSQL = ""
					' The column list and the placeholder list grow in step with the parameters,
					' so all three stay in the same order, as positional OleDb binding requires.
					prefixSQL = "INSERT INTO payrollitemnonwage ( "

					commandAccess = New OleDbCommand

					With commandAccess
						.Parameters.Clear()

						' ListID is the first column and carries no leading comma; every later
						' column does.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							appendSQL = appendSQL & "ListID"
							tmpSQL = tmpSQL & "@ListID"
						End If

						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							appendSQL = appendSQL & ",TimeCreated"
							tmpSQL = tmpSQL & ",@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							appendSQL = appendSQL & ",TimeModified"
							tmpSQL = tmpSQL & ",@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							appendSQL = appendSQL & ",EditSequence"
							tmpSQL = tmpSQL & ",@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							appendSQL = appendSQL & ",Name"
							tmpSQL = tmpSQL & ",@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							appendSQL = appendSQL & ",IsActive"
							tmpSQL = tmpSQL & ",@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							appendSQL = appendSQL & ",NonWageType"
							tmpSQL = tmpSQL & ",@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							appendSQL = appendSQL & ",ExpenseAccountRef_ListID"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							appendSQL = appendSQL & ",ExpenseAccountRef_FullName"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							appendSQL = appendSQL & ",LiabilityAccountRef_ListID"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							appendSQL = appendSQL & ",LiabilityAccountRef_FullName"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							appendSQL = appendSQL & ",UserData"
							tmpSQL = tmpSQL & ",@UserData"
						End If

						' Example: with only ListID and Name set, the result is "INSERT INTO
						' payrollitemnonwage ( ListID,Name ) VALUES ( @ListID,@Name )".
						prefixSQL = prefixSQL & appendSQL & " ) VALUES ( " & tmpSQL & " )"

						.Connection = oConnAccess
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandAccess.ExecuteNonQuery()
					commandAccess.Dispose()

					GlobalVariable.gRowsAdded += 1
				End If
			Catch ex As Exception
				' An exception skips the Dispose after ExecuteNonQuery, so the command held in the
				' shared field is disposed here. prefixSQL in the log shows the statement being
				' built for this record.
				If commandAccess IsNot Nothing Then commandAccess.Dispose()
				glog.LogEntry(gError, "Error Populating Access db. ListID:" & payrollItemNonWage.ListID & ". " & prefixSQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Access", ex.Message, "")
			End Try
		Next

	End Sub

	''' <summary>
	''' Send PayrollItemNonWage response to SQL database
	''' </summary>
	Private Sub SQLServerPopulate()
		' Same lookup-then-UPDATE-or-INSERT logic as AccessPopulate, using SqlCommand on oConnSQL.
		' SendResponseToDatabase uses this writer for both SQL Server and Azure.
		Dim cnt As Object = 0
		Dim appendSQL As String = ""
		Dim prefixSQL As String = ""
		Dim tmpSQL As String = ""

		For Each payrollItemNonWage In payrollItemNonWageList
			Try
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				gRecordSent += 1

				prefixSQL = ""

				RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				' Same condition as the Access writer: when it is false, cnt stays 0 and the
				' record is inserted without a lookup.
				If (gSupportUserDataField) Or gAppendData = "" Or gTableHasRecords Then
					appendSQL = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
					commandSQL = New SqlCommand(appendSQL, oConnSQL)
					' Nothing is replaced by an empty string, so the parameter always has a value
					' to send.
					commandSQL.Parameters.AddWithValue("@ListID", If(payrollItemNonWage.ListID, ""))
					cnt = commandSQL.ExecuteScalar()
					commandSQL.Dispose()
				End If

				' A matching ListID leads to an UPDATE of the existing row, otherwise to an
				' INSERT.
				If cnt > 0 Then
					prefixSQL = "UPDATE payrollitemnonwage Set "
					commandSQL = New SqlCommand

					With commandSQL
						.Parameters.Clear()

						' SqlClient binds parameters by name, so their order does not matter here.
						' The text still relies on TimeCreated being the only SET clause with no
						' leading comma.
						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							prefixSQL = prefixSQL & "TimeCreated=@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							prefixSQL = prefixSQL & ",TimeModified=@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							prefixSQL = prefixSQL & ",EditSequence=@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							prefixSQL = prefixSQL & ",Name=@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							prefixSQL = prefixSQL & ",IsActive=@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							prefixSQL = prefixSQL & ",NonWageType=@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							prefixSQL = prefixSQL & ",UserData=@UserData"
						End If

						' Removes the comma left when TimeCreated was empty. For example, "Set
						' ,TimeModified=@TimeModified" becomes "Set TimeModified=@TimeModified".
						prefixSQL = prefixSQL.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
						' The WHERE clause restricts the UPDATE to the row with this ListID.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							prefixSQL = prefixSQL & " WHERE ListID=@ListID"
						End If

						.Connection = oConnSQL
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandSQL.ExecuteNonQuery()
					commandSQL.Dispose()
					GlobalVariable.gRowsUpdated += 1
				Else
					appendSQL = ""
					tmpSQL = ""
					' Columns and placeholders are appended in the same order, each with a leading
					' comma except ListID.
					prefixSQL = "INSERT INTO payrollitemnonwage ( "

					commandSQL = New SqlCommand

					With commandSQL
						.Parameters.Clear()

						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							appendSQL = appendSQL & "ListID"
							tmpSQL = tmpSQL & "@ListID"
						End If

						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							appendSQL = appendSQL & ",TimeCreated"
							tmpSQL = tmpSQL & ",@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							appendSQL = appendSQL & ",TimeModified"
							tmpSQL = tmpSQL & ",@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							appendSQL = appendSQL & ",EditSequence"
							tmpSQL = tmpSQL & ",@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							appendSQL = appendSQL & ",Name"
							tmpSQL = tmpSQL & ",@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							appendSQL = appendSQL & ",IsActive"
							tmpSQL = tmpSQL & ",@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							appendSQL = appendSQL & ",NonWageType"
							tmpSQL = tmpSQL & ",@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							appendSQL = appendSQL & ",ExpenseAccountRef_ListID"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							appendSQL = appendSQL & ",ExpenseAccountRef_FullName"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							appendSQL = appendSQL & ",LiabilityAccountRef_ListID"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							appendSQL = appendSQL & ",LiabilityAccountRef_FullName"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							appendSQL = appendSQL & ",UserData"
							tmpSQL = tmpSQL & ",@UserData"
						End If

						' Closes both lists. For example, ListID and NonWageType give "(
						' ListID,NonWageType ) VALUES ( @ListID,@NonWageType )".
						prefixSQL = prefixSQL & appendSQL & " ) VALUES ( " & tmpSQL & " )"

						.Connection = oConnSQL
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandSQL.ExecuteNonQuery()
					commandSQL.Dispose()

					GlobalVariable.gRowsAdded += 1
				End If
			Catch ex As Exception
				' Disposes the command left in the shared field when an exception skipped the
				' normal Dispose, then logs the partial statement and this record's ListID.
				If commandSQL IsNot Nothing Then commandSQL.Dispose()
				glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & payrollItemNonWage.ListID & ". " & prefixSQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
			End Try
		Next

	End Sub

	''' <summary>
	''' Send PayrollItemNonWage response to MySQL database
	''' </summary>
	Private Sub MySQLServerPopulate()
		' Same flow as the other writers, using MySqlCommand on oConnMySQL with @-prefixed
		' parameter names.
		Dim cnt As Object = 0
		Dim appendSQL As String = ""
		Dim prefixSQL As String = ""
		Dim tmpSQL As String = ""

		For Each payrollItemNonWage In payrollItemNonWageList
			Try
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				gRecordSent += 1

				prefixSQL = ""

				RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				' The lookup runs under the same three conditions as in the other writers; when it
				' is skipped, cnt stays 0 and the record is inserted.
				If (gSupportUserDataField) Or gAppendData = "" Or gTableHasRecords Then
					appendSQL = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
					commandMySQL = New MySqlCommand(appendSQL, oConnMySQL)
					commandMySQL.Parameters.AddWithValue("@ListID", If(payrollItemNonWage.ListID, ""))
					cnt = commandMySQL.ExecuteScalar()
					commandMySQL.Dispose()
				End If

				' An existing ListID row is updated, otherwise a new row is inserted.
				If cnt > 0 Then
					prefixSQL = "UPDATE payrollitemnonwage Set "
					commandMySQL = New MySqlCommand

					With commandMySQL
						.Parameters.Clear()

						' As in the other writers, only non-empty fields are written, and only
						' TimeCreated lacks a leading comma.
						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							prefixSQL = prefixSQL & "TimeCreated=@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							prefixSQL = prefixSQL & ",TimeModified=@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							prefixSQL = prefixSQL & ",EditSequence=@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							prefixSQL = prefixSQL & ",Name=@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							prefixSQL = prefixSQL & ",IsActive=@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							prefixSQL = prefixSQL & ",NonWageType=@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							prefixSQL = prefixSQL & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							prefixSQL = prefixSQL & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							prefixSQL = prefixSQL & ",UserData=@UserData"
						End If

						' Drops the leading comma when TimeCreated was empty, so the SET list
						' starts with the first field present.
						prefixSQL = prefixSQL.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
						' Limits the UPDATE to the row whose ListID matched in the lookup.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							prefixSQL = prefixSQL & " WHERE ListID=@ListID"
						End If

						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandMySQL.ExecuteNonQuery()
					commandMySQL.Dispose()
					GlobalVariable.gRowsUpdated += 1
				Else
					appendSQL = ""
					tmpSQL = ""
					prefixSQL = "INSERT INTO payrollitemnonwage ( "

					commandMySQL = New MySqlCommand

					With commandMySQL
						.Parameters.Clear()

						' The insert column and placeholder lists start with ListID and grow field
						' by field in the same order.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.AddWithValue("@ListID", payrollItemNonWage.ListID)
							appendSQL = appendSQL & "ListID"
							tmpSQL = tmpSQL & "@ListID"
						End If

						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated))
							appendSQL = appendSQL & ",TimeCreated"
							tmpSQL = tmpSQL & ",@TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified))
							appendSQL = appendSQL & ",TimeModified"
							tmpSQL = tmpSQL & ",@TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.AddWithValue("@EditSequence", payrollItemNonWage.EditSequence)
							appendSQL = appendSQL & ",EditSequence"
							tmpSQL = tmpSQL & ",@EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.AddWithValue("@Name", payrollItemNonWage.Name)
							appendSQL = appendSQL & ",Name"
							tmpSQL = tmpSQL & ",@Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.AddWithValue("@IsActive", Convert.ToBoolean(payrollItemNonWage.IsActive))
							appendSQL = appendSQL & ",IsActive"
							tmpSQL = tmpSQL & ",@IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.AddWithValue("@NonWageType", payrollItemNonWage.NonWageType)
							appendSQL = appendSQL & ",NonWageType"
							tmpSQL = tmpSQL & ",@NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID)
							appendSQL = appendSQL & ",ExpenseAccountRef_ListID"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName)
							appendSQL = appendSQL & ",ExpenseAccountRef_FullName"
							tmpSQL = tmpSQL & ",@ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID)
							appendSQL = appendSQL & ",LiabilityAccountRef_ListID"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.AddWithValue("@LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName)
							appendSQL = appendSQL & ",LiabilityAccountRef_FullName"
							tmpSQL = tmpSQL & ",@LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.AddWithValue("@UserData", payrollItemNonWage.UserData)
							appendSQL = appendSQL & ",UserData"
							tmpSQL = tmpSQL & ",@UserData"
						End If

						' Joins the column and placeholder lists into one INSERT statement.
						prefixSQL = prefixSQL & appendSQL & " ) VALUES ( " & tmpSQL & " )"

						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandMySQL.ExecuteNonQuery()
					commandMySQL.Dispose()

					GlobalVariable.gRowsAdded += 1
				End If
			Catch ex As Exception
				' Disposes the shared command when an exception skipped the normal Dispose; the
				' error is logged with the record's ListID and the partial SQL.
				If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
				glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & payrollItemNonWage.ListID & ". " & prefixSQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
			End Try
		Next
	End Sub

	''' <summary>
	''' Send PayrollItemNonWage response to Oracle database
	''' </summary>
	Private Sub OraclePopulate()
		' Same flow as the other writers, but placeholders in the SQL text use Oracle's colon
		' prefix, while the OracleParameter names omit it.
		Dim cnt As Object = 0
		Dim appendSQL As String = ""
		Dim prefixSQL As String = ""
		Dim tmpSQL As String = ""

		For Each payrollItemNonWage In payrollItemNonWageList
			Try
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				gRecordSent += 1

				prefixSQL = ""

				RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				If (gSupportUserDataField) Or gAppendData = "" Or gTableHasRecords Then
					' :ListID in the text matches the parameter named ListID added on the next
					' line.
					appendSQL = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = :ListID"
					commandOracle = New OracleCommand(appendSQL, oConnOracle)
					commandOracle.Parameters.Add(New OracleParameter("ListID", If(payrollItemNonWage.ListID, "")))
					cnt = commandOracle.ExecuteScalar()
					commandOracle.Dispose()
				End If

				' A positive count means the ListID row exists and is updated; otherwise it is
				' inserted.
				If cnt > 0 Then
					prefixSQL = "UPDATE payrollitemnonwage Set "
					commandOracle = New OracleCommand

					With commandOracle
						.Parameters.Clear()

						If (payrollItemNonWage.TimeCreated <> "") Then
							' Times are converted to DateTime before binding, as in the other
							' writers.
							.Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated)))
							prefixSQL = prefixSQL & "TimeCreated=:TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified)))
							prefixSQL = prefixSQL & ",TimeModified=:TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.Add(New OracleParameter("EditSequence", payrollItemNonWage.EditSequence))
							prefixSQL = prefixSQL & ",EditSequence=:EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.Add(New OracleParameter("Name", payrollItemNonWage.Name))
							prefixSQL = prefixSQL & ",Name=:Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							' IsActive is bound here as the raw string from the reply, while the
							' other three writers first convert it with Convert.ToBoolean.
							.Parameters.Add(New OracleParameter("IsActive", payrollItemNonWage.IsActive))
							prefixSQL = prefixSQL & ",IsActive=:IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.Add(New OracleParameter("NonWageType", payrollItemNonWage.NonWageType))
							prefixSQL = prefixSQL & ",NonWageType=:NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.Add(New OracleParameter("ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID))
							prefixSQL = prefixSQL & ",ExpenseAccountRef_ListID=:ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.Add(New OracleParameter("ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName))
							prefixSQL = prefixSQL & ",ExpenseAccountRef_FullName=:ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID))
							prefixSQL = prefixSQL & ",LiabilityAccountRef_ListID=:LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName))
							prefixSQL = prefixSQL & ",LiabilityAccountRef_FullName=:LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.Add(New OracleParameter("UserData", payrollItemNonWage.UserData))
							prefixSQL = prefixSQL & ",UserData=:UserData"
						End If

						' Removes the comma left behind when TimeCreated was empty.
						prefixSQL = prefixSQL.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")

						' OracleCommand binds by position unless BindByName is set, and it is not
						' set here. ListID is therefore added last to line up with the trailing
						' WHERE placeholder.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.Add(New OracleParameter("ListID", payrollItemNonWage.ListID))
							prefixSQL = prefixSQL & " WHERE ListID=:ListID"
						End If

						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandOracle.ExecuteNonQuery()
					commandOracle.Dispose()
					GlobalVariable.gRowsUpdated += 1
				Else
					appendSQL = ""
					tmpSQL = ""
					prefixSQL = "INSERT INTO payrollitemnonwage ( "

					commandOracle = New OracleCommand

					With commandOracle
						.Parameters.Clear()

						' For the INSERT, ListID leads both lists, so positional binding lines up
						' with the first column.
						If (payrollItemNonWage.ListID <> "") Then
							.Parameters.Add(New OracleParameter("ListID", payrollItemNonWage.ListID))
							appendSQL = appendSQL & "ListID"
							tmpSQL = tmpSQL & ":ListID"
						End If

						If (payrollItemNonWage.TimeCreated <> "") Then
							.Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(payrollItemNonWage.TimeCreated)))
							appendSQL = appendSQL & ",TimeCreated"
							tmpSQL = tmpSQL & ",:TimeCreated"
						End If

						If (payrollItemNonWage.TimeModified <> "") Then
							.Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(payrollItemNonWage.TimeModified)))
							appendSQL = appendSQL & ",TimeModified"
							tmpSQL = tmpSQL & ",:TimeModified"
						End If

						If (payrollItemNonWage.EditSequence <> "") Then
							.Parameters.Add(New OracleParameter("EditSequence", payrollItemNonWage.EditSequence))
							appendSQL = appendSQL & ",EditSequence"
							tmpSQL = tmpSQL & ",:EditSequence"
						End If

						If (payrollItemNonWage.Name <> "") Then
							.Parameters.Add(New OracleParameter("Name", payrollItemNonWage.Name))
							appendSQL = appendSQL & ",Name"
							tmpSQL = tmpSQL & ",:Name"
						End If

						If (payrollItemNonWage.IsActive <> "") Then
							.Parameters.Add(New OracleParameter("IsActive", payrollItemNonWage.IsActive))
							appendSQL = appendSQL & ",IsActive"
							tmpSQL = tmpSQL & ",:IsActive"
						End If

						If (payrollItemNonWage.NonWageType <> "") Then
							.Parameters.Add(New OracleParameter("NonWageType", payrollItemNonWage.NonWageType))
							appendSQL = appendSQL & ",NonWageType"
							tmpSQL = tmpSQL & ",:NonWageType"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_ListID <> "") Then
							.Parameters.Add(New OracleParameter("ExpenseAccountRef_ListID", payrollItemNonWage.ExpenseAccountRef_ListID))
							appendSQL = appendSQL & ",ExpenseAccountRef_ListID"
							tmpSQL = tmpSQL & ",:ExpenseAccountRef_ListID"
						End If

						If (payrollItemNonWage.ExpenseAccountRef_FullName <> "") Then
							.Parameters.Add(New OracleParameter("ExpenseAccountRef_FullName", payrollItemNonWage.ExpenseAccountRef_FullName))
							appendSQL = appendSQL & ",ExpenseAccountRef_FullName"
							tmpSQL = tmpSQL & ",:ExpenseAccountRef_FullName"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_ListID <> "") Then
							.Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID", payrollItemNonWage.LiabilityAccountRef_ListID))
							appendSQL = appendSQL & ",LiabilityAccountRef_ListID"
							tmpSQL = tmpSQL & ",:LiabilityAccountRef_ListID"
						End If

						If (payrollItemNonWage.LiabilityAccountRef_FullName <> "") Then
							.Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName", payrollItemNonWage.LiabilityAccountRef_FullName))
							appendSQL = appendSQL & ",LiabilityAccountRef_FullName"
							tmpSQL = tmpSQL & ",:LiabilityAccountRef_FullName"
						End If

						If (payrollItemNonWage.UserData <> "") Then
							.Parameters.Add(New OracleParameter("UserData", payrollItemNonWage.UserData))
							appendSQL = appendSQL & ",UserData"
							tmpSQL = tmpSQL & ",:UserData"
						End If

						' Example: ListID and Name give "INSERT INTO payrollitemnonwage (
						' ListID,Name ) VALUES ( :ListID,:Name )".
						prefixSQL = prefixSQL & appendSQL & " ) VALUES ( " & tmpSQL & " )"

						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = prefixSQL
					End With

					commandOracle.ExecuteNonQuery()
					commandOracle.Dispose()

					GlobalVariable.gRowsAdded += 1
				End If
			Catch ex As Exception
				' Disposes the shared command if the exception skipped its normal Dispose, then
				' logs and records the error for this record only.
				If commandOracle IsNot Nothing Then commandOracle.Dispose()
				glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & payrollItemNonWage.ListID & ". " & prefixSQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
			End Try
		Next
	End Sub

#End Region


#Region "Walk Response Data"
	''' <summary>
	''' Walks through PayrollItemNonWageQuery Response
	''' </summary>
	Private Sub WalkPayrollItemNonWageQueryRs()
		' Parses gResponse as XML. The first PayrollItemNonWageQueryRs element becomes the shared
		' gResponseNode.
		Try
			Dim xmldoc As New XmlDocument()
			xmldoc.LoadXml(gResponse)
			Dim nodeList As XmlNodeList = xmldoc.GetElementsByTagName("PayrollItemNonWageQueryRs")
			' With no response element there is nothing to parse, and the list stays empty.
			If nodeList.Count = 0 Then
				Return
			End If
			gResponseNode = nodeList.Item(0)

			' Negative status codes stop here. Convert.ToInt32 throws on a non-numeric code, and
			' the Catch below logs that.
			If Convert.ToInt32(gStatusCode) < 0 Then
				Return
			End If

			' An XPath starting with // searches the whole document rather than only below
			' gResponseNode, so every PayrollItemNonWageRet in the reply is collected.
			Dim rootItemNodeList As XmlNodeList = gResponseNode.SelectNodes("//PayrollItemNonWageRet")

			' Nodes are walked in document order. A failure inside one node skips only that
			' record.
			For i = 0 To rootItemNodeList.Count - 1
				Dim node As XmlNode = rootItemNodeList.Item(i)
				WalkPayrollItemNonWageRet(node)
			Next
		Catch ex As Exception
			glog.LogEntry(gError, "Error Parsing PayrollItemNonWage Table." & ex.Message, gMyName, False)
			NewError(TableNameQB, "WalkPayrollItemNonWageQueryRs", ex.Message, "")
		End Try
	End Sub

	''' <summary>
	''' Walks through PayrollItemNonWageRet Node
	''' </summary>
	''' <param name="PayrollItemNonWageRet"></param>
	Private Sub WalkPayrollItemNonWageRet(ByVal PayrollItemNonWageRet As XmlNode)
		' Builds one record from a Ret node. Each child element is read only when present, so
		' missing elements leave those properties unassigned.
		Try
			If (PayrollItemNonWageRet Is Nothing) Then
				Return
			End If

			Dim newPayrollItemNonWage As New PayrollItemNonWage()
			With newPayrollItemNonWage
				If Not (PayrollItemNonWageRet.SelectSingleNode("./ListID") Is Nothing) Then newPayrollItemNonWage.ListID = PayrollItemNonWageRet.SelectSingleNode("./ListID").InnerText
				' Times go through DateTimeFromQBToDB here, and the writers later pass the stored
				' text to Convert.ToDateTime. The helper's output must therefore be text that
				' Convert can parse, or every write of that record fails.
				If Not (PayrollItemNonWageRet.SelectSingleNode("./TimeCreated") Is Nothing) Then newPayrollItemNonWage.TimeCreated = DateTimeFromQBToDB(PayrollItemNonWageRet.SelectSingleNode("./TimeCreated").InnerText)
				If Not (PayrollItemNonWageRet.SelectSingleNode("./TimeModified") Is Nothing) Then newPayrollItemNonWage.TimeModified = DateTimeFromQBToDB(PayrollItemNonWageRet.SelectSingleNode("./TimeModified").InnerText)
				If Not (PayrollItemNonWageRet.SelectSingleNode("./EditSequence") Is Nothing) Then newPayrollItemNonWage.EditSequence = PayrollItemNonWageRet.SelectSingleNode("./EditSequence").InnerText
				If Not (PayrollItemNonWageRet.SelectSingleNode("./Name") Is Nothing) Then newPayrollItemNonWage.Name = PayrollItemNonWageRet.SelectSingleNode("./Name").InnerText
				If Not (PayrollItemNonWageRet.SelectSingleNode("./IsActive") Is Nothing) Then newPayrollItemNonWage.IsActive = PayrollItemNonWageRet.SelectSingleNode("./IsActive").InnerText
				If Not (PayrollItemNonWageRet.SelectSingleNode("./NonWageType") Is Nothing) Then newPayrollItemNonWage.NonWageType = PayrollItemNonWageRet.SelectSingleNode("./NonWageType").InnerText
				' Account references are nested elements. ListID and FullName are each read only
				' if present under their parent, so either can be set without the other.
				If Not (PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef") Is Nothing) Then
					If Not (PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/ListID") Is Nothing) Then newPayrollItemNonWage.ExpenseAccountRef_ListID = PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/ListID").InnerText
					If Not (PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/FullName") Is Nothing) Then newPayrollItemNonWage.ExpenseAccountRef_FullName = PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/FullName").InnerText
				End If
				If Not (PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef") Is Nothing) Then
					If Not (PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/ListID") Is Nothing) Then newPayrollItemNonWage.LiabilityAccountRef_ListID = PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/ListID").InnerText
					If Not (PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/FullName") Is Nothing) Then newPayrollItemNonWage.LiabilityAccountRef_FullName = PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/FullName").InnerText
				End If
			End With

			' The record is added only after all its fields were read, so an exception above
			' leaves it out of the list.
			payrollItemNonWageList.Add(newPayrollItemNonWage)
		Catch ex As Exception
			' Logs and records the error, and the caller goes on to the next node.
			glog.LogEntry(gError, ex.Message, gMyName, False)
			NewError(TableNameQB, "WalkPayrollItemNonWageRet", ex.Message, "")
		End Try
	End Sub

#End Region
#End Region

#Region "Public Events"
	''' <summary>
	''' Carries status text for display. It is raised before each major step and once per record
	''' while writing.
	''' </summary>
	Public Event StatusEvent(ByVal _Status As String)
	''' <summary>
	''' Reports (records sent so far, total records). Each writer raises it once per record before
	''' that record's write.
	''' </summary>
	Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
	''' <summary>
	''' Raised on cancellation, and also when Populate cannot open the database connection.
	''' </summary>
	Public Event CancelEvent()
#End Region

End Class
