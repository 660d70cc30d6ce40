' Moves BillingRate list records between QuickBooks and a relational database in both directions.
' Populate and RefreshFromQB send a query, parse the XML reply into billingRateList through
' WalkBillingRateQueryRs and WalkBillingRateRet, then SendResponseToDatabase upserts each parent
' row and replaces its billingrateperitemret child rows through the Access, SQL Server/Azure,
' MySQL or Oracle writer. UpdateQB goes the other way: it loads rows flagged add or refresh,
' attaches their child rows, and hands each to AddRecords or RefreshRecords. All steps share state
' through billingRateList and module-level globals, so each step reads what the previous call left
' there.
Imports Enumerations
Imports System.Xml
Imports SDKDB10
Imports System.IO
Imports LSSchedulerServerController
Imports System.Data.Common

''' <summary>
''' Each public entry point assigns a new billingRateList before it starts, so the list only ever
''' holds the records of the operation currently running.
''' </summary>
Public Class BillingRates
	'QuickBooks Table Item: BillingRate (BillingRate)

#Region "Members"
	''' <summary>
	''' Buffer shared by parsing and writing: the Walk methods append to it, and
	''' SendResponseToDatabase and its four writers read from it. Every operation assigns a new list
	''' first because the Walk methods only append and never clear it.
	''' </summary>
	Public billingRateList As New List(Of BillingRate)
#End Region

#Region "Constants"
	''' <summary>
	''' Element prefix for QuickBooks requests and the key under which errors are recorded with
	''' NewError. WalkBillingRateQueryRs looks for BillingRateQueryRs, BillingRateAddRs and
	''' BillingRateRet by literal names, not through this constant.
	''' </summary>
	Public Const TableNameQB As String = "BillingRate"
	''' <summary>
	''' Used by the record-count query and by the delete and create helpers. The UPDATE and INSERT
	''' statements in the writers spell billingrate literally, so renaming the table means changing
	''' those strings as well.
	''' </summary>
	Public Const TableNameDB As String = "billingrate"
	Public Const EnumTableName As qbTableName = qbTableName.BillingRate
	''' <summary>
	''' Insert and refresh are allowed, while update and delete are not. This matches UpdateQB,
	''' which acts only on rows whose Operation is "add" or "refresh".
	''' </summary>
	Public Const InsertAllows As Boolean = True
	Public Const UpdateAllows As Boolean = False
	Public Const DeleteAllows As Boolean = False
	Public Const FullPopulate As Boolean = True
	Public Const RefreshAllows As Boolean = True
#End Region

#Region "Events"

	''' <summary>
	''' Progress is reported only through these events. StatusEvent carries a text line. RecordEvent
	''' and ChildRecordEvent carry (sent, total) pairs. ChildTableEvent names the child table being
	''' written and is raised again with an empty string when that table is done. CancelEvent is
	''' raised each time a method stops because gCancel was set.
	''' </summary>
	Public Event StatusEvent(_Status As String)
	Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
	Public Event CancelEvent()
	Public Event ChildTableEvent(_TableName As String)
	Public Event ChildRecordEvent(_CountSent As Integer, _CountTotal As Integer)
#End Region

#Region "Populate"
	''' <summary>
	''' Full load from QuickBooks. Returns False on cancel, an empty response, status code -1, a
	''' missing database connection or an exception. Every other path returns True, including an
	''' empty table and an unsupported-version message, which are logged as warnings.
	''' </summary>
	Public Function Populate() As Boolean
		Try
			glog.LogEntry(gInfo, "Populating BillingRate Table.", gMyName, False)

			RaiseEvent StatusEvent("Populating BillingRate Table.")
			' Resets the sent counter so RecordEvent progress for this table starts again at 1.
			gRecordSent = 0

			' A fresh list is needed because WalkBillingRateQueryRs only appends.
			billingRateList = New List(Of BillingRate)

			RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
			' gCancel is checked between each network and database step. Every stop raises
			' CancelEvent and returns False before anything further is written.
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If
			' The count is read back as text in gRetCount. A value of "0" skips the data query
			' entirely and falls through to the status-message checks after the If block, which
			' log a warning and return True.
			GetRecordCountFullPopulateTables(TableNameQB, BillingRates.EnumTableName)

			'Process if BillingRate is empty
			If gRetCount = "0" Then
			Else
				RaiseEvent StatusEvent("Querying QuickBooks")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				' The checks below read gResponse and gStatusMessage after this request. An empty
				' gResponse means there is no reply to parse.
				SendRequestToQB(TableNameQB, BillingRates.EnumTableName)
				RaiseEvent StatusEvent("QuickBooks Queried")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				'Process if BillingRate has records
				If gResponse = "" Then
					' Without a reply there is nothing to parse, so the status message is logged
					' as an error and the table is left untouched.
					glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
					Return False
				End If

				' After this call gStatusCode decides the path. "-1" is a hard failure and "0"
				' means records came back. Any other code, for example "1", skips both branches
				' and reaches the message checks near the end, which return True.
				GetAttributes(TableNameQB)

				If gStatusCode = "-1" Then
					glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
					Return False
				End If

				' For status 0 the steps run in order: save a trace of the response, parse every
				' BillingRateRet into billingRateList, prepare the target tables, open the
				' connection, then write.
				If gStatusCode = "0" Then
					'Trace Save
					TracePopulateSave(TableNameQB, "")
					'Walk XmlDoc and Parse response.
					WalkBillingRateQueryRs(billingRateList, "", False)

					RaiseEvent StatusEvent("Sending records to database")
					If gCancel Then
						RaiseEvent CancelEvent()
						Return False
					End If

					' gtotalRecord is the denominator the writers pass to RecordEvent. It is set
					' after parsing so that it equals the number of records the writers will
					' iterate.
					gtotalRecord = billingRateList.Count
					gRecordSent = 0

					' In "del" mode with gTableHasRecords False, both the parent and the child
					' tables are recreated when gCreateTablesFromScratch is set; otherwise all
					' their rows are deleted. The child table is handled together with the parent
					' so no billingrateperitemret rows remain for parents that are gone. In any
					' other mode nothing is removed, and the writers choose UPDATE or INSERT for
					' each row.
					If (gAppendData = "del") And gCreateTablesFromScratch And (gTableHasRecords = False) Then
						'When deleting a table from the sdk, delete all the child tables too.
						gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
						gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "billingrateperitemret", gConnectionString)
					Else
						If (gAppendData = "del") And (gCreateTablesFromScratch = False) And (gTableHasRecords = False) Then
							DeleteRecordFromDB(TableNameDB, True)
							DeleteRecordFromDB("billingrateperitemret", True)
						End If
					End If
					' The connection is opened only after the create/delete helpers have run and
					' before any writer uses the connection objects. A failure here raises
					' CancelEvent and returns False without writing anything.
					If OpenDatabaseConnection() = False Then
						glog.LogEntry(gError, "Error Populating BillingRate Table. NO database connection.", gMyName, False)
						RaiseEvent CancelEvent()
						Return False
					End If

					'Send parsed records to database.
					SendResponseToDatabase()
					' True means the write ran, not that every row succeeded. The writers log and
					' record per-row errors without changing this result.
					Return True
				End If
			End If
			' This is an exact text match on the status message. Any other message falls through
			' to the generic warning below, and both paths return True.
			If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
				glog.LogEntry(gWarning, "BillingRate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
				Return True
			End If

			glog.LogEntry(gWarning, "Could not populate BillingRate Table. " & gStatusMessage, gMyName, False)
			Return True

		Catch ex As Exception
			' The exception is logged and recorded and the method returns False. Rows the writers
			' already executed stay in the database.
			glog.LogEntry(gError, "Error Populating BillingRate Table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "Error Populating BillingRate Table. ", ex.Message, "")
			Return False
		End Try
	End Function
#End Region

#Region "Refresh"
	''' <summary>
	''' Incremental update. It first handles records QuickBooks reports as deleted, then asks for
	''' changed records and upserts them. Unlike Populate, it neither recreates nor clears tables
	''' and does not call OpenDatabaseConnection. It returns True only when records were written;
	''' the "no matching object" cases return False.
	''' </summary>
	Public Function RefreshFromQB() As Boolean
		Try
			glog.LogEntry(gInfo, "Refreshing BillingRate Table.", gMyName, False)
			RaiseEvent StatusEvent("Refreshing BillingRate Table.")
			gRecordSent = 0

			billingRateList = New List(Of BillingRate)

			RaiseEvent StatusEvent("Querying QuickBooks")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If

			' Deletions are processed before the changed-record query. Any exception inside is
			' caught there, so a failure in this step does not stop the refresh.
			HandlesDeletedListFromQB()

			' An empty result from this request is reported further down as records that have not
			' changed since the last populate or refresh.
			SendRequestToQB_RefreshOperation(TableNameQB, BillingRates.EnumTableName)
			RaiseEvent StatusEvent("QuickBooks Queried")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If

			'Process response.
			'Process if BillingRate has records
			If gResponse = "" Then
				glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
				Return False
			End If

			' This is the same status handling as Populate: "-1" fails, "0" parses and writes, and
			' any other code falls through to the message checks.
			GetAttributes(TableNameQB)

			If gStatusCode = "-1" Then
				glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
				Return False
			End If

			'Process if BillingRate has records
			If gStatusCode = "0" Then
				TraceRefreshSave(TableNameQB)
				WalkBillingRateQueryRs(billingRateList, "", False)
				RaiseEvent StatusEvent("Sending records to database")
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If

				gtotalRecord = billingRateList.Count
				gRecordSent = 0

				SendResponseToDatabase()
				Return True
			End If
			'There are no records in the table. Or there is no change in the database. Please come back for records.
			If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
				glog.LogEntry(gInfo, "BillingRate table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
				Return False
			End If
			If gStatusMessage = "BillingRate table. A query request did not find a matching object in QuickBooks" Then
				glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
				Return False
			End If

			' Any other message is treated as an error, but nothing is recorded with NewError on
			' this path.
			glog.LogEntry(gError, "Error Refreshing BillingRate table. " & gStatusMessage, gMyName, False)
			Return False

		Catch ex As Exception
			glog.LogEntry(gError, "Error Refreshing BillingRate table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
			Return False
		End Try
	End Function
#End Region

#Region "Handles Deleted List From QB"
	''' <summary>
	''' Asks QuickBooks for deleted BillingRate entries and parses them into gListDeletedRetList.
	''' Two independent switches then decide whether the matching local rows are removed, whether
	''' the deletion records themselves are stored, or both. Errors are logged and recorded but
	''' never rethrown.
	''' </summary>
	Private Sub HandlesDeletedListFromQB()
		Try
			SendRequestToQB_ListDeletedQuery(TableNameQB, BillingRates.EnumTableName)

			GetAttributesListDeleted()
			' Only status 0 carries a deleted list. Any other code leaves the database untouched.
			If gStatusCode = "0" Then
				WalkListDeletedRetQueryRs()
				If gDeleteDeletedRecordsFromDatabase Then
					Dim result As Boolean = True
					' For each deleted ListID the child rows are removed before the parent row.
					' result starts as True, and the ListDeleted log line is written only if it is
					' still True after DeleteListRecordFromDB.
					For Each rec In gListDeletedRetList
						'need to add more if there is a child/children. 
						DeleteChildRecordFromDB("billingrateperitemret", rec.ListID)
						DeleteListRecordFromDB(TableNameDB, rec.ListID, result)
						If result Then
							glog.LogEntry(gInfo, CStr(rec.PrintData()), "ListDeleted", False)
						End If
					Next
				End If

				' This runs independently of the deletion switch above. Deletion records can
				' therefore be stored even when the rows are kept, or both can happen for the same
				' entry.
				If gSendDeletedRecordsToDatabase Then
					For Each ListDeletedRec In gListDeletedRetList
						SendListDeletedRecordsToDatabase(ListDeletedRec)
					Next
				End If
			End If

		Catch ex As Exception
			glog.LogEntry(gError, "Error HandlesDeletedListFromQB BillingRate table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
		End Try
	End Sub
#End Region

#Region "Update QB"
	''' <summary>
	''' Pushes database rows to QuickBooks. Rows flagged for refresh are read first, then rows
	''' flagged for add, and each row gets its child rows attached. Each row is sent on its own, so
	''' one failure does not stop the rest. Request and response XML for every row are collected in
	''' gRequestXmlList and gResponseXmlList and saved by TraceUpdateSave at the end.
	''' </summary>
	Public Function UpdateQB() As Boolean
		Try

			glog.LogEntry(gInfo, "Updating to QuickBooks. BillingRate table.", gMyName, False)
			RaiseEvent StatusEvent("Updating to QuickBooks. BillingRate table.")

			gRecordSent = 0

			' _requestID starts at 1 and is incremented once per row, including when the row
			' throws, so every row's request carries its own number. Example: the third row sent
			' gets 3. Rows whose Operation is neither "add" nor "refresh" still use up a number.
			Dim _requestID As Integer = 1

			' Recreating both lists here means the trace saved at the end holds only this run's
			' pairs, each keyed by the row's ListID.
			gResponseXmlList = New List(Of Tuple(Of String, String))
			gRequestXmlList = New List(Of Tuple(Of String, String))

			billingRateList = New List(Of BillingRate)

			' Each reader is closed before the next one is requested through the same variable.
			' Because the refresh reader runs first, billingRateList holds the refresh rows ahead
			' of the add rows, which sets the order in which requests are sent.
			dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
			If dataReaderObject IsNot Nothing Then
				Do While dataReaderObject.Read()
					'Note: Initialize must be in the loop.
					Dim rec As New BillingRate

					'Fill BillingRate with data reader records.
					rec.SetDataFromDB(dataReaderObject)
					billingRateList.Add(rec)
				Loop
				dataReaderObject.Close()
			End If
			dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
			If dataReaderObject IsNot Nothing Then
				Do While dataReaderObject.Read()
					'Note: Initialize must be in the loop.
					Dim rec As New BillingRate

					'Fill BillingRate with data reader records.
					rec.SetDataFromDB(dataReaderObject)
					billingRateList.Add(rec)
				Loop
				dataReaderObject.Close()
			End If

			If gCancel Then
				RaiseEvent CancelEvent()
				Return False
			End If
			' Child rows are looked up by the parent's ListID and attached before any request is
			' sent, so each record carries its billingrateperitemret rows when it is handed on. A
			' cancel here stops before anything reaches QuickBooks.
			For Each rec In billingRateList
				'Support for Child
				dataReaderObject = GetDataRecordsByTableChildName("billingrateperitemret", rec.ListID)
				Do While dataReaderObject.Read()
					'Note: Initialize must be in the loop.
					Dim tempchild As New BillingRatePerItemRet

					'Fill BillingRatePerItemRet with data reader records.
					tempchild.SetDataFromDB(dataReaderObject)
					rec.billingRatePerItemRetList.Add(tempchild)
				Loop
				dataReaderObject.Close()
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If
			Next
			' The add and refresh totals come from the table entry for gCurrentTableNameDB, not
			' from billingRateList. gRecordAddCount is the denominator AddRecords passes to
			' RecordEvent.
			gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
			gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount
			' For Each keeps enumerating this list object even though AddRecords and
			' RefreshRecords assign a new list to billingRateList while writing their results. The
			' loop therefore still visits every row read above.
			For Each rec In billingRateList
				Try
					' gIDKEYUpdating and gUserData are globals read by AddRecords and
					' RefreshRecords. The refresh request is built from gIDKEYUpdating, and
					' gUserData is copied onto the parsed result so the UserData column survives
					' the round trip.
					gIDKEYUpdating = rec.ListID
					gUserData = rec.UserData
					If rec.Operation = "add" Then
						AddRecords(rec, _requestID)
					End If
					If rec.Operation = "refresh" Then
						RefreshRecords(rec)
					End If

					_requestID = _requestID + 1
				Catch ex As Exception
					_requestID = _requestID + 1
					glog.LogEntry(gError, "Error Updating QuickBooks BillingRate table. ListID:" & rec.ListID & ". " & ex.Message, gMyName, False)
					NewError(TableNameQB, "UpdateQB", ex.Message, rec.ListID)
					Continue For
				End Try

				' Cancel is checked between rows, so the row already in progress finishes before
				' the run stops.
				If gCancel Then
					RaiseEvent CancelEvent()
					Return False
				End If
			Next rec
			TraceUpdateSave(TableNameQB)

			Return True

		Catch ex As Exception
			glog.LogEntry(gError, "Error Updating QuickBooks BillingRate table. " & ex.Message, gMyName, False)
			NewError(TableNameQB, "UpdateQB", ex.Message, "")
			Return False
		End Try
	End Function

	''' <summary>
	''' Sends one add request for a database row and records the outcome. There are four outcomes:
	''' CheckBeforeSend fails, the XML body fails, QuickBooks returns an error, or the add succeeds.
	''' On success with gRefreshDatabase set, the staged row is replaced by the record QuickBooks
	''' returned. Every outcome except an exception or a cancel adds a request/response pair to the
	''' trace lists.
	''' </summary>
	Private Sub AddRecords(_tempBillingRate As BillingRate, _requestID As Integer)
		Try
			RaiseEvent StatusEvent("Adding records to QuickBooks")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return
			End If

			Dim CheckBeforeSend As String = ""
			'Important one. This verifies all the objects are ready.
			CheckBeforeSend = _tempBillingRate.CheckBeforeSend_AddRq
			If CheckBeforeSend = "" Then
				BuildXmlTableHeaderAddRq(TableNameQB, _requestID) 'This just builds the first line and the table.
				' A non-empty result (the builder has logged and recorded the error) ends this
				' record here, before the footer is built and before anything is sent, and marks
				' the row as a failed add.
				Dim result = _tempBillingRate.BuildXml_AddRq
				If result <> "" Then
					gRequestXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gXmlBuilder.GetXmlRequest))
					gResponseXmlList.Add(Tuple.Create(_tempBillingRate.ListID, result))
					gOperationResult = "Error"
					SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
					RaiseEvent StatusEvent("Error parsing record from database...")
					Return
				End If
				' The footer is built only after a successful body. NewSendRequest then sends the
				' complete request, and its reply becomes gResponse, which the steps below parse.
				BuildXmlTableFooterAddRq(TableNameQB)

				gResponse = gXmlBuilder.NewSendRequest()

				' gOperationResult becomes "Error" when gResponseQBError has text, and otherwise
				' takes gStatusSeverity. The branches below may overwrite it before calling
				' SetOperationFieldListID.
				GetAttributesFromAddRs(TableNameQB)
				If gResponseQBError <> "" Then
					gOperationResult = "Error"
				Else
					gOperationResult = gStatusSeverity
				End If
				gRequestXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gXmlBuilder.GetXmlRequest))
				gResponseXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gResponse))
				' Success needs both a severity other than "Error" and a non-empty response.
				' gRecordAdded is not reset anywhere in this class, so RecordEvent reports a
				' running count against gRecordAddCount.
				If gStatusSeverity <> "Error" And gResponse <> "" Then

					gRecordAdded = gRecordAdded + 1
					RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
					'If RefreshDatabase Then add new ListID
					If gRefreshDatabase Then

						' The staged row is deleted by its local ListID before the response is
						' written, because the record QuickBooks returns carries its own ListID.
						' Without this delete the table would hold the staged row and the returned
						' one side by side.
						DeleteListRecordFromDB(TableNameDB, _tempBillingRate.ListID, False)

						' The new list receives only the added record, parsed from the
						' BillingRateAddRs element. UserData is copied onto it because
						' WalkBillingRateRet does not read UserData, and the operation field is
						' then set under the ListID from the response. If the response holds no
						' BillingRateRet, First() throws and the outer catch logs it.
						billingRateList = New List(Of BillingRate)
						'Walk Xml and send to Db
						WalkBillingRateQueryRs(billingRateList, gResponse, True)

						billingRateList.First().UserData = gUserData

						'send it to the database
						SendResponseToDatabase()
						gOperationResult = "Added"

						SetOperationFieldListID(TableNameDB, billingRateList.First().ListID)

						RaiseEvent StatusEvent("Record refreshed on the database...")
					Else
						' Without a database refresh, the row is marked "Added" only when
						' gSetOperationFieldToResult is set; otherwise the row is left as it was.
						If gSetOperationFieldToResult Then
							gOperationResult = "Added"
							SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
						End If
					End If
				Else
					' On a QuickBooks error the row is always marked "Error". The validation
					' branch below marks it only when gSetOperationFieldToResult is set.
					NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
					glog.LogEntry(gError, "Error adding record. Table: BillingRate. " & gStatusMessage, gMyName, False)
					gOperationResult = "Error"
					'use the ListID to update appropriate record in database with the ResultStatusCode and ResultStatusMessage.
					SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
					RaiseEvent StatusEvent("Error adding record from QuickBooks...")
				End If
			Else
				' Validation failed, so nothing is sent. The request entry is read from
				' gXmlBuilder without building a header for this row, and the CheckBeforeSend text
				' is stored as the response entry.
				gRequestXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gXmlBuilder.GetXmlRequest))
				gResponseXmlList.Add(Tuple.Create(_tempBillingRate.ListID, CheckBeforeSend))
				glog.LogEntry(gError, "BillingRate table. ListID: " & _tempBillingRate.ListID & ". Error . " & CheckBeforeSend, gMyName, False)
				If gSetOperationFieldToResult Then
					gOperationResult = "Error"
					SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
				End If

				NewError(TableNameQB, "AddRecords", CheckBeforeSend, gIDKEYUpdating)

				RaiseEvent StatusEvent("Error parsing record from database...")
			End If

		Catch ex As Exception
			glog.LogEntry(gError, "Error adding record to QuickBooks from database. BillingRate table. ListID: " & _tempBillingRate.ListID & ex.Message, gMyName, False)
			NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
		End Try
	End Sub

	''' <summary>
	''' Re-reads one record from QuickBooks by gIDKEYUpdating, which UpdateQB sets, and writes it
	''' back through SendResponseToDatabase, then marks the row "Refreshed". Unlike AddRecords it
	''' deletes nothing first; the writers match the existing row by ListID.
	''' </summary>
	Private Sub RefreshRecords(_tempBillingRate As BillingRate)
		Try
			RaiseEvent StatusEvent("Refreshing records from QuickBooks")
			If gCancel Then
				RaiseEvent CancelEvent()
				Return
			End If
			' The request is built from the global gIDKEYUpdating, not from the _tempBillingRate
			' argument, which is used only in the exception log text.
			SendRequestToQB_ListID(TableNameQB, BillingRates.EnumTableName, gIDKEYUpdating)
			GetAttributes(TableNameQB)

			' Success needs a severity other than "Error" and a non-empty response. The response
			' is parsed as a query response. If the parse yields no record, First() throws and the
			' catch below logs it.
			If gStatusSeverity <> "Error" And gResponse <> "" Then
				billingRateList = New List(Of BillingRate)
				'Walk Xml and send to Db
				WalkBillingRateQueryRs(billingRateList, gResponse, False)

				billingRateList.First().UserData = gUserData

				SendResponseToDatabase()
				gOperationResult = "Refreshed"
				SetOperationFieldListID(TableNameDB, billingRateList.First().ListID)

				RaiseEvent StatusEvent("Record refreshed on the database...")
			Else
				' The "no matching object" message gets an extra warning, but the error log entry
				' and NewError below are written for every failure, including this one.
				If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
					glog.LogEntry(gWarning, "BillingRate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
				End If
				glog.LogEntry(gError, "Error Refreshing database BillingRate Table. " & gStatusMessage, gMyName, False)
				NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
			End If

		Catch ex As Exception
			glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. BillingRate table. ListID:" & _tempBillingRate.ListID & ". " & ex.Message, gMyName, False)
			NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
		End Try
	End Sub
#End Region

#Region "Send Response To Database"
	Private Sub SendResponseToDatabase()
		Try
			' SQLServer and Azure share the SQL Server path; any other DbType writes nothing.
			' Per-record errors are caught inside each method, so this catch sees only what
			' escapes them.
			Select Case gDatabaseSchema.DbType
				Case DatabaseType.Access
					AccessPopulate()
				Case DatabaseType.Azure
					SQLServerPopulate()
				Case DatabaseType.SQLServer
					SQLServerPopulate()
				Case DatabaseType.MySQL
					MySQLServerPopulate()
				Case DatabaseType.Oracle
					OraclePopulate()
			End Select
		Catch ex As Exception
			glog.LogEntry(gError, "Error Sending BillingRate Response to database. " & ex.Message, gMyName, False)
		End Try
	End Sub

	''' <summary>
	''' Writes billingRateList to Access in two passes. First each parent row is updated or
	''' inserted; then, for each parent that has child rows, its old child rows are deleted and the
	''' new ones inserted. OleDb binds parameters by position, so the order of the AddWithValue
	''' calls must match the order of the placeholders in the text. That holds because each field
	''' adds its parameter and its SQL fragment together.
	''' </summary>
	Private Sub AccessPopulate()
		Dim SQLCOUNT As String = ""
		Dim SQL As String = ""
		Dim SQLCOLUMNS As String = ""
		Dim SQLVALUES As String = ""
		' lCount is declared As Object so that whatever numeric type the provider returns can be
		' compared with > 0 through late binding. It is set only when the count query runs. When
		' the query is skipped, the previous record's value decides; for the first record it is 0,
		' which selects INSERT.
		Dim lCount As Object = 0
		Dim lChildCount As Long = 0
		' lChildTotal adds up the child counts of the parents written in the first pass and is the
		' total that ChildRecordEvent reports in the second pass.
		Dim lChildTotal As Long = 0

		For Each rec In billingRateList
			Try
				RaiseEvent StatusEvent("Sending to database: BillingRate")
				gRecordSent = gRecordSent + 1
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				' The existence check runs when user data is supported, when gAppendData is empty,
				' or when the table already had records. In the remaining case, a "del" run into
				' an empty table, rows are inserted without checking.
				If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
					SQLCOUNT = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
					commandAccess = New OleDb.OleDbCommand(SQLCOUNT, oConnAccess)
					' If(rec.ListID, "") passes an empty string instead of Nothing, so the
					' parameter always has a value.
					commandAccess.Parameters.AddWithValue("@ListID", If(rec.ListID, ""))
					lCount = commandAccess.ExecuteScalar()
				End If

				' Example: a ListID already present in the table gives lCount = 1 and an UPDATE,
				' while an unseen ListID gives 0 and an INSERT.
				If lCount > 0 Then
					SQL = "UPDATE billingrate Set "
					commandAccess = New OleDb.OleDbCommand
					With commandAccess
						.Parameters.Clear()
						' Only the first SET column is written without a leading comma. When
						' TimeCreated is empty, the comma left in front is removed before the WHERE.
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQL = SQL & "TimeCreated =@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQL = SQL & ",TimeModified=@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQL = SQL & ",EditSequence=@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQL = SQL & ",Name=@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQL = SQL & ",BillingRateType=@BillingRateType"
						End If
						' Convert.ToDateTime and Convert.ToDecimal throw on text that does not
						' parse. The catch below then skips this record and logs the SQL text
						' built up to that point.
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQL = SQL & ",FixedBillingRate=@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQL = SQL & ",UserData=@UserData"
						End If
						SQL = SQL.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
						' ListID is bound last because its placeholder comes last in the text,
						' after every SET column.
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQL = SQL & " WHERE ListID=@ListID"
						End If
						.Connection = oConnAccess
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandAccess.ExecuteNonQuery()
					gRowsUpdated = gRowsUpdated + 1
				Else
					' INSERT lists only the non-empty fields, so the empty ones take the column
					' default. Example: ListID "A1", Name "Standard" and FixedBillingRate "75.00",
					' with everything else empty, build INSERT INTO billingrate (
					' ListID,Name,FixedBillingRate ) VALUES ( @ListID,@Name,@FixedBillingRate )
					' with three parameters in that order.
					SQLCOLUMNS = ""
					SQLVALUES = ""
					SQL = "INSERT INTO billingrate ( "
					commandAccess = New OleDb.OleDbCommand
					With commandAccess
						.Parameters.Clear()
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQLCOLUMNS = SQLCOLUMNS & "ListID"
							SQLVALUES = SQLVALUES & "@ListID"
						End If
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeCreated"
							SQLVALUES = SQLVALUES & ",@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeModified"
							SQLVALUES = SQLVALUES & ",@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQLCOLUMNS = SQLCOLUMNS & ",EditSequence"
							SQLVALUES = SQLVALUES & ",@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQLCOLUMNS = SQLCOLUMNS & ",Name"
							SQLVALUES = SQLVALUES & ",@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQLCOLUMNS = SQLCOLUMNS & ",BillingRateType"
							SQLVALUES = SQLVALUES & ",@BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQLCOLUMNS = SQLCOLUMNS & ",FixedBillingRate"
							SQLVALUES = SQLVALUES & ",@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQLCOLUMNS = SQLCOLUMNS & ",UserData"
							SQLVALUES = SQLVALUES & ",@UserData"
						End If
						SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
						.Connection = oConnAccess
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandAccess.ExecuteNonQuery()
					gRowsAdded = gRowsAdded + 1
				End If

				' Child counts are added only for parents whose write did not throw, because the
				' catch skips this line.
				lChildTotal = lChildTotal + rec.billingRatePerItemRetList.Count
			Catch ex As Exception
				' A failed parent is logged with the SQL text built so far and skipped, and the
				' loop continues. Any child rows it has are still written in the second pass.
				glog.LogEntry(gError, "Error Populating Access db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Access", ex.Message, rec.ListID)
			End Try
		Next


		'BillingRatePerItemRet table
		For Each rec In billingRateList
			' Children are replaced, not upserted: all rows for this ListID are deleted and the
			' list is inserted again. A parent whose child list is empty is skipped, so its
			' existing child rows stay in the table.
			If gSupportSubTablesPopulate Then
				If rec.billingRatePerItemRetList.Count > 0 Then
					If gCancel Then
						RaiseEvent CancelEvent()
						Return
					End If
					DeleteChildRecordFromDB("billingrateperitemret", rec.ListID)
					RaiseEvent ChildTableEvent("BillingRatePerItemRet")
					RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
					' lChildCount restarts at 0 for each parent, while lChildTotal covers all
					' parents. Example: two parents with 3 and 2 children give lChildTotal 5 and
					' events (1,5),(2,5),(3,5), then (1,5),(2,5).
					lChildCount = 0
					For Each _tempbillingRatePerItemRet In rec.billingRatePerItemRetList
						Try
							lChildCount = lChildCount + 1
							RaiseEvent ChildRecordEvent(lChildCount, lChildTotal)
							SQLCOLUMNS = ""
							SQLVALUES = ""
							SQL = "INSERT INTO billingrateperitemret ( "
							commandAccess = New OleDb.OleDbCommand
							With commandAccess
								.Parameters.Clear()
								If _tempbillingRatePerItemRet.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", _tempbillingRatePerItemRet.ItemRef_ListID)
									SQLCOLUMNS = SQLCOLUMNS & "ItemRef_ListID"
									SQLVALUES = SQLVALUES & "@ItemRef_ListID"
								End If
								If _tempbillingRatePerItemRet.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", _tempbillingRatePerItemRet.ItemRef_FullName)
									SQLCOLUMNS = SQLCOLUMNS & ",ItemRef_FullName"
									SQLVALUES = SQLVALUES & ",@ItemRef_FullName"
								End If
								If _tempbillingRatePerItemRet.CustomRate <> "" Then
									.Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRate))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRate"
									SQLVALUES = SQLVALUES & ",@CustomRate"
								End If
								If _tempbillingRatePerItemRet.CustomRatePercent <> "" Then
									.Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRatePercent))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRatePercent"
									SQLVALUES = SQLVALUES & ",@CustomRatePercent"
								End If
								If _tempbillingRatePerItemRet.AdjustPercentage <> "" Then
									.Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(_tempbillingRatePerItemRet.AdjustPercentage))
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustPercentage"
									SQLVALUES = SQLVALUES & ",@AdjustPercentage"
								End If
								If _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo <> "" Then
									.Parameters.AddWithValue("@AdjustBillingRateRelativeTo", _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo)
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustBillingRateRelativeTo"
									SQLVALUES = SQLVALUES & ",@AdjustBillingRateRelativeTo"
								End If
								If _tempbillingRatePerItemRet.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", _tempbillingRatePerItemRet.PARENT_IDKEY)
									SQLCOLUMNS = SQLCOLUMNS & ",PARENT_IDKEY"
									SQLVALUES = SQLVALUES & ",@PARENT_IDKEY"
								End If
								' A SeqNum of -1 means unset, and the column is then left out.
								' WalkBillingRateRet numbers children from 1 in XML order. The
								' value is passed as text.
								If _tempbillingRatePerItemRet.SeqNum <> -1 Then
									.Parameters.AddWithValue("@SeqNum", _tempbillingRatePerItemRet.SeqNum.ToString)
									SQLCOLUMNS = SQLCOLUMNS & ",SeqNum"
									SQLVALUES = SQLVALUES & ",@SeqNum"
								End If

								SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
								.Connection = oConnAccess
								.CommandType = CommandType.Text
								.CommandText = SQL
							End With
							commandAccess.ExecuteNonQuery()
						Catch ex As Exception
							glog.LogEntry(gError, "Error Populating Access db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
							NewError("BillingRatePerItemRet", "Populating Access", ex.Message, "")
						End Try
					Next

					' The empty table name tells listeners that the child table for this parent is
					' finished.
					RaiseEvent ChildTableEvent("")
				End If
			End If
		Next

	End Sub

	Private Sub SQLServerPopulate()
		Dim SQLCOUNT As String = ""
		Dim SQL As String = ""
		Dim SQLCOLUMNS As String = ""
		Dim SQLVALUES As String = ""
		Dim lCount As Object = 0
		Dim lChildCount As Long = 0
		Dim lChildTotal As Long = 0

		For Each rec In billingRateList
			Try
				RaiseEvent StatusEvent("Sending to database: BillingRate")
				gRecordSent = gRecordSent + 1
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				' Same existence check as AccessPopulate. When it is skipped, lCount again carries
				' over from the previous record.
				If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
					SQLCOUNT = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
					commandSQL = New SqlClient.SqlCommand(SQLCOUNT, oConnSQL)
					commandSQL.Parameters.AddWithValue("@ListID", If(rec.ListID, ""))
					lCount = commandSQL.ExecuteScalar()
				End If

				If lCount > 0 Then
					SQL = "UPDATE billingrate Set "
					commandSQL = New SqlClient.SqlCommand
					With commandSQL
						.Parameters.Clear()
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQL = SQL & "TimeCreated =@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQL = SQL & ",TimeModified=@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQL = SQL & ",EditSequence=@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQL = SQL & ",Name=@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQL = SQL & ",BillingRateType=@BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQL = SQL & ",FixedBillingRate=@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQL = SQL & ",UserData=@UserData"
						End If
						' Removing the comma after Set covers rows with no TimeCreated, where the
						' first fragment appended starts with a comma.
						SQL = SQL.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQL = SQL & " WHERE ListID=@ListID"
						End If
						.Connection = oConnSQL
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandSQL.ExecuteNonQuery()
					gRowsUpdated = gRowsUpdated + 1
				Else
					SQLCOLUMNS = ""
					SQLVALUES = ""
					SQL = "INSERT INTO billingrate ( "
					commandSQL = New SqlClient.SqlCommand
					With commandSQL
						.Parameters.Clear()
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQLCOLUMNS = SQLCOLUMNS & "ListID"
							SQLVALUES = SQLVALUES & "@ListID"
						End If
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeCreated"
							SQLVALUES = SQLVALUES & ",@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeModified"
							SQLVALUES = SQLVALUES & ",@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQLCOLUMNS = SQLCOLUMNS & ",EditSequence"
							SQLVALUES = SQLVALUES & ",@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQLCOLUMNS = SQLCOLUMNS & ",Name"
							SQLVALUES = SQLVALUES & ",@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQLCOLUMNS = SQLCOLUMNS & ",BillingRateType"
							SQLVALUES = SQLVALUES & ",@BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQLCOLUMNS = SQLCOLUMNS & ",FixedBillingRate"
							SQLVALUES = SQLVALUES & ",@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQLCOLUMNS = SQLCOLUMNS & ",UserData"
							SQLVALUES = SQLVALUES & ",@UserData"
						End If
						' Example: with only ListID and Name set this builds INSERT INTO
						' billingrate ( ListID,Name ) VALUES ( @ListID,@Name ).
						SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
						.Connection = oConnSQL
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandSQL.ExecuteNonQuery()
					gRowsAdded = gRowsAdded + 1
				End If

				lChildTotal = lChildTotal + rec.billingRatePerItemRetList.Count
			Catch ex As Exception
				glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Sql server db", ex.Message, rec.ListID)
			End Try
		Next
		' The child pass starts only after every parent has been written, so lChildTotal is
		' complete before the first ChildRecordEvent is raised.
		For Each rec In billingRateList
			If gSupportSubTablesPopulate Then
				If rec.billingRatePerItemRetList.Count > 0 Then
					RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
					If gCancel Then
						RaiseEvent CancelEvent()
						Return
					End If
					DeleteChildRecordFromDB("billingrateperitemret", rec.ListID)
					RaiseEvent ChildTableEvent("BillingRatePerItemRet")
					RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
					lChildCount = 0
					' Each child insert has its own catch, so a failing child is logged and the
					' remaining children of the same parent are still inserted.
					For Each _tempbillingRatePerItemRet In rec.billingRatePerItemRetList
						Try
							lChildCount = lChildCount + 1
							RaiseEvent ChildRecordEvent(lChildCount, lChildTotal)
							SQLCOLUMNS = ""
							SQLVALUES = ""
							SQL = "INSERT INTO billingrateperitemret ( "
							commandSQL = New SqlClient.SqlCommand
							With commandSQL
								.Parameters.Clear()
								If _tempbillingRatePerItemRet.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", _tempbillingRatePerItemRet.ItemRef_ListID)
									SQLCOLUMNS = SQLCOLUMNS & "ItemRef_ListID"
									SQLVALUES = SQLVALUES & "@ItemRef_ListID"
								End If
								If _tempbillingRatePerItemRet.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", _tempbillingRatePerItemRet.ItemRef_FullName)
									SQLCOLUMNS = SQLCOLUMNS & ",ItemRef_FullName"
									SQLVALUES = SQLVALUES & ",@ItemRef_FullName"
								End If
								If _tempbillingRatePerItemRet.CustomRate <> "" Then
									.Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRate))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRate"
									SQLVALUES = SQLVALUES & ",@CustomRate"
								End If
								If _tempbillingRatePerItemRet.CustomRatePercent <> "" Then
									.Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRatePercent))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRatePercent"
									SQLVALUES = SQLVALUES & ",@CustomRatePercent"
								End If
								If _tempbillingRatePerItemRet.AdjustPercentage <> "" Then
									.Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(_tempbillingRatePerItemRet.AdjustPercentage))
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustPercentage"
									SQLVALUES = SQLVALUES & ",@AdjustPercentage"
								End If
								If _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo <> "" Then
									.Parameters.AddWithValue("@AdjustBillingRateRelativeTo", _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo)
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustBillingRateRelativeTo"
									SQLVALUES = SQLVALUES & ",@AdjustBillingRateRelativeTo"
								End If
								If _tempbillingRatePerItemRet.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", _tempbillingRatePerItemRet.PARENT_IDKEY)
									SQLCOLUMNS = SQLCOLUMNS & ",PARENT_IDKEY"
									SQLVALUES = SQLVALUES & ",@PARENT_IDKEY"
								End If
								If _tempbillingRatePerItemRet.SeqNum <> -1 Then
									.Parameters.AddWithValue("@SeqNum", _tempbillingRatePerItemRet.SeqNum.ToString)
									SQLCOLUMNS = SQLCOLUMNS & ",SeqNum"
									SQLVALUES = SQLVALUES & ",@SeqNum"
								End If

								SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
								.Connection = oConnSQL
								.CommandType = CommandType.Text
								.CommandText = SQL
							End With
							commandSQL.ExecuteNonQuery()
						Catch ex As Exception
							glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
							NewError("BillingRatePerItemRet", "Populating Sql server db", ex.Message, "")
						End Try
					Next

					RaiseEvent ChildTableEvent("")
				End If
			End If
		Next

	End Sub

	Private Sub MySQLServerPopulate()
		Dim SQLCOUNT As String = ""
		Dim SQL As String = ""
		Dim SQLCOLUMNS As String = ""
		Dim SQLVALUES As String = ""
		Dim lCount As Object = 0
		Dim lChildCount As Long = 0
		Dim lChildTotal As Long = 0

		For Each rec In billingRateList
			Try
				RaiseEvent StatusEvent("Sending to database: BillingRate")
				gRecordSent = gRecordSent + 1
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				' Same existence check and lCount carry-over as the other writers.
				If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
					SQLCOUNT = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
					commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SQLCOUNT, oConnMySQL)
					commandMySQL.Parameters.AddWithValue("@ListID", If(rec.ListID, ""))
					lCount = commandMySQL.ExecuteScalar()
				End If

				If lCount > 0 Then
					SQL = "UPDATE billingrate Set "
					commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
					With commandMySQL
						.Parameters.Clear()
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQL = SQL & "TimeCreated =@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQL = SQL & ",TimeModified=@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQL = SQL & ",EditSequence=@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQL = SQL & ",Name=@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQL = SQL & ",BillingRateType=@BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQL = SQL & ",FixedBillingRate=@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQL = SQL & ",UserData=@UserData"
						End If
						SQL = SQL.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQL = SQL & " WHERE ListID=@ListID"
						End If
						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandMySQL.ExecuteNonQuery()
					gRowsUpdated = gRowsUpdated + 1
				Else
					SQLCOLUMNS = ""
					SQLVALUES = ""
					SQL = "INSERT INTO billingrate ( "
					commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
					With commandMySQL
						.Parameters.Clear()
						If rec.ListID <> "" Then
							.Parameters.AddWithValue("@ListID", rec.ListID)
							SQLCOLUMNS = SQLCOLUMNS & "ListID"
							SQLVALUES = SQLVALUES & "@ListID"
						End If
						If rec.TimeCreated <> "" Then
							.Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeCreated"
							SQLVALUES = SQLVALUES & ",@TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeModified"
							SQLVALUES = SQLVALUES & ",@TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.AddWithValue("@EditSequence", rec.EditSequence)
							SQLCOLUMNS = SQLCOLUMNS & ",EditSequence"
							SQLVALUES = SQLVALUES & ",@EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.AddWithValue("@Name", rec.Name)
							SQLCOLUMNS = SQLCOLUMNS & ",Name"
							SQLVALUES = SQLVALUES & ",@Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.AddWithValue("@BillingRateType", rec.BillingRateType)
							SQLCOLUMNS = SQLCOLUMNS & ",BillingRateType"
							SQLVALUES = SQLVALUES & ",@BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate))
							SQLCOLUMNS = SQLCOLUMNS & ",FixedBillingRate"
							SQLVALUES = SQLVALUES & ",@FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.AddWithValue("@UserData", rec.UserData)
							SQLCOLUMNS = SQLCOLUMNS & ",UserData"
							SQLVALUES = SQLVALUES & ",@UserData"
						End If
						SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
						.Connection = oConnMySQL
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandMySQL.ExecuteNonQuery()
					gRowsAdded = gRowsAdded + 1
				End If

				lChildTotal = lChildTotal + rec.billingRatePerItemRetList.Count
			Catch ex As Exception
				glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating MySQL server db", ex.Message, rec.ListID)
			End Try
		Next

		' Here the child error is recorded with the parent ListID, so a failing child can be
		' traced back to its parent.
		For Each rec In billingRateList
			If gSupportSubTablesPopulate Then
				If rec.billingRatePerItemRetList.Count > 0 Then
					If gCancel Then
						RaiseEvent CancelEvent()
						Return
					End If
					DeleteChildRecordFromDB("billingrateperitemret", rec.ListID)
					RaiseEvent ChildTableEvent("BillingRatePerItemRet")
					RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
					lChildCount = 0
					For Each _tempbillingRatePerItemRet In rec.billingRatePerItemRetList
						Try
							lChildCount = lChildCount + 1
							RaiseEvent ChildRecordEvent(lChildCount, lChildTotal)
							SQLCOLUMNS = ""
							SQLVALUES = ""
							SQL = "INSERT INTO billingrateperitemret ( "
							commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
							With commandMySQL
								.Parameters.Clear()
								If _tempbillingRatePerItemRet.ItemRef_ListID <> "" Then
									.Parameters.AddWithValue("@ItemRef_ListID", _tempbillingRatePerItemRet.ItemRef_ListID)
									SQLCOLUMNS = SQLCOLUMNS & "ItemRef_ListID"
									SQLVALUES = SQLVALUES & "@ItemRef_ListID"
								End If
								If _tempbillingRatePerItemRet.ItemRef_FullName <> "" Then
									.Parameters.AddWithValue("@ItemRef_FullName", _tempbillingRatePerItemRet.ItemRef_FullName)
									SQLCOLUMNS = SQLCOLUMNS & ",ItemRef_FullName"
									SQLVALUES = SQLVALUES & ",@ItemRef_FullName"
								End If
								If _tempbillingRatePerItemRet.CustomRate <> "" Then
									.Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRate))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRate"
									SQLVALUES = SQLVALUES & ",@CustomRate"
								End If
								If _tempbillingRatePerItemRet.CustomRatePercent <> "" Then
									.Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRatePercent))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRatePercent"
									SQLVALUES = SQLVALUES & ",@CustomRatePercent"
								End If
								If _tempbillingRatePerItemRet.AdjustPercentage <> "" Then
									.Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(_tempbillingRatePerItemRet.AdjustPercentage))
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustPercentage"
									SQLVALUES = SQLVALUES & ",@AdjustPercentage"
								End If
								If _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo <> "" Then
									.Parameters.AddWithValue("@AdjustBillingRateRelativeTo", _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo)
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustBillingRateRelativeTo"
									SQLVALUES = SQLVALUES & ",@AdjustBillingRateRelativeTo"
								End If
								If _tempbillingRatePerItemRet.PARENT_IDKEY <> "" Then
									.Parameters.AddWithValue("@PARENT_IDKEY", _tempbillingRatePerItemRet.PARENT_IDKEY)
									SQLCOLUMNS = SQLCOLUMNS & ",PARENT_IDKEY"
									SQLVALUES = SQLVALUES & ",@PARENT_IDKEY"
								End If
								If _tempbillingRatePerItemRet.SeqNum <> -1 Then
									.Parameters.AddWithValue("@SeqNum", _tempbillingRatePerItemRet.SeqNum.ToString)
									SQLCOLUMNS = SQLCOLUMNS & ",SeqNum"
									SQLVALUES = SQLVALUES & ",@SeqNum"
								End If

								SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
								.Connection = oConnMySQL
								.CommandType = CommandType.Text
								.CommandText = SQL
							End With
							commandMySQL.ExecuteNonQuery()
						Catch ex As Exception
							glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
							NewError("BillingRatePerItemRet", "Populating MySQL server db", ex.Message, rec.ListID)
						End Try
					Next

					RaiseEvent ChildTableEvent("")
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Same flow as AccessPopulate with :name placeholders. Parameters bind by position.
	''' </summary>
	Private Sub OraclePopulate()
		Dim SQLCOUNT As String = ""
		Dim SQL As String = ""
		Dim SQLCOLUMNS As String = ""
		Dim SQLVALUES As String = ""
		Dim lCount As Object = 0
		Dim lChildCount As Long = 0
		Dim lChildTotal As Long = 0

		For Each rec In billingRateList
			Try
				' Here cancel is checked before the progress counter is raised. The record on
				' which cancel is seen is therefore not counted in gRecordSent, unlike in the
				' other three writers.
				If gCancel Then
					RaiseEvent CancelEvent()
					Return
				End If

				RaiseEvent StatusEvent("Sending to database: BillingRate")
				gRecordSent = gRecordSent + 1
				RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

				If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
					SQLCOUNT = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = :ListID"
					commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(SQLCOUNT, oConnOracle)
					' OracleParameter names are given without the colon. The count query has only
					' one placeholder, so it binds to ListID regardless of position.
					commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(rec.ListID, "")))
					lCount = commandOracle.ExecuteScalar()
				End If

				If lCount > 0 Then
					SQL = "UPDATE billingrate Set "
					commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
					With commandOracle
						.Parameters.Clear()
						If rec.TimeCreated <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
							SQL = SQL & "TimeCreated =:TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
							SQL = SQL & ",TimeModified=:TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", rec.EditSequence))
							SQL = SQL & ",EditSequence=:EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", rec.Name))
							SQL = SQL & ",Name=:Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateType", rec.BillingRateType))
							SQL = SQL & ",BillingRateType=:BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate)))
							SQL = SQL & ",FixedBillingRate=:FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", rec.UserData))
							SQL = SQL & ",UserData=:UserData"
						End If
						SQL = SQL.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
						' ListID is added last to match :ListID coming last in the UPDATE text.
						' Adding it earlier would bind values to the wrong columns.
						If rec.ListID <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", rec.ListID))
							SQL = SQL & " WHERE ListID=:ListID"
						End If
						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandOracle.ExecuteNonQuery()
					gRowsUpdated = gRowsUpdated + 1
				Else
					SQLCOLUMNS = ""
					SQLVALUES = ""
					SQL = "INSERT INTO billingrate ( "
					commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
					With commandOracle
						.Parameters.Clear()
						If rec.ListID <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", rec.ListID))
							SQLCOLUMNS = SQLCOLUMNS & "ListID"
							SQLVALUES = SQLVALUES & ":ListID"
						End If
						If rec.TimeCreated <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(rec.TimeCreated)))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeCreated"
							SQLVALUES = SQLVALUES & ",:TimeCreated"
						End If
						If rec.TimeModified <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(rec.TimeModified)))
							SQLCOLUMNS = SQLCOLUMNS & ",TimeModified"
							SQLVALUES = SQLVALUES & ",:TimeModified"
						End If
						If rec.EditSequence <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", rec.EditSequence))
							SQLCOLUMNS = SQLCOLUMNS & ",EditSequence"
							SQLVALUES = SQLVALUES & ",:EditSequence"
						End If
						If rec.Name <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", rec.Name))
							SQLCOLUMNS = SQLCOLUMNS & ",Name"
							SQLVALUES = SQLVALUES & ",:Name"
						End If
						If rec.BillingRateType <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateType", rec.BillingRateType))
							SQLCOLUMNS = SQLCOLUMNS & ",BillingRateType"
							SQLVALUES = SQLVALUES & ",:BillingRateType"
						End If
						If rec.FixedBillingRate <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FixedBillingRate", Convert.ToDecimal(rec.FixedBillingRate)))
							SQLCOLUMNS = SQLCOLUMNS & ",FixedBillingRate"
							SQLVALUES = SQLVALUES & ",:FixedBillingRate"
						End If
						If rec.UserData <> "" Then
							.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", rec.UserData))
							SQLCOLUMNS = SQLCOLUMNS & ",UserData"
							SQLVALUES = SQLVALUES & ",:UserData"
						End If
						' Columns, placeholders and parameters are appended in the same order,
						' which keeps the positional binding aligned.
						SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
						.Connection = oConnOracle
						.CommandType = CommandType.Text
						.CommandText = SQL
					End With
					commandOracle.ExecuteNonQuery()
					gRowsAdded = gRowsAdded + 1
				End If

				lChildTotal = lChildTotal + rec.billingRatePerItemRetList.Count
			Catch ex As Exception
				glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
				NewError(TableNameQB, "Populating Oracle  db", ex.Message, rec.ListID)
			End Try
		Next
		' Same child pass as the other writers. Each child parameter is added in the same order as
		' its column, which positional binding requires.
		For Each rec In billingRateList
			If gSupportSubTablesPopulate Then
				If rec.billingRatePerItemRetList.Count > 0 Then
					If gCancel Then
						RaiseEvent CancelEvent()
						Return
					End If
					DeleteChildRecordFromDB("billingrateperitemret", rec.ListID)
					RaiseEvent ChildTableEvent("BillingRatePerItemRet")
					RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
					lChildCount = 0
					For Each _tempbillingRatePerItemRet In rec.billingRatePerItemRetList
						Try
							lChildCount = lChildCount + 1
							RaiseEvent ChildRecordEvent(lChildCount, lChildTotal)
							SQLCOLUMNS = ""
							SQLVALUES = ""
							SQL = "INSERT INTO billingrateperitemret ( "
							commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
							With commandOracle
								.Parameters.Clear()
								If _tempbillingRatePerItemRet.ItemRef_ListID <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", _tempbillingRatePerItemRet.ItemRef_ListID))
									SQLCOLUMNS = SQLCOLUMNS & "ItemRef_ListID"
									SQLVALUES = SQLVALUES & ":ItemRef_ListID"
								End If
								If _tempbillingRatePerItemRet.ItemRef_FullName <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", _tempbillingRatePerItemRet.ItemRef_FullName))
									SQLCOLUMNS = SQLCOLUMNS & ",ItemRef_FullName"
									SQLVALUES = SQLVALUES & ",:ItemRef_FullName"
								End If
								If _tempbillingRatePerItemRet.CustomRate <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomRate", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRate)))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRate"
									SQLVALUES = SQLVALUES & ",:CustomRate"
								End If
								If _tempbillingRatePerItemRet.CustomRatePercent <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomRatePercent", Convert.ToDecimal(_tempbillingRatePerItemRet.CustomRatePercent)))
									SQLCOLUMNS = SQLCOLUMNS & ",CustomRatePercent"
									SQLVALUES = SQLVALUES & ",:CustomRatePercent"
								End If
								If _tempbillingRatePerItemRet.AdjustPercentage <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AdjustPercentage", Convert.ToDecimal(_tempbillingRatePerItemRet.AdjustPercentage)))
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustPercentage"
									SQLVALUES = SQLVALUES & ",:AdjustPercentage"
								End If
								If _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AdjustBillingRateRelativeTo", _tempbillingRatePerItemRet.AdjustBillingRateRelativeTo))
									SQLCOLUMNS = SQLCOLUMNS & ",AdjustBillingRateRelativeTo"
									SQLVALUES = SQLVALUES & ",:AdjustBillingRateRelativeTo"
								End If
								If _tempbillingRatePerItemRet.PARENT_IDKEY <> "" Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", _tempbillingRatePerItemRet.PARENT_IDKEY))
									SQLCOLUMNS = SQLCOLUMNS & ",PARENT_IDKEY"
									SQLVALUES = SQLVALUES & ",:PARENT_IDKEY"
								End If
								If _tempbillingRatePerItemRet.SeqNum <> -1 Then
									.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", _tempbillingRatePerItemRet.SeqNum.ToString))
									SQLCOLUMNS = SQLCOLUMNS & ",SeqNum"
									SQLVALUES = SQLVALUES & ",:SeqNum"
								End If

								SQL = SQL & SQLCOLUMNS & " ) VALUES ( " & SQLVALUES & " )"
								.Connection = oConnOracle
								.CommandType = CommandType.Text
								.CommandText = SQL
							End With
							commandOracle.ExecuteNonQuery()
						Catch ex As Exception
							glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & rec.ListID & ". " & SQL & " " & ex.Message, gMyName, False)
							NewError("BillingRatePerItemRet", "Populating Oracle  db", ex.Message, rec.ListID)
						End Try
					Next

					RaiseEvent ChildTableEvent("")
				End If
			End If
		Next

	End Sub
#End Region

#Region "Parse XML and output to LSDatabases object."
	''' <summary>
	''' Parses a BillingRate response into _billingRateList, appending and never clearing. The XML
	''' comes from _Response when it is given, otherwise from gResponse. _AddRs selects the
	''' BillingRateAddRs element instead of BillingRateQueryRs, and the first one found is stored in
	''' the global gResponseNode. Parse errors are logged and recorded, and records appended before
	''' the error stay in the list.
	''' </summary>
	Private Sub WalkBillingRateQueryRs(_billingRateList As List(Of BillingRate), Optional _Response As String = "", Optional _AddRs As Boolean = False)
		Try
			Dim qbXML As New XmlDocument
			If _Response <> "" Then
				qbXML.LoadXml(_Response)
			Else
				qbXML.LoadXml(gResponse)
			End If
			Dim BillingRateRetList As XmlNodeList
			If _AddRs Then
				BillingRateRetList = qbXML.GetElementsByTagName("BillingRateAddRs")
			Else
				BillingRateRetList = qbXML.GetElementsByTagName("BillingRateQueryRs")
			End If
			' If no matching response element exists there is nothing to parse, and the method
			' returns without logging.
			If BillingRateRetList.Count > 0 Then
				gResponseNode = BillingRateRetList.Item(0)
			Else
				Return
			End If
			' A negative gStatusCode stops parsing. A non-numeric value makes Convert.ToInt32
			' throw, which the catch logs. The value checked is whatever the last status read left
			' in gStatusCode.
			If Convert.ToInt32(gStatusCode) < 0 Then Return

			' The leading // makes the XPath search the whole document from its root, not only
			' below gResponseNode, so every BillingRateRet in the response is collected.
			Dim BillingRateQueryRsList As XmlNodeList = gResponseNode.SelectNodes("//BillingRateRet")
			If BillingRateQueryRsList.Count = 0 Then Return
			Dim i As Integer
			For i = 0 To BillingRateQueryRsList.Count - 1
				Dim BillingRateQueryRs As XmlNode = BillingRateQueryRsList.Item(i)
				WalkBillingRateRet(BillingRateQueryRs, _billingRateList)
			Next

		Catch ex As Exception
			glog.LogEntry(gError, "Error Parsing BillingRate Table." & ex.Message, gMyName, False)
			NewError(TableNameQB, "WalkBillingRateQueryRs", ex.Message, "")
		End Try
	End Sub

	''' <summary>
	''' Builds one BillingRate from a BillingRateRet node and appends it. Each field is set only
	''' when its element exists, so absent elements keep the values BillingRate starts with. The
	''' record is appended only after all its children are parsed, so an exception leaves nothing of
	''' this record in the list.
	''' </summary>
	Private Sub WalkBillingRateRet(BillingRateRet As XmlNode, _billingRateList As List(Of BillingRate))
		Try
			If BillingRateRet Is Nothing Then Return

			Dim tempBillingRate As New BillingRate
			With tempBillingRate
				If BillingRateRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = BillingRateRet.SelectSingleNode("./ListID").InnerText
				' The populate methods later run Convert.ToDateTime on these values, so what
				' DateTimeFromQBToDB returns has to parse as a date.
				If BillingRateRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(BillingRateRet.SelectSingleNode("./TimeCreated").InnerText)
				If BillingRateRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(BillingRateRet.SelectSingleNode("./TimeModified").InnerText)
				If BillingRateRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BillingRateRet.SelectSingleNode("./EditSequence").InnerText
				If BillingRateRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = BillingRateRet.SelectSingleNode("./Name").InnerText
				If BillingRateRet.SelectSingleNode("./BillingRateType") IsNot Nothing Then .BillingRateType = BillingRateRet.SelectSingleNode("./BillingRateType").InnerText
				If BillingRateRet.SelectSingleNode("./FixedBillingRate") IsNot Nothing Then .FixedBillingRate = BillingRateRet.SelectSingleNode("./FixedBillingRate").InnerText

				'Get the billingRatePerItemRet List. 
				Dim tempbillingRatePerItemRetList As XmlNodeList = BillingRateRet.SelectNodes("./BillingRatePerItemRet")
				' Children are read with a relative path, so only BillingRatePerItemRet elements
				' directly under this node count. Only the ItemRef ListID and FullName, CustomRate
				' and CustomRatePercent are read here; the other child fields keep their initial
				' values.
				Dim i As Integer = 0

				For i = 0 To tempbillingRatePerItemRetList.Count - 1
					Dim tempbillingRatePerItemRet As New BillingRatePerItemRet
					Dim perItemRetNode As XmlNode = tempbillingRatePerItemRetList.Item(i)
					If perItemRetNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then tempbillingRatePerItemRet.ItemRef_ListID = perItemRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
					If perItemRetNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then tempbillingRatePerItemRet.ItemRef_FullName = perItemRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
					If perItemRetNode.SelectSingleNode("./CustomRate") IsNot Nothing Then tempbillingRatePerItemRet.CustomRate = perItemRetNode.SelectSingleNode("./CustomRate").InnerText
					If perItemRetNode.SelectSingleNode("./CustomRatePercent") IsNot Nothing Then tempbillingRatePerItemRet.CustomRatePercent = perItemRetNode.SelectSingleNode("./CustomRatePercent").InnerText
					' PARENT_IDKEY links each child to its parent by ListID. It is set after
					' ListID is read above, so a record without a ListID element gives its
					' children whatever ListID BillingRate starts with.
					tempbillingRatePerItemRet.PARENT_IDKEY = .ListID
					' SeqNum is 1-based in XML order; the third BillingRatePerItemRet gets SeqNum
					' 3. The writers leave the column out only when it is -1.
					tempbillingRatePerItemRet.SeqNum = i + 1

					.billingRatePerItemRetList.Add(tempbillingRatePerItemRet)
				Next i
			End With
			_billingRateList.Add(tempBillingRate)

		Catch ex As Exception
			' The error entry carries no ListID, so a skipped record can be identified only by the
			' message text.
			glog.LogEntry(gError, ex.Message, gMyName, False)
			NewError(TableNameQB, "WalkBillingRateRet", ex.Message, "")
		End Try
	End Sub


#End Region

End Class
