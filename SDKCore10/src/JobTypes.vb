' Moves QuickBooks JobType list records between QuickBooks and a table in an Access, SQL Server or
' Azure, MySQL or Oracle database. Populate loads the whole list, RefreshFromQB applies QuickBooks
' deletions and then loads changed records, and UpdateQB pushes database rows marked add, delete
' or refresh back to QuickBooks. The reading paths send a request through shared helpers and check
' the global response and status values left behind. They then parse the XML into JobType objects
' with WalkJobTypeQueryRs and can hand jobTypeList to SendResponseToDatabase, which picks a writer
' by gDatabaseSchema.DbType. State travels through globals such as gResponse, gStatusCode,
' gStatusMessage, gCancel and the record counters, so each helper call must come before the check
' that reads its result.
Imports System.Xml
Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Populate, RefreshFromQB and UpdateQB are the entry points; each logs through glog and returns
''' False on cancellation or on the failures it treats as fatal, and the private helpers share this
''' instance's two lists.
''' </summary>
Public Class JobTypes
    ''' <summary>
    ''' Records parsed from the latest QuickBooks response. Every operation assigns a new list
    ''' before parsing, and all four database writers iterate this field, so whatever was parsed
    ''' last is what gets written.
    ''' </summary>
    Public jobTypeList As New List(Of JobType)
    ''' <summary>
    ''' Database rows waiting to go to QuickBooks, filled by UpdateQB from three queries and
    ''' processed in the order they were read.
    ''' </summary>
    Public jobTypeListToUpd As New List(Of JobType)

    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests, traces and error records, and
    ''' TableNameDB names the table for the shared delete, create and operation-field helpers. The
    ''' SQL text in the four writers spells the table as jobtype directly, so changing TableNameDB
    ''' alone would not change those statements.
    ''' </summary>
    Public Const TableNameQB As String = "JobType"
    Public Const TableNameDB As String = "jobtype"
    ''' <summary>
    ''' Passed with TableNameQB to the request helpers to identify the list being queried.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.JobType
    ''' <summary>
    ''' Capability flags for this table. UpdateAllows is False, and UpdateQB has no branch for a
    ''' modify operation: it dispatches only delete, add and refresh.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True


#Region "Functions and subs to Populate QB Table into the database"

    ''' <summary>
    ''' Progress text for the host, raised before each major step and for every record written.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Carries a running count and its total: gRecordSent against gtotalRecord while writing to the
    ''' database, gRecordAdded against gRecordAddCount and gRecordDeleted against gRecordDeleteCount
    ''' during UpdateQB.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever gCancel is found set, and also by Populate when no database connection can
    ''' be opened.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Full load of the JobType list into the database. Returns False on cancellation, an empty
    ''' response, status code -1, a failed connection or an exception; the other outcomes, including
    ''' an empty or unsupported list, log and return True.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating JobType Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating JobType Table.")

            gRecordSent = 0

            ' A fresh list, so records parsed in an earlier run are not written again.
            jobTypeList = New List(Of JobType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Asks QuickBooks how many JobType records exist. gRetCount is compared as the string
            ' "0", so a zero count skips the query and falls through to the message checks at the
            ' end, which log and return True.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends the full query. The reply is then read from gResponse, and an empty value
                ' means the request failed, with the reason left in gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                If gResponse = "" Then
                    glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Reads the response status. Code -1 is a hard failure and 0 is success; any other
                ' code skips the load and falls through to the message checks below.
                GetAttributes(TableNameQB)

                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    ' Parsing comes before any database change, so a response that fails to parse
                    ' rethrows into the catch below and leaves the existing table untouched.
                    WalkJobTypeQueryRs(jobTypeList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Progress totals for the writers: RecordEvent reports gRecordSent out of
                    ' gtotalRecord, for example 3 of 12 while the third of twelve parsed records
                    ' is written.
                    gtotalRecord = jobTypeList.Count
                    gRecordSent = 0

                    ' In del mode the table is emptied before loading, by recreating it when
                    ' gCreateTablesFromScratch is set or by deleting its records otherwise. Both
                    ' branches need gTableHasRecords to be False, and any other gAppendData value
                    ' keeps the existing rows, which the writers then update or insert.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' Populate is the one path in this class that opens the connection itself; the
                    ' writers use the connection objects for the configured DbType. Table creation
                    ' or clearing above has already happened by this check.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating JobType Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If


                    SendResponseToDatabase()
                    Return True
                End If
            End If

            ' Reached when the count was zero or the status code was neither 0 nor -1. The exact
            ' message text picks the warning, and both paths return True, so an empty or
            ' unsupported list does not fail the run.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "JobType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate JobType Table. " & gStatusMessage, gMyName, False)
            Return True

        Catch ex As Exception
            ' Parse errors rethrown by WalkJobTypeQueryRs also arrive here, as do failures while
            ' creating or clearing the table.
            glog.LogEntry(gError, "Error Populating JobType  Table. " & ex.Message, gMyName, False)
            Return False
        End Try
    End Function

#End Region

#Region "Functions and subs to Refresh and Handle Deleted List from QB"

    ''' <summary>
    ''' Brings the database up to date with QuickBooks changes: deletions first, then the records
    ''' the refresh query returns. Returns True only when records were handed to the database; an
    ''' unchanged list, an error or a cancel returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing JobType Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing JobType Table.")

            gRecordSent = 0
            jobTypeList = New List(Of JobType)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the refresh request and catches its own exceptions, so a failed deletion
            ' pass is logged and the refresh still goes ahead.
            HandlesDeletedListFromQB()

            ' Unlike Populate there is no count query, no table clearing and no connection opening
            ' here; the writers use the connection objects as they already stand.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' As in Populate, an empty reply ends the run with the reason from gStatusMessage.
            If gResponse = "" Then
                glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Any status other than 0 lands in the Else branch, where two known not-found messages
            ' mean nothing changed and are logged as information rather than as errors.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                WalkJobTypeQueryRs(jobTypeList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Totals reset so the writers' RecordEvent counts this refresh from 1 up to the
                ' number of changed records.
                gtotalRecord = jobTypeList.Count
                gRecordSent = 0

                SendResponseToDatabase()
                Return True
            Else
                ' Matched exactly; the second form carries a table-name prefix. Both still return
                ' False, so True from this method always means records were sent to the database.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "JobType table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                End If

                If gStatusMessage = "JobType table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If

                glog.LogEntry(gError, "Error Refreshing JobType table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing JobType table. " & ex.Message, gMyName, False)
            ' Unlike Populate, an exception here is also recorded through NewError as well as
            ' logged.
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies QuickBooks deletions of JobType records to the database. The list-deleted query is
    ''' sent and its status read; only on status code 0 is gListDeletedRetList walked and acted on,
    ''' and any other status does nothing.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()

            If gStatusCode = "0" Then

                ' Fills gListDeletedRetList, which both loops below read. The two settings are
                ' independent, so a deleted record can be both removed from the table and passed
                ' to SendListDeletedRecordsToDatabase.
                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' Starts True and is handed to DeleteListRecordFromDB on each pass; the log
                    ' entry, built from the record's PrintData under the ListDeleted source, is
                    ' written only when it is True after the call.
                    Dim wasDeleted As Boolean = True
                    For Each deletedRecord As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, deletedRecord.ListID, wasDeleted)
                        If wasDeleted Then
                            glog.LogEntry(gInfo, deletedRecord.PrintData, "ListDeleted", False)
                        End If
                    Next
                End If

                ' Runs after the deletion loop, over the same list.
                If gSendDeletedRecordsToDatabase Then
                    For Each deletedRecord As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(deletedRecord)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB JobType table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Functions and subs to Update from the database into QB Table"

    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. Rows come from three queries, to refresh, to
    ''' add and to delete, and each row is dispatched on its Operation value, so the query that
    ''' returned it does not decide what is done.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. JobType table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. JobType table.")

            gRecordSent = 0


            ' Numbers rows in processing order and grows after every row, even on failure, so each
            ' add request gets a distinct ID; with rows refresh, add, add the two adds use 2 and
            ' 3.
            Dim requestID As Integer = 1
            ' Request and response XML for this run, paired with the row's ListID; DeleteRecords
            ' and AddRecords append one pair per attempt.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            jobTypeListToUpd = New List(Of JobType)

            ' dataReaderObject is shared state; each reader is read to the end and closed before
            ' the next query reuses the field. A Nothing result skips that group.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                Dim rec As JobType
                While dataReaderObject.Read
                    rec = New JobType
                    rec.SetDataFromDB(dataReaderObject)
                    jobTypeListToUpd.Add(rec)
                End While
                dataReaderObject.Close()
            End If

            ' Rows to add follow the refresh rows, and rows to delete come last, so within one run
            ' refreshes go to QuickBooks first and deletes at the end.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                Dim rec As JobType
                While dataReaderObject.Read
                    rec = New JobType
                    rec.SetDataFromDB(dataReaderObject)
                    jobTypeListToUpd.Add(rec)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                Dim rec As JobType
                While dataReaderObject.Read
                    rec = New JobType
                    rec.SetDataFromDB(dataReaderObject)
                    jobTypeListToUpd.Add(rec)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Totals from the table entry named by gCurrentTableNameDB. AddRecords and
            ' DeleteRecords raise RecordEvent against them, for example 2 of 5 after the second
            ' successful add out of five pending.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each data As JobType In jobTypeListToUpd
                Try
                    ' The per-row helpers read these globals: RefreshRecords queries QuickBooks by
                    ' gIDKEYUpdating, NewError tags errors with it, and gUserData is copied back
                    ' onto records rebuilt from a QuickBooks reply, since WalkJobTypeRet never
                    ' fills UserData.
                    gIDKEYUpdating = data.ListID
                    gUserData = data.UserData
                    ' Any Operation other than delete, add or refresh is skipped, though it still
                    ' uses up a requestID.
                    If data.Operation = "delete" Then
                        DeleteRecords(data)
                    End If
                    If data.Operation = "add" Then
                        AddRecords(data, requestID)
                    End If
                    If data.Operation = "refresh" Then
                        RefreshRecords(data)
                    End If
                    requestID = requestID + 1
                Catch ex As Exception
                    ' An exception for one row is logged and recorded and the loop moves on to the
                    ' next; the three helpers catch their own exceptions as well.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks JobType table. ListID:" & data.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Checked after each row, including after a helper that stopped early on gCancel;
                ' returning here skips TraceUpdateSave.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Reached only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks JobType table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Re-reads one JobType from QuickBooks and overwrites the database row with it, keeping the
    ''' UserData that was read from the database.
    ''' </summary>
    Private Sub RefreshRecords(_tempJobType As JobType)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The single-record request uses gIDKEYUpdating, which UpdateQB set from this row's
            ' ListID, not the parameter.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' jobTypeList is replaced by the parsed record. First throws InvalidOperationException
            ' if the reply held no JobTypeRet, and the catch below then logs it as a refresh
            ' failure.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                jobTypeList = New List(Of JobType)
                WalkJobTypeQueryRs(jobTypeList, gResponse)
                jobTypeList.First.UserData = gUserData
                SendResponseToDatabase()
                ' SetOperationFieldListID writes gOperationResult against the row, so the value
                ' must be assigned before the call, as here with Refreshed.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, jobTypeList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message adds a warning, but the error log and NewError below run
                ' in every failure case.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "JobType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database JobType Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. JobType table. ListID:" & _tempJobType.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one JobType from QuickBooks by its ListID and, when gRefreshDatabase is set, removes
    ''' the matching database row too.
    ''' </summary>
    Private Sub DeleteRecords(_tempJobType As JobType)
        Try
            ' Trial mode stops deletes before any request and without marking the row; adds and
            ' refreshes have no such check.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempJobType.ListID, TableNameQB)
            ' The request and reply are recorded for every attempt, success or not; the response
            ' entry joins gResponse with gResponseQBError.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gResponse & gResponseQBError))
            ' Status code 0 counts as success, and gRecordDeleted grows only here, so it counts
            ' successful deletions.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempJobType.ListID, gMyName, False)
                If gRefreshDatabase Then
                    ' The database row goes only after QuickBooks accepted the delete, so a failed
                    ' delete leaves the row in place.
                    DeleteListRecordFromDB(TableNameDB, _tempJobType.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempJobType.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: JobType. Record: " & _tempJobType.ListID & ". " & gStatusMessage, gMyName, False)
                ' The operation field is marked Error only when gSetOperationFieldToResult is set.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. JobType table. ListID:" & _tempJobType.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one database row to QuickBooks as a JobType. The record is checked first, then the add
    ''' request is built between a header and a footer, sent and its reply parsed; on success the
    ''' database row can be replaced by the record QuickBooks returned.
    ''' </summary>
    Private Sub AddRecords(_tempJobType As JobType, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ErrorList As String = ""
            ' An empty string means the record passed the checks; any text is the error list and
            ' skips sending.
            _ErrorList = _tempJobType.CheckBeforeSend_AddRq

            If _ErrorList = "" Then
                ' The header carries _requestID from UpdateQB, so every add in one run has its own
                ' ID.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add here without sending, and marks the record as a failed add.
                _ErrorList = _tempJobType.BuildXml_AddRq
                If _ErrorList <> "" Then
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, _ErrorList))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' Sends the XML assembled by the header, body and footer calls; the reply is kept
                ' in gResponse, which the checks and the parse below read.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult becomes Error when QuickBooks returned error text in
                ' gResponseQBError, and otherwise takes the status severity.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Recorded after the send whatever the outcome, paired with the ListID the row had
                ' in the database.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gResponse & gResponseQBError))
                ' gRecordAdded counts only successful adds, and RecordEvent is raised only for
                ' them.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The row is deleted by its database ListID and rebuilt from the JobTypeAddRs
                    ' reply, so it takes whatever ListID and other fields the reply carries; that
                    ' is why the operation field below is set by jobTypeList.First.ListID.
                    If gRefreshDatabase Then
                        DeleteListRecordFromDB(TableNameDB, _tempJobType.ListID, False)
                        jobTypeList = New List(Of JobType)
                        ' True selects JobTypeAddRs instead of JobTypeQueryRs as the element to
                        ' parse.
                        WalkJobTypeQueryRs(jobTypeList, gResponse, True)
                        jobTypeList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, jobTypeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh the row keeps its own ListID and is marked
                        ' Added only when gSetOperationFieldToResult is set.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                        End If
                    End If

                Else
                    ' A failed send marks the row Error whatever gSetOperationFieldToResult holds.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: JobType. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failure: the error list is recorded as the response, and the row is
                ' marked Error only when gSetOperationFieldToResult is set.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, _ErrorList))
                glog.LogEntry(gError, "JobType table. ListID: " & _tempJobType.ListID & ". Error . " & _ErrorList, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _ErrorList, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. JobType table. ListID:" & _tempJobType.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Functions and subs to Send Response to database"

    ''' <summary>
    ''' Writes jobTypeList to the configured database. Callers fill jobTypeList first, so one
    ''' dispatcher serves full loads, refreshes and single-record updates.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' SQLServer and Azure share one writer. Any other DbType writes nothing, and
            ' errors are only logged.
            Select Case gDatabaseSchema.DbType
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
            glog.LogEntry(gError, "Error Sending JobType Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each record in jobTypeList into jobtype through OleDb: a COUNT by ListID decides
    ''' between an UPDATE of the non-empty fields and an INSERT of them. Each record has its own try
    ''' block, so a failing record is logged with its SQL and the rest still go.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _CommandText As String = ""
        Dim _sqlStmt As String = ""
        Dim _sqlColumns As String = ""
        Dim _sqlValues As String = ""

        ' Keeps its value across records. The lookup condition uses only globals this loop does
        ' not assign, so when it is false the count stays 0 for every record and each one is
        ' inserted without a lookup.
        Dim _countData As Object = 0

        For Each _data As JobType In jobTypeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counts records attempted, including ones whose write then fails.
                gRecordSent = gRecordSent + 1
                _sqlStmt = ""
                RaiseEvent StatusEvent("Sending to database: JobType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _CommandText = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(_CommandText, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", _data.ListID)
                    _countData = commandAccess.ExecuteScalar
                End If

                ' Compared late-bound as an Object, so the numeric type the provider returns for
                ' COUNT(*) does not matter; above 0 means a row with this ListID exists.
                If _countData > 0 Then
                    '//Update Record
                    _sqlStmt = "UPDATE jobtype Set "

                    ' Only non-empty fields are set, so an update never blanks a column for a
                    ' field the parsed record left empty.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        If _data.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture the string that
                            ' DateTimeFromQBToDB produced when parsing.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlStmt = _sqlStmt & "TimeCreated=@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlStmt = _sqlStmt & ",TimeModified=@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlStmt = _sqlStmt & ",EditSequence=@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlStmt = _sqlStmt & ",Name=@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlStmt = _sqlStmt & ",FullName=@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            ' Convert.ToBoolean accepts the text true or false in any case; other
                            ' text throws, and the catch below skips the record.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlStmt = _sqlStmt & ",IsActive=@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlStmt = _sqlStmt & ",ParentRef_ListID=@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlStmt = _sqlStmt & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            ' Int32.Parse throws on non-numeric text, which likewise skips the
                            ' record.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlStmt = _sqlStmt & ",Sublevel=@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlStmt = _sqlStmt & ",UserData=@UserData"
                        End If

                        ' TimeCreated is appended without a leading comma and each later field
                        ' with one. When TimeCreated is empty the statement starts with "Set ,"
                        ' and this Replace drops the stray comma: with only Name set, "UPDATE
                        ' jobtype Set ,Name=@Name" becomes "UPDATE jobtype Set Name=@Name".
                        _sqlStmt = _sqlStmt.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        ' OleDb binds parameters by position, not by name, so @ListID is added
                        ' last to match the WHERE placeholder that ends the statement; the field
                        ' parameters above are added in the same order as their placeholders.
                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlStmt = _sqlStmt & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlColumns = ""
                    _sqlValues = ""
                    _sqlStmt = "INSERT INTO jobtype ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID goes first with no leading comma so each later column can prepend
                        ' one; columns, placeholders and parameters are built in step, so the nth
                        ' column always gets the nth value.
                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlColumns = _sqlColumns & "ListID"
                            _sqlValues = _sqlValues & "@ListID"
                        End If

                        If _data.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlColumns = _sqlColumns & ",TimeCreated"
                            _sqlValues = _sqlValues & ",@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlColumns = _sqlColumns & ",TimeModified"
                            _sqlValues = _sqlValues & ",@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlColumns = _sqlColumns & ",EditSequence"
                            _sqlValues = _sqlValues & ",@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlColumns = _sqlColumns & ",Name"
                            _sqlValues = _sqlValues & ",@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlColumns = _sqlColumns & ",FullName"
                            _sqlValues = _sqlValues & ",@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlColumns = _sqlColumns & ",IsActive"
                            _sqlValues = _sqlValues & ",@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlColumns = _sqlColumns & ",ParentRef_ListID"
                            _sqlValues = _sqlValues & ",@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlColumns = _sqlColumns & ",ParentRef_FullName"
                            _sqlValues = _sqlValues & ",@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlColumns = _sqlColumns & ",Sublevel"
                            _sqlValues = _sqlValues & ",@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlColumns = _sqlColumns & ",UserData"
                            _sqlValues = _sqlValues & ",@UserData"
                        End If

                        ' With only ListID and Name set this yields "INSERT INTO jobtype (
                        ' ListID,Name ) VALUES ( @ListID,@Name )".
                        _sqlStmt = _sqlStmt & _sqlColumns & " ) VALUES ( " & _sqlValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The logged statement holds placeholders, not the values.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _data.ListID & ". " & _sqlStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert as AccessPopulate through SqlClient, used for both SQL Server and Azure.
    ''' SqlClient binds parameters by name, so here the order of the AddWithValue calls is not what
    ''' matches the placeholders.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim _CommandText As String = ""
        Dim _sqlStmt As String = ""
        Dim _sqlColumns As String = ""
        Dim _sqlValues As String = ""

        Dim _countData As Object = 0

        For Each _data As JobType In jobTypeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                _sqlStmt = ""
                RaiseEvent StatusEvent("Sending to database: JobType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as the other writers: with none of the three conditions true,
                ' every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _CommandText = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(_CommandText, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", _data.ListID)
                    _countData = commandSQL.ExecuteScalar
                End If

                If _countData > 0 Then
                    '//Update Record
                    _sqlStmt = "UPDATE jobtype Set "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _data.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlStmt = _sqlStmt & "TimeCreated=@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlStmt = _sqlStmt & ",TimeModified=@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlStmt = _sqlStmt & ",EditSequence=@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlStmt = _sqlStmt & ",Name=@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlStmt = _sqlStmt & ",FullName=@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlStmt = _sqlStmt & ",IsActive=@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlStmt = _sqlStmt & ",ParentRef_ListID=@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlStmt = _sqlStmt & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlStmt = _sqlStmt & ",Sublevel=@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlStmt = _sqlStmt & ",UserData=@UserData"
                        End If

                        ' Same stray-comma removal as in AccessPopulate, for records without
                        ' TimeCreated.
                        _sqlStmt = _sqlStmt.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlStmt = _sqlStmt & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlColumns = ""
                    _sqlValues = ""
                    _sqlStmt = "INSERT INTO jobtype ( "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlColumns = _sqlColumns & "ListID"
                            _sqlValues = _sqlValues & "@ListID"
                        End If

                        If _data.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlColumns = _sqlColumns & ",TimeCreated"
                            _sqlValues = _sqlValues & ",@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlColumns = _sqlColumns & ",TimeModified"
                            _sqlValues = _sqlValues & ",@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlColumns = _sqlColumns & ",EditSequence"
                            _sqlValues = _sqlValues & ",@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlColumns = _sqlColumns & ",Name"
                            _sqlValues = _sqlValues & ",@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlColumns = _sqlColumns & ",FullName"
                            _sqlValues = _sqlValues & ",@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlColumns = _sqlColumns & ",IsActive"
                            _sqlValues = _sqlValues & ",@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlColumns = _sqlColumns & ",ParentRef_ListID"
                            _sqlValues = _sqlValues & ",@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlColumns = _sqlColumns & ",ParentRef_FullName"
                            _sqlValues = _sqlValues & ",@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlColumns = _sqlColumns & ",Sublevel"
                            _sqlValues = _sqlValues & ",@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlColumns = _sqlColumns & ",UserData"
                            _sqlValues = _sqlValues & ",@UserData"
                        End If

                        _sqlStmt = _sqlStmt & _sqlColumns & " ) VALUES ( " & _sqlValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _data.ListID & ". " & _sqlStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    Private Sub MySQLServerPopulate()
        Dim _CommandText As String = ""
        Dim _sqlStmt As String = ""
        Dim _sqlColumns As String = ""
        Dim _sqlValues As String = ""

        Dim _countData As Object = 0

        For Each _data As JobType In jobTypeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                _sqlStmt = ""
                RaiseEvent StatusEvent("Sending to database: JobType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' A user data column, an empty gAppendData or a table that already has rows turns
                ' the lookup on; otherwise every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _CommandText = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(_CommandText, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _data.ListID)
                    _countData = commandMySQL.ExecuteScalar
                End If

                If _countData > 0 Then
                    '//Update Record
                    _sqlStmt = "UPDATE jobtype Set "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _data.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlStmt = _sqlStmt & "TimeCreated=@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlStmt = _sqlStmt & ",TimeModified=@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlStmt = _sqlStmt & ",EditSequence=@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlStmt = _sqlStmt & ",Name=@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlStmt = _sqlStmt & ",FullName=@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlStmt = _sqlStmt & ",IsActive=@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlStmt = _sqlStmt & ",ParentRef_ListID=@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlStmt = _sqlStmt & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlStmt = _sqlStmt & ",Sublevel=@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlStmt = _sqlStmt & ",UserData=@UserData"
                        End If

                        _sqlStmt = _sqlStmt.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlStmt = _sqlStmt & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlColumns = ""
                    _sqlValues = ""
                    _sqlStmt = "INSERT INTO jobtype ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _data.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _data.ListID)
                            _sqlColumns = _sqlColumns & "ListID"
                            _sqlValues = _sqlValues & "@ListID"
                        End If

                        If _data.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_data.TimeCreated))
                            _sqlColumns = _sqlColumns & ",TimeCreated"
                            _sqlValues = _sqlValues & ",@TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_data.TimeModified))
                            _sqlColumns = _sqlColumns & ",TimeModified"
                            _sqlValues = _sqlValues & ",@TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _data.EditSequence)
                            _sqlColumns = _sqlColumns & ",EditSequence"
                            _sqlValues = _sqlValues & ",@EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _data.Name)
                            _sqlColumns = _sqlColumns & ",Name"
                            _sqlValues = _sqlValues & ",@Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _data.FullName)
                            _sqlColumns = _sqlColumns & ",FullName"
                            _sqlValues = _sqlValues & ",@FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_data.IsActive))
                            _sqlColumns = _sqlColumns & ",IsActive"
                            _sqlValues = _sqlValues & ",@IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _data.ParentRef_ListID)
                            _sqlColumns = _sqlColumns & ",ParentRef_ListID"
                            _sqlValues = _sqlValues & ",@ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _data.ParentRef_FullName)
                            _sqlColumns = _sqlColumns & ",ParentRef_FullName"
                            _sqlValues = _sqlValues & ",@ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(_data.Sublevel))
                            _sqlColumns = _sqlColumns & ",Sublevel"
                            _sqlValues = _sqlValues & ",@Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _data.UserData)
                            _sqlColumns = _sqlColumns & ",UserData"
                            _sqlValues = _sqlValues & ",@UserData"
                        End If

                        _sqlStmt = _sqlStmt & _sqlColumns & " ) VALUES ( " & _sqlValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _data.ListID & ". " & _sqlStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert through the Oracle managed provider, with :name placeholders and OracleParameter
    ''' objects. That provider binds by position unless BindByName is set, and these commands leave
    ''' it unset, so parameters are added in placeholder order, with ListID last for the UPDATE.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _CommandText As String = ""
        Dim _sqlStmt As String = ""
        Dim _sqlColumns As String = ""
        Dim _sqlValues As String = ""

        Dim _countData As Object = 0

        For Each _data As JobType In jobTypeList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                _sqlStmt = ""
                RaiseEvent StatusEvent("Sending to database: JobType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The placeholder is written :ListID while the parameter name is given without the
                ' colon; Oracle returns the count as a decimal, which the late-bound comparison
                ' handles.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    _CommandText = "SELECT COUNT(*) FROM jobtype WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(_CommandText, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", _data.ListID))
                    _countData = commandOracle.ExecuteScalar
                End If

                If _countData > 0 Then
                    '//Update Record
                    _sqlStmt = "UPDATE jobtype Set "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' Same field order as the other writers; with position binding, this order
                        ' must keep matching the placeholders appended to the statement.
                        If _data.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_data.TimeCreated)))
                            _sqlStmt = _sqlStmt & "TimeCreated=:TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_data.TimeModified)))
                            _sqlStmt = _sqlStmt & ",TimeModified=:TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _data.EditSequence))
                            _sqlStmt = _sqlStmt & ",EditSequence=:EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _data.Name))
                            _sqlStmt = _sqlStmt & ",Name=:Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", _data.FullName))
                            _sqlStmt = _sqlStmt & ",FullName=:FullName"
                        End If

                        If _data.IsActive <> "" Then
                            ' Unlike the other writers, IsActive and Sublevel are bound here as
                            ' the raw strings from the reply, not as Boolean and Int32.
                            .Parameters.Add(New OracleParameter("IsActive", _data.IsActive))
                            _sqlStmt = _sqlStmt & ",IsActive=:IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", _data.ParentRef_ListID))
                            _sqlStmt = _sqlStmt & ",ParentRef_ListID=:ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", _data.ParentRef_FullName))
                            _sqlStmt = _sqlStmt & ",ParentRef_FullName=:ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter("Sublevel", _data.Sublevel))
                            _sqlStmt = _sqlStmt & ",Sublevel=:Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _data.UserData))
                            _sqlStmt = _sqlStmt & ",UserData=:UserData"
                        End If

                        _sqlStmt = _sqlStmt.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If _data.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _data.ListID))
                            _sqlStmt = _sqlStmt & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlColumns = ""
                    _sqlValues = ""
                    _sqlStmt = "INSERT INTO jobtype ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _data.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _data.ListID))
                            _sqlColumns = _sqlColumns & "ListID"
                            _sqlValues = _sqlValues & ":ListID"
                        End If

                        If _data.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_data.TimeCreated)))
                            _sqlColumns = _sqlColumns & ",TimeCreated"
                            _sqlValues = _sqlValues & ",:TimeCreated"
                        End If

                        If _data.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_data.TimeModified)))
                            _sqlColumns = _sqlColumns & ",TimeModified"
                            _sqlValues = _sqlValues & ",:TimeModified"
                        End If

                        If _data.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _data.EditSequence))
                            _sqlColumns = _sqlColumns & ",EditSequence"
                            _sqlValues = _sqlValues & ",:EditSequence"
                        End If

                        If _data.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _data.Name))
                            _sqlColumns = _sqlColumns & ",Name"
                            _sqlValues = _sqlValues & ",:Name"
                        End If

                        If _data.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", _data.FullName))
                            _sqlColumns = _sqlColumns & ",FullName"
                            _sqlValues = _sqlValues & ",:FullName"
                        End If

                        If _data.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", _data.IsActive))
                            _sqlColumns = _sqlColumns & ",IsActive"
                            _sqlValues = _sqlValues & ",:IsActive"
                        End If

                        If _data.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", _data.ParentRef_ListID))
                            _sqlColumns = _sqlColumns & ",ParentRef_ListID"
                            _sqlValues = _sqlValues & ",:ParentRef_ListID"
                        End If

                        If _data.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", _data.ParentRef_FullName))
                            _sqlColumns = _sqlColumns & ",ParentRef_FullName"
                            _sqlValues = _sqlValues & ",:ParentRef_FullName"
                        End If

                        If _data.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter("Sublevel", _data.Sublevel))
                            _sqlColumns = _sqlColumns & ",Sublevel"
                            _sqlValues = _sqlValues & ",:Sublevel"
                        End If

                        If _data.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _data.UserData))
                            _sqlColumns = _sqlColumns & ",UserData"
                            _sqlValues = _sqlValues & ",:UserData"
                        End If

                        _sqlStmt = _sqlStmt & _sqlColumns & " ) VALUES ( " & _sqlValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _sqlStmt
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' As in the other writers, a failing record is logged with its statement and the
                ' loop goes on to the next.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _data.ListID & ". " & _sqlStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub

#End Region

#Region "Functions and subs to Parse Response XML"

    ''' <summary>
    ''' Parses a JobType reply into the given list, which it only appends to; callers pass a new
    ''' list. The XML comes from _Response when given, else from gResponse, and _AddRs picks
    ''' JobTypeAddRs over JobTypeQueryRs.
    ''' </summary>
    Private Sub WalkJobTypeQueryRs(_jobTypeList As List(Of JobType), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            Dim doc As New XmlDocument
            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If

            Dim JobTypeQueryRs As XmlNodeList
            If _AddRs Then
                JobTypeQueryRs = doc.GetElementsByTagName("JobTypeAddRs")
            Else
                JobTypeQueryRs = doc.GetElementsByTagName("JobTypeQueryRs")
            End If

            If JobTypeQueryRs.Count > 0 Then
                ' The first matching element becomes gResponseNode. gStatusCode goes through
                ' Convert.ToInt32, so a non-numeric code throws, and the catch below rethrows it.
                gResponseNode = JobTypeQueryRs.Item(0)
                'Make sure the response is valid by checking status code
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' An XPath starting with // searches from the document root, not only under
                    ' gResponseNode, so every JobTypeRet in the loaded document is collected.
                    Dim JobTypeRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//JobTypeRet")

                    For j As Integer = 0 To JobTypeRetNodeList.Count - 1
                        Dim JobTypeRet As XmlNode = JobTypeRetNodeList.Item(j)

                        WalkJobTypeRet(JobTypeRet, _jobTypeList)
                    Next j
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing JobType Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkJobTypeQueryRs", ex.Message, "")
            ' Rethrown after logging, so the caller's own catch handles it and the caller skips
            ' the steps that follow the parse.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns one JobTypeRet element into a JobType and appends it. Each child element is optional:
    ''' a missing one leaves that property as the new JobType had it, and UserData is never read
    ''' from the XML.
    ''' </summary>
    Private Sub WalkJobTypeRet(JobTypeRet As XmlNode, _jobTypeList As List(Of JobType))
        Try
            If JobTypeRet Is Nothing Then Exit Sub

            Dim _tempJobType As New JobType
            With _tempJobType
                If JobTypeRet.SelectSingleNode("./" + "ListID") Is Nothing = False Then .ListID = JobTypeRet.SelectSingleNode("./" + "ListID").InnerText
                ' Times pass through DateTimeFromQBToDB here; the writers later turn that text
                ' into dates with Convert.ToDateTime.
                If JobTypeRet.SelectSingleNode("./" + "TimeCreated") Is Nothing = False Then .TimeCreated = DateTimeFromQBToDB(JobTypeRet.SelectSingleNode("./" + "TimeCreated").InnerText)
                If JobTypeRet.SelectSingleNode("./" + "TimeModified") Is Nothing = False Then .TimeModified = DateTimeFromQBToDB(JobTypeRet.SelectSingleNode("./" + "TimeModified").InnerText)
                If JobTypeRet.SelectSingleNode("./" + "EditSequence") Is Nothing = False Then .EditSequence = JobTypeRet.SelectSingleNode("./" + "EditSequence").InnerText
                If JobTypeRet.SelectSingleNode("./" + "Name") Is Nothing = False Then .Name = JobTypeRet.SelectSingleNode("./" + "Name").InnerText
                If JobTypeRet.SelectSingleNode("./" + "FullName") Is Nothing = False Then .FullName = JobTypeRet.SelectSingleNode("./" + "FullName").InnerText
                If JobTypeRet.SelectSingleNode("./" + "IsActive") Is Nothing = False Then .IsActive = JobTypeRet.SelectSingleNode("./" + "IsActive").InnerText
                ' The parent fields are read only when ParentRef is present; when it is absent
                ' both stay unset, and the writers then leave those columns out.
                If JobTypeRet.SelectSingleNode("./" + "ParentRef") Is Nothing = False Then
                    If JobTypeRet.SelectSingleNode("./" + "ParentRef/ListID") Is Nothing = False Then .ParentRef_ListID = JobTypeRet.SelectSingleNode("./" + "ParentRef/ListID").InnerText
                    If JobTypeRet.SelectSingleNode("./" + "ParentRef/FullName") Is Nothing = False Then .ParentRef_FullName = JobTypeRet.SelectSingleNode("./" + "ParentRef/FullName").InnerText
                End If
                If JobTypeRet.SelectSingleNode("./" + "Sublevel") Is Nothing = False Then .Sublevel = JobTypeRet.SelectSingleNode("./" + "Sublevel").InnerText
            End With

            ' Add runs after every field is read, so an exception on one element drops that record
            ' alone; the catch below logs it without rethrowing, and the outer loop continues.
            _jobTypeList.Add(_tempJobType)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkJobTypeRet", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
