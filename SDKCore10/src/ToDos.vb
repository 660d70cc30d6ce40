Imports System.Xml
Imports Enumerations

Public Class ToDos
    ''' <summary>
    ''' StatusEvent carries progress text. RecordEvent carries (sent, total). CancelEvent fires
    ''' whenever gCancel stops a step.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' This event is raised with two kinds of pair. The database writers raise (gRecordSent,
    ''' gtotalRecord) once for each record they attempt. The QuickBooks helpers raise a running
    ''' success count with the expected total for their operation, for example (gRecordAdded,
    ''' gRecordAddCount) after each successful add.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised just before a cancelled step returns. Inside UpdateQB, a helper that raises it only
    ''' returns to the loop. The loop then checks gCancel itself and raises it again, so one cancel
    ''' can produce two CancelEvent notifications.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' The working list that SendResponseToDatabase and the four provider writers go through. It is
    ''' given a new list, not cleared, at the start of Populate and RefreshFromQB and before each
    ''' single-record write in RefreshRecords, AddRecords and ModRecords. A write therefore sends
    ''' only the records parsed into the list assigned last.
    ''' </summary>
    Public toDoList As New List(Of ToDo)
    ''' <summary>
    ''' Rows read back from the database by UpdateQB, in the order the four reader queries return
    ''' them. The Operation value of each item decides which helper handles it.
    ''' </summary>
    Public toDoListToUpd As New List(Of ToDo)

    ''' <summary>
    ''' Passed as the table name to the QuickBooks requests, the trace calls and every NewError call
    ''' in this class.
    ''' </summary>
    Public Const TableNameQB As String = "ToDo"
    Public Const TableNameDB As String = "todo"
    Public Const EnumTableName As qbTableName = qbTableName.ToDo
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

#Region "Public Methods"
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ToDo Table.")

            RaiseEvent StatusEvent("Populating ToDo Table.")

            ' Cleared here and again just before the write, so progress events from this run start
            ' counting at 1, whatever value the global held before.
            gRecordSent = 0
            toDoList = New List(Of ToDo)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' Each cancel check sits between two stages. Every cancel that happens before the
            ' table reset step further down returns before this method has changed anything in the
            ' database.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' This sets gRetCount. A count of "0" skips the query and goes straight to the message
            ' check at the end.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            ' gRetCount is compared as text. Only the exact string "0" skips the query block, and
            ' a count such as "12" enters it.
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query. The reply is then read from gResponse, and an empty
                ' gResponse is treated just below as a failed request.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply is logged with whatever gStatusMessage holds at this point. The
                ' run ends with False before any parsing or database work.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ToDo: " & gStatusMessage)
                    Return False
                End If

                ' The status tests below read gStatusCode and gStatusMessage after this call, so
                ' it has to run before them and after the request.
                GetAttributes(TableNameQB)

                ' "-1" is a failed request and "0" is success. Any other code falls through to the
                ' warning at the end.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ToDo: " & gStatusMessage)
                    Return False
                End If

                If gStatusCode = "0" Then
                    ' The trace is saved before the walk. It is therefore written even when the
                    ' walk below reads no records.
                    TracePopulateSave(TableNameQB)

                    WalkToDoQueryRs(toDoList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' This is the denominator for the writers' RecordEvent. With 25 parsed records
                    ' the writers raise (1, 25), (2, 25) and so on up to (25, 25).
                    gtotalRecord = toDoList.Count
                    ' Reset again right before the write, so the writers' numerator begins at 0
                    ' for the first record of this table.
                    gRecordSent = 0

                    ' In "del" mode the table is reset only when gTableHasRecords is False. It is
                    ' recreated when gCreateTablesFromScratch is on and emptied otherwise. When
                    ' records are present nothing is removed, and rows are updated or inserted.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        ' Case by case: gAppendData "del", gCreateTablesFromScratch True and
                        ' gTableHasRecords False recreate the table. The same mode with
                        ' gCreateTablesFromScratch False empties it instead. Any other gAppendData
                        ' value, or gTableHasRecords True, skips both branches, and the rows
                        ' already stored stay for the writers to update or add to.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after the reset step and before any row is written.
                    ' Failure raises CancelEvent and returns False.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ToDo Table. NO database connection.")
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    SendResponseToDatabase()

                    ' A cancel noticed inside a writer loop stops that loop and raises CancelEvent
                    ' there. Control still comes back here, and the method reports True.
                    Return True
                Else
                    'populate errors
                End If
            End If

            ' Reached when the count was "0", or when the status code was neither "0" nor "-1".
            ' The message is compared as an exact string. Both branches return True and differ
            ' only in the warning text.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ToDo is empty or not supported for your version of QuickBooks. " & gStatusMessage)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate ToDo Table. " & gStatusMessage)
                Return True
            End If
        Catch ex As Exception
            ' Any exception thrown by this method's own lines, or passed up from a call, is
            ' logged, recorded through NewError and turned into False.
            glog.LogEntry(gError, "Error Populating ToDo Table. " & ex.Message)
            NewError(TableNameQB, "Error Populating ToDo Table. ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the refresh query returned status "0" and the records were sent to
    ''' the database. Every other outcome returns False, including "no changes since the last run".
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' The refresh path differs from Populate in three ways. Deleted-list handling runs first.
        ' The request goes through SendRequestToQB_RefreshOperation. No table reset or connection
        ' opening happens before the write.
        Try
            glog.LogEntry(gInfo, "Refreshing ToDo Table.")

            RaiseEvent StatusEvent("Refreshing ToDo Table.")

            gRecordSent = 0

            ' A new list drops records left by an earlier Populate, refresh or single-record
            ' write, so only this reply's records are written.
            toDoList = New List(Of ToDo)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' This cancel check runs before the deleted-list step, so a cancel here leaves both
            ' QuickBooks and the database untouched by this method.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' This must run before SendRequestToQB_RefreshOperation. It leaves its own values in
            ' shared globals such as gStatusCode, which the refresh request then overwrites and
            ' checks.
            HandlesDeletedListFromQB()

            ' Sends the refresh request. HandlesDeletedListFromQB catches its own errors, so this
            ' request is sent even when the deleted-list step failed.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Same rule as in Populate: an empty reply is logged and ends with False before any
            ' parsing.
            If gResponse = "" Then
                glog.LogEntry(gError, "ToDo: " & gStatusMessage)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' A "-1" status ends the refresh with False. The reply is not parsed, and nothing is
            ' written to the database.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ToDo: " & gStatusMessage)
                Return False
            End If

            ' Any code other than "0" and "-1" goes to the Else branch, where every outcome is
            ' False.
            If gStatusCode = "0" Then
                ' The trace is saved before the walk, as in Populate, so it exists even if the
                ' reply yields no records.
                TraceRefreshSave(TableNameQB)

                WalkToDoQueryRs(toDoList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Example: four changed records give RecordEvent pairs (1, 4) through (4, 4) from
                ' the writer.
                gtotalRecord = toDoList.Count
                gRecordSent = 0

                ' Unlike Populate, no OpenDatabaseConnection call comes first. The writes use
                ' whatever connection is already open.
                SendResponseToDatabase()

                ' Returned even when the writer stopped on a cancel or skipped rows that failed,
                ' because those cases are handled inside the writer.
                Return True
            Else
                'Refresh errors
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    ' This message means nothing changed since the last run. It is logged as info
                    ' but still ends with False below.
                    glog.LogEntry(gInfo, "ToDo table records haven't changed since the last populate or refresh ran to the database.")
                ElseIf gStatusMessage = "ToDo table. A query request did not find a matching object in QuickBooks" Then
                    ' The table-prefixed message returns False at once. The plain message and
                    ' every other message fall through to the shared return below, the other
                    ' messages being logged as errors first.
                    glog.LogEntry(gInfo, gStatusMessage)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing ToDo table. " & gStatusMessage)
                End If
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ToDo table. " & ex.Message)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles records that QuickBooks reports as deleted, before a refresh. It sends the
    ''' list-deleted query and reads its status. It walks the reply and then goes through
    ''' gListDeletedRetList, removing matching database rows and sending the deletion records when
    ''' each option is on. Errors are logged and swallowed, so the caller carries on with its
    ''' refresh either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' The gStatusCode test just below follows this call. It therefore judges the
            ' list-deleted reply, not any earlier request.
            GetAttributesListDeleted()

            ' Only status "0" goes on. Any other status leaves the database untouched.
            If gStatusCode = "0" Then
                ' The two loops below go through gListDeletedRetList after this walk. They run
                ' only when the list-deleted status was "0".
                WalkListDeletedRetQueryRs()

                'If we are Deleting Records on the database because they were deleted from QB
                If gDeleteDeletedRecordsFromDatabase Then
                    ' The flag starts True for this loop, and every DeleteListRecordFromDB call
                    ' receives it. The log line after each call depends on the flag's value at
                    ' that moment.
                    Dim _firstTime As Boolean = True
                    'Delete from database first.
                    For Each listDeleted As ListDeletedRet In gListDeletedRetList
                        ' The deleted record's data is logged only while _firstTime is still True
                        ' after this call.
                        DeleteListRecordFromDB(TableNameDB, listDeleted.ListID, _firstTime)
                        If _firstTime Then
                            glog.LogEntry(gInfo, CType(listDeleted.PrintData(), String), "ListDeleted")
                        End If
                    Next
                End If

                ' This is independent of the option above. When both are on, rows are deleted
                ' first and the deletion records are sent afterwards.
                If gSendDeletedRecordsToDatabase Then
                    ' One SendListDeletedRecordsToDatabase call is made for each entry, in list
                    ' order. With three deleted entries and both options on, three row deletions
                    ' run first and then three sends.
                    For Each listDeleted As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(listDeleted)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ToDo table. " & ex.Message)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
            ' Returning from the Catch ends the Sub without signalling the caller, so
            ' RefreshFromQB cannot tell that this step failed.
            Return
        End Try
    End Sub

#Region "Update"
    Public Function UpdateQB() As Boolean
        ' Passed to AddRecords and ModRecords for the request header. DeleteRecords and
        ' RefreshRecords do not take it.
        Dim _requestID As Integer

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ToDo table.")

            RaiseEvent StatusEvent("Updating to QuickBooks. ToDo table.")
            gRecordSent = 0
            ' Starts at 1 on each run. Example: rows for refresh, update and add get IDs 1, 2 and
            ' 3, and only the update and the add carry their ID into a request header.
            _requestID = 1

            ' Request and response XML pairs, keyed by ListID, start empty for this run. Every
            ' helper appends one pair per record it handles.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' Replaced on each run, so rows gathered by an earlier UpdateQB call are not sent
            ' again.
            toDoListToUpd = New List(Of ToDo)

            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Each reader is read to the end and closed before dataReaderObject is reused. The
            ' four queries share one variable, and their readers must not overlap.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim toDoItem = New ToDo
                    toDoItem.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(toDoItem)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim toDoItem = New ToDo
                    toDoItem.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(toDoItem)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim toDoItem = New ToDo
                    toDoItem.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(toDoItem)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim toDoItem = New ToDo
                    toDoItem.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(toDoItem)
                End While
                dataReaderObject.Close()
            End If

            ' Checked once after all four readers finish and before any request is sent. A cancel
            ' here leaves QuickBooks untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These are the expected totals used by the progress events the helpers raise. They
            ' are read through gCurrentTableNameDB, which must name this table when UpdateQB runs.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' These four lookups go through gCurrentTableNameDB, not TableNameDB. Calling UpdateQB
            ' while another table is current would feed that table's totals into the RecordEvent
            ' pairs.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' Items run in the order they were collected: all refreshes first, then updates, then
            ' adds, then deletes.
            For Each toDoItem As ToDo In toDoListToUpd
                Try
                    ' These are set before dispatch because the helpers read them. RefreshRecords
                    ' queries by gIDKEYUpdating, the write-back paths copy gUserData onto the
                    ' refreshed record, and NewError receives gIDKEYUpdating.
                    gIDKEYUpdating = toDoItem.ListID
                    gUserData = toDoItem.UserData

                    ' Operation is compared case-sensitively against lowercase words. Any other
                    ' value does nothing but still consumes a request ID.
                    If toDoItem.Operation = "delete" Then
                        DeleteRecords(toDoItem)
                    End If
                    If toDoItem.Operation = "add" Then
                        AddRecords(toDoItem, _requestID)
                    End If
                    If toDoItem.Operation = "update" Then
                        ModRecords(toDoItem, _requestID)
                    End If
                    If toDoItem.Operation = "refresh" Then
                        RefreshRecords(toDoItem)
                    End If

                    ' _requestID advances for every item, including failures (see the Catch
                    ' below), so no two items in one run share an ID.
                    _requestID += 1
                Catch ex As Exception
                    ' Each helper has its own Catch, so this handler only sees exceptions from the
                    ' lines of this Try that run outside the helper bodies. The increment keeps
                    ' the ID equal to the item's position: the fifth item always gets ID 5.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ToDo table. ListID:" & toDoItem.ListID & ". " & ex.Message)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    ' Continue For skips the cancel check below for this item. A cancel set during
                    ' it is noticed after the next item, or not at all if this was the last one.
                    Continue For
                End Try

                ' Cancel is checked only after an item finishes, so a request already sent to
                ' QuickBooks is completed before stopping.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' The trace save below is skipped on this path, so a cancelled run leaves no
                    ' update trace.
                    Return False
                End If
            Next

            ' This runs only when the loop completes. A cancel returns before it.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ToDo table. " & ex.Message)
            ' Reached only by exceptions outside the per-item Try, for example from the reader
            ' queries or the count lookups.
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads one record from QuickBooks by ListID and writes it back to the database. The ListID
    ''' comes from gIDKEYUpdating, which UpdateQB set from the same item, so _tempToDo is used here
    ''' only for log text. On success the row is marked "Refreshed". On failure the error is logged
    ''' and recorded. This method adds nothing to gRequestXmlList or gResponseXmlList.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempToDo As ToDo)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            ' Returning here leaves the operation field unchanged. The UpdateQB loop notices
            ' gCancel after this call and stops.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' Asks QuickBooks for the single record with this ListID. The status and reply are
            ' then read by GetAttributes and from gResponse.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' Both conditions are needed. A non-error severity with an empty response still counts
            ' as a failure.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' A new list, so only this record is written. If the writer's lookup runs and
                ' finds the existing row, the record is written as an UPDATE.
                toDoList = New List(Of ToDo)
                WalkToDoQueryRs(toDoList, gResponse)
                toDoList.First().UserData = gUserData

                SendResponseToDatabase()
                ' Set before SetOperationFieldListID, which marks the row using the ListID read
                ' back from QuickBooks.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, toDoList.First().ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' This case is logged twice: as a warning here and then as the error below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ToDo is empty or not supported for your version of QuickBooks. " & gStatusMessage)
                End If
                glog.LogEntry(gError, "Error Refreshing database ToDo Table. " & gStatusMessage)
                ' NewError receives gIDKEYUpdating, so the error is tied to the row being
                ' processed.
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub
#End Region

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID and stores the request and response text. On
    ''' success it can also remove the database row. A failure is reported through NewError and can
    ''' set the operation field to "Error". Trial mode stops before anything is sent, and a cancel
    ''' stops before the request.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempToDo As ToDo)
        Try
            ' In trial mode nothing is sent and nothing is recorded for the record, and no error
            ' is raised.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.")
                Return
            End If

            ' Cancel is checked only after the trial-mode test, so in trial mode a cancel does not
            ' raise CancelEvent from here.
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The request text is read back from gXmlBuilder on the next line. Nothing may use
            ' gXmlBuilder between the send and that read.
            DeleteListRecordFromQB(_tempToDo.ListID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
            ' gResponseQBError is appended to the stored response, so a failed request keeps its
            ' error text next to the reply.
            gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, gResponse & gResponseQBError))

            ' Success here depends on gStatusCode alone. The add and modify paths test
            ' gStatusSeverity and gResponse instead.
            If gStatusCode = "0" Then
                ' The progress pair uses gRecordDeleteCount, which UpdateQB read from the table
                ' list before the loop.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempToDo.ListID)

                ' The database row is removed only when gRefreshDatabase is on. Otherwise the row
                ' stays as it was.
                If gRefreshDatabase Then
                    ' Removes the row by the ListID the database row was read with. False is
                    ' passed as the last argument, as in every per-record delete in this class.
                    DeleteListRecordFromDB(TableNameDB, _tempToDo.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempToDo.ListID)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed")
                End If
            Else
                ' NewError is called whether or not gSetOperationFieldToResult is on. Only the
                ' operation-field update depends on that flag.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ToDo. Record: " & _tempToDo.ListID & ". " & gStatusMessage)
                ' In this branch the operation field changes only when gSetOperationFieldToResult
                ' is on.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub

#Region "Add"
    ''' <summary>
    ''' Sends one new record to QuickBooks. It validates with CheckBeforeSend_AddRq, builds the
    ''' header, body and footer, sends the request, reads the add reply and stores the request and
    ''' response text. On success it counts the add and either rewrites the database row from the
    ''' reply or just marks it "Added". On failure it reports through NewError and marks the row
    ''' "Error", always for QuickBooks errors and only when the flag allows for validation errors.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempToDo As ToDo, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim _Status As String = ""
            ' CheckBeforeSend_AddRq returns "" when the record may be sent. Any other text is the
            ' reason it may not, and that text is stored as the response.
            _Status = _tempToDo.CheckBeforeSend_AddRq()

            If _Status = "" Then
                ' The header carries _requestID. The body and footer must follow in this order
                ' before NewSendRequest is called.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result (BuildXml_AddRq has logged and recorded the error) leaves the
                ' method at once. Nothing is sent or counted, and the row is marked as a failed add.
                _Status = _tempToDo.BuildXml_AddRq
                If _Status <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, _Status))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                ' gResponse is overwritten here, so any earlier reply held there is lost. The
                ' refresh branch below parses this new value.
                gResponse = gXmlBuilder.NewSendRequest()
                ' The severity, message and error text tested below come from this add reply.
                GetAttributesFromAddRs(TableNameQB)

                ' A non-empty gResponseQBError makes the result "Error". Otherwise the result is
                ' the severity text itself until it is replaced by "Added" below.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    ' Example: a reply with severity "Info" and no error text leaves
                    ' gOperationResult as "Info". One of the success branches then replaces it
                    ' with "Added" if it writes the operation field.
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, gResponse & gResponseQBError))
                ' gRecordAdded counts only the requests that succeeded, just before the progress
                ' event.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    ' The progress pair uses gRecordAddCount, which UpdateQB read before its loop.
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'if we want to refresh the record to the database.
                    If gRefreshDatabase Then
                        'first delete so we don't have duplicates
                        DeleteListRecordFromDB(TableNameDB, _tempToDo.ListID, False)

                        toDoList = New List(Of ToDo)
                        WalkToDoQueryRs(toDoList, gResponse, True)
                        ' UserData is copied from gUserData because the reply does not carry it.
                        toDoList.First().UserData = gUserData

                        ' Writes only the record just parsed, through the provider writer for the
                        ' configured database type.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' The operation field is set by the ListID from QuickBooks here, not by
                        ' the one the database row was read with.
                        SetOperationFieldListID(TableNameDB, toDoList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            ' Without a refresh, the row is marked by the ListID it was read with,
                            ' because no reply record was parsed.
                            SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                        End If
                    End If

                Else
                    ' On a QuickBooks error the operation field becomes "Error" even when
                    ' gSetOperationFieldToResult is off. The validation branch below checks that
                    ' flag first.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ToDo. " & gStatusMessage)
                    ' Set just before SetOperationFieldListID, which marks the row by the
                    ' database's ListID.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Validation failed, so no request was sent. A pair is still stored, and the trace
                ' shows the validation text as this record's response.
                gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, _Status))

                glog.LogEntry(gError, "ToDo table. ListID: " & _tempToDo.ListID & ". Error . " & _Status)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                End If
                ' The validation text is also passed to NewError, tied to gIDKEYUpdating.
                NewError(TableNameQB, "AddRecords", _Status, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub


#End Region

#Region "Modify"
    ''' <summary>
    ''' Sends one change to QuickBooks. After CheckBeforeSend_ModRq passes, a loop builds and sends
    ''' the modify request. When the reply's status code is "3200", the loop copies EditSequence
    ''' from that reply into _tempToDo and sends again. The last reply decides the result: success
    ''' counts the update and either rewrites the database row or marks it "Updated", and failure
    ''' reports through NewError and marks the row "Error".
    ''' </summary>
    Private Sub ModRecords(ByVal _tempToDo As ToDo, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim _Status As String = ""
            ' Kept apart from _Status because _Status is reused for the BuildXml_ModRq result
            ' inside the loop, while the validation text is still needed in the Else branch.
            Dim _originalStatus As String = ""
            ' CheckBeforeSend_ModRq returns "" when the record may be sent. Any other text is
            ' stored as the response and reported as the error.
            _originalStatus = _tempToDo.CheckBeforeSend_ModRq()

            If _originalStatus = "" Then
                'In case the EditSequence was Wrong
                Do
                    ' Every retry reuses the same _requestID, so a resent request carries the ID
                    ' of the first attempt.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A non-empty result (BuildXml_ModRq has logged and recorded the error) leaves
                    ' the method at once. Nothing is sent or counted, and the row is marked as a
                    ' failed modify.
                    _Status = _tempToDo.BuildXml_ModRq
                    If _Status <> "" Then
                        gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, _Status))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest
                    ' The status code tested on the next line, and the severity and error text
                    ' used after the loop, come from this modify reply.
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim tmpToDoList As New List(Of ToDo)
                        WalkToDoQueryRs(tmpToDoList, gResponse, False, True)
                        ' The next pass builds its request again from _tempToDo, so the resend
                        ' carries this copied EditSequence.
                        _tempToDo.EditSequence = tmpToDoList.First().EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                ' Only the reply from the last pass is judged and stored. Earlier passes that
                ' ended with "3200" leave no entry in the request or response lists.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, gResponse & gResponseQBError))
                ' gRecordUpdated counts only the requests that succeeded, just before the progress
                ' event.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    ' The progress pair uses gRecordUpdateCount, which UpdateQB read before its
                    ' loop.
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' This is set before the refresh branch so that its SetOperationFieldListID
                    ' call records "Updated".
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then
                        ' Unlike the add path, no row is deleted first. If the writer's lookup
                        ' runs and finds the existing row, the record is written as an UPDATE of
                        ' that row.
                        toDoList = New List(Of ToDo)
                        WalkToDoQueryRs(toDoList, gResponse, False, True)
                        toDoList.First().UserData = gUserData

                        SendResponseToDatabase()
                        ' Marks the row by the ListID read from the modify reply.
                        SetOperationFieldListID(TableNameDB, toDoList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            ' Without a refresh, the row is marked by the ListID it was read with.
                            SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                        End If
                    End If
                Else
                    ' On a QuickBooks error the operation field becomes "Error" regardless of
                    ' gSetOperationFieldToResult.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ToDo. " & gStatusMessage)
                    gOperationResult = "Error"
                    ' Marked without checking gSetOperationFieldToResult, the same as the add
                    ' path's QuickBooks-error branch.
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failed, so no modify request was sent. The stored response is the
                ' validation text, so the trace explains why.
                gRequestXmlList.Add(Tuple.Create(_tempToDo.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempToDo.ListID, _originalStatus))

                glog.LogEntry(gError, "ToDo table. ListID: " & _tempToDo.ListID & ". Error . " & _originalStatus)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                End If
                ' NewError receives the validation text and gIDKEYUpdating.
                NewError(TableNameQB, "ModRecords", _originalStatus, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
            Return
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Chooses the writer by gDatabaseSchema.DbType, and Azure shares the SQL Server writer. A
    ''' DbType not listed writes nothing and raises no error. An exception that escapes a writer is
    ''' only logged here, without a NewError call.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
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
            glog.LogEntry(gError, "Error Sending ToDo Response to database. " & ex.Message)
            Return
        End Try
    End Sub

    Private Sub AccessPopulate()
        Dim sSQLCmd As String = ""
        Dim sSQLCmd2 As String = ""
        Dim CommandFields As String = ""
        Dim CommandValues As String = ""
        Dim currentCount As Object = 0

        For Each toDoItem As ToDo In toDoList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' gRecordSent counts every record attempted, including those that fail below.
                gRecordSent += 1
                ' Cleared before the lookup. If the lookup fails, the Catch then logs an empty
                ' command instead of the previous record's SQL.
                sSQLCmd2 = ""

                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs only when one of these globals is set. None of them change
                ' inside the loop, so when the condition is False currentCount stays 0 and every
                ' record is inserted without checking for an existing row.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sSQLCmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(sSQLCmd, oConnAccess)
                    ' If() turns a Nothing ListID into "", so the parameter always has a value. A
                    ' record without a ListID then counts the rows whose ListID is empty.
                    commandAccess.Parameters.AddWithValue("@ListID", If(toDoItem.ListID, ""))
                    currentCount = commandAccess.ExecuteScalar()
                End If

                ' Example: a lookup that returns 1 takes the UPDATE path. A result of 0, or the
                ' starting 0 when no lookup ran, takes the INSERT path.
                If currentCount > 0 Then
                    sSQLCmd2 = "UPDATE todo Set "
                    ' OleDb ignores parameter names and binds by position, so the AddWithValue
                    ' calls below must stay in the same order as their placeholders in sSQLCmd2.
                    ' ListID is added last because the WHERE clause comes last.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause without a leading comma. Every later
                        ' clause begins with one, so this assignment has to stay first; when it is
                        ' empty, the comma left after "Set" is removed before the WHERE.
                        If toDoItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the row is skipped by the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            sSQLCmd2 &= "TimeCreated=@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            sSQLCmd2 &= ",TimeModified=@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            sSQLCmd2 &= ",EditSequence=@EditSequence"
                        End If
                        ' Empty Notes, Type, Priority, ReminderTime and reference fields are
                        ' written as NULL, so a value cleared in QuickBooks is cleared here.
                        ' TimeCreated, TimeModified, EditSequence, IsActive, IsDone, ReminderDate
                        ' and UserData are set only when non-empty and otherwise keep their stored
                        ' value.
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Notes=@Notes"
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                        Else
                            .Parameters.AddWithValue("@Type", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Type=@Type"
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                        Else
                            .Parameters.AddWithValue("@Priority", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Priority=@Priority"
                        If toDoItem.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case.
                            ' Other text throws, and the per-record Catch skips the row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            sSQLCmd2 &= ",IsActive=@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            sSQLCmd2 &= ",IsDone=@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            sSQLCmd2 &= ",ReminderDate=@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                        Else
                            .Parameters.AddWithValue("@ReminderTime", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",ReminderTime=@ReminderTime"
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                        Else
                            .Parameters.AddWithValue("@LeadRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_ListID=@LeadRef_ListID"
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                        Else
                            .Parameters.AddWithValue("@LeadRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_FullName=@LeadRef_FullName"
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VendorRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_ListID=@VendorRef_ListID"
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_FullName=@VendorRef_FullName"
                        ' UserData never comes from QuickBooks, because WalkToDoRet does not read
                        ' it. Skipping it when empty keeps the stored value through a populate or
                        ' refresh.
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            sSQLCmd2 &= ",UserData=@UserData"
                        End If
                        sSQLCmd2 = sSQLCmd2.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            sSQLCmd2 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    ' Runs the UPDATE. An exception here skips gRowsUpdated and the rest of this
                    ' record's work.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' gRowsUpdated and gRowsAdded count only statements that ran. With 10 records
                    ' of which 2 throw, gRecordSent rises by 10 while the two row counters
                    ' together rise by 8.
                    gRowsUpdated += 1
                Else
                    ' Both strings are emptied for each record, so columns from the previous
                    ' record never carry over into this INSERT.
                    CommandFields = ""
                    CommandValues = ""

                    sSQLCmd2 = "INSERT INTO todo ( "
                    ' The same positional binding applies to the INSERT. Each parameter is added
                    ' in the same step that appends its column and placeholder, which keeps the
                    ' column list, the value list and the parameter collection in one order.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the only column appended without a leading comma, so it must
                        ' stay first in both the column list and the value list.
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            CommandFields &= "ListID"
                            CommandValues &= "@ListID"
                        End If
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            CommandFields &= ",TimeCreated"
                            CommandValues &= ",@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            CommandFields &= ",TimeModified"
                            CommandValues &= ",@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            CommandFields &= ",EditSequence"
                            CommandValues &= ",@EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                            CommandFields &= ",Notes"
                            CommandValues &= ",@Notes"
                        End If
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                            CommandFields &= ",Type"
                            CommandValues &= ",@Type"
                        End If
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                            CommandFields &= ",Priority"
                            CommandValues &= ",@Priority"
                        End If
                        If toDoItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            CommandFields &= ",IsActive"
                            CommandValues &= ",@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            CommandFields &= ",IsDone"
                            CommandValues &= ",@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            CommandFields &= ",ReminderDate"
                            CommandValues &= ",@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                            CommandFields &= ",ReminderTime"
                            CommandValues &= ",@ReminderTime"
                        End If
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                            CommandFields &= ",CustomerRef_ListID"
                            CommandValues &= ",@CustomerRef_ListID"
                        End If
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                            CommandFields &= ",CustomerRef_FullName"
                            CommandValues &= ",@CustomerRef_FullName"
                        End If
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                            CommandFields &= ",EmployeeRef_ListID"
                            CommandValues &= ",@EmployeeRef_ListID"
                        End If
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                            CommandFields &= ",EmployeeRef_FullName"
                            CommandValues &= ",@EmployeeRef_FullName"
                        End If
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                            CommandFields &= ",LeadRef_ListID"
                            CommandValues &= ",@LeadRef_ListID"
                        End If
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                            CommandFields &= ",LeadRef_FullName"
                            CommandValues &= ",@LeadRef_FullName"
                        End If
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                            CommandFields &= ",VendorRef_ListID"
                            CommandValues &= ",@VendorRef_ListID"
                        End If
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                            CommandFields &= ",VendorRef_FullName"
                            CommandValues &= ",@VendorRef_FullName"
                        End If
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            CommandFields &= ",UserData"
                            CommandValues &= ",@UserData"
                        End If

                        sSQLCmd2 &= CommandFields & " ) VALUES ( " & CommandValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log holds the ListID and the SQL text that failed. NewError receives the
                ' message but not the ListID.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & toDoItem.ListID & ". " & sSQLCmd2 & " " & ex.Message)
                NewError(TableNameQB, "Populating Access", ex.Message)
                ' The next record starts fresh. Nothing written for earlier records is undone.
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as AccessPopulate. SqlClient binds parameters by name, so order is not required
    ''' here, but it is kept the same as in the other providers.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sSQLCmd As String = ""
        Dim sSQLCmd2 As String = ""
        Dim CommandFields As String = ""
        Dim CommandValues As String = ""
        Dim currentCount As Object = 0

        For Each toDoItem As ToDo In toDoList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sSQLCmd2 = ""

                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as AccessPopulate: when the condition is False, currentCount
                ' stays 0 and every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sSQLCmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    ' Uses the shared commandSQL field and oConnSQL, which must be open before
                    ' this runs. Populate calls OpenDatabaseConnection first, while RefreshFromQB
                    ' and the UpdateQB helpers do not.
                    commandSQL = New SqlClient.SqlCommand(sSQLCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(toDoItem.ListID, ""))
                    currentCount = commandSQL.ExecuteScalar()
                End If

                ' Same rule as in AccessPopulate: a count above 0 sends an UPDATE, and anything
                ' else sends an INSERT.
                If currentCount > 0 Then
                    sSQLCmd2 = "UPDATE todo Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            sSQLCmd2 &= "TimeCreated=@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            sSQLCmd2 &= ",TimeModified=@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            sSQLCmd2 &= ",EditSequence=@EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Notes=@Notes"
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                        Else
                            .Parameters.AddWithValue("@Type", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Type=@Type"
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                        Else
                            .Parameters.AddWithValue("@Priority", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Priority=@Priority"
                        If toDoItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            sSQLCmd2 &= ",IsActive=@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            sSQLCmd2 &= ",IsDone=@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            sSQLCmd2 &= ",ReminderDate=@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                        Else
                            .Parameters.AddWithValue("@ReminderTime", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",ReminderTime=@ReminderTime"
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                        Else
                            .Parameters.AddWithValue("@LeadRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_ListID=@LeadRef_ListID"
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                        Else
                            .Parameters.AddWithValue("@LeadRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_FullName=@LeadRef_FullName"
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VendorRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_ListID=@VendorRef_ListID"
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_FullName=@VendorRef_FullName"
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            sSQLCmd2 &= ",UserData=@UserData"
                        End If
                        sSQLCmd2 = sSQLCmd2.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            sSQLCmd2 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    ' An exception here skips gRowsUpdated, and the Catch logs the SQL text that
                    ' was built.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated += 1
                Else
                    CommandFields = ""
                    CommandValues = ""

                    sSQLCmd2 = "INSERT INTO todo ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            CommandFields &= "ListID"
                            CommandValues &= "@ListID"
                        End If
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            CommandFields &= ",TimeCreated"
                            CommandValues &= ",@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            CommandFields &= ",TimeModified"
                            CommandValues &= ",@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            CommandFields &= ",EditSequence"
                            CommandValues &= ",@EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                            CommandFields &= ",Notes"
                            CommandValues &= ",@Notes"
                        End If
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                            CommandFields &= ",Type"
                            CommandValues &= ",@Type"
                        End If
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                            CommandFields &= ",Priority"
                            CommandValues &= ",@Priority"
                        End If
                        If toDoItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            CommandFields &= ",IsActive"
                            CommandValues &= ",@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            CommandFields &= ",IsDone"
                            CommandValues &= ",@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            CommandFields &= ",ReminderDate"
                            CommandValues &= ",@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                            CommandFields &= ",ReminderTime"
                            CommandValues &= ",@ReminderTime"
                        End If
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                            CommandFields &= ",CustomerRef_ListID"
                            CommandValues &= ",@CustomerRef_ListID"
                        End If
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                            CommandFields &= ",CustomerRef_FullName"
                            CommandValues &= ",@CustomerRef_FullName"
                        End If
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                            CommandFields &= ",EmployeeRef_ListID"
                            CommandValues &= ",@EmployeeRef_ListID"
                        End If
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                            CommandFields &= ",EmployeeRef_FullName"
                            CommandValues &= ",@EmployeeRef_FullName"
                        End If
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                            CommandFields &= ",LeadRef_ListID"
                            CommandValues &= ",@LeadRef_ListID"
                        End If
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                            CommandFields &= ",LeadRef_FullName"
                            CommandValues &= ",@LeadRef_FullName"
                        End If
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                            CommandFields &= ",VendorRef_ListID"
                            CommandValues &= ",@VendorRef_ListID"
                        End If
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                            CommandFields &= ",VendorRef_FullName"
                            CommandValues &= ",@VendorRef_FullName"
                        End If
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            CommandFields &= ",UserData"
                            CommandValues &= ",@UserData"
                        End If

                        sSQLCmd2 &= CommandFields & " ) VALUES ( " & CommandValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The record is logged with its ListID and SQL, and the loop continues with the
                ' next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & toDoItem.ListID & ". " & sSQLCmd2 & " " & ex.Message)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as AccessPopulate. MySqlCommand binds parameters by name.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sSQLCmd As String = ""
        Dim sSQLCmd2 As String = ""
        Dim CommandFields As String = ""
        Dim CommandValues As String = ""
        Dim currentCount As Object = 0

        For Each toDoItem As ToDo In toDoList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sSQLCmd2 = ""

                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as AccessPopulate: when the condition is False, currentCount
                ' stays 0 and every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sSQLCmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    ' Uses the shared commandMySQL field on oConnMySQL. The same @name
                    ' placeholders as SQL Server appear in the text.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSQLCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(toDoItem.ListID, ""))
                    currentCount = commandMySQL.ExecuteScalar()
                End If

                ' A count above 0 sends an UPDATE, and anything else sends an INSERT, as in the
                ' other writers.
                If currentCount > 0 Then
                    sSQLCmd2 = "UPDATE todo Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            sSQLCmd2 &= "TimeCreated=@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            sSQLCmd2 &= ",TimeModified=@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            sSQLCmd2 &= ",EditSequence=@EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Notes=@Notes"
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                        Else
                            .Parameters.AddWithValue("@Type", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Type=@Type"
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                        Else
                            .Parameters.AddWithValue("@Priority", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",Priority=@Priority"
                        If toDoItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            sSQLCmd2 &= ",IsActive=@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            sSQLCmd2 &= ",IsDone=@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            sSQLCmd2 &= ",ReminderDate=@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                        Else
                            .Parameters.AddWithValue("@ReminderTime", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",ReminderTime=@ReminderTime"
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@EmployeeRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                        Else
                            .Parameters.AddWithValue("@LeadRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_ListID=@LeadRef_ListID"
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                        Else
                            .Parameters.AddWithValue("@LeadRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",LeadRef_FullName=@LeadRef_FullName"
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VendorRef_ListID", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_ListID=@VendorRef_ListID"
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", DBNull.Value)
                        End If
                        sSQLCmd2 &= ",VendorRef_FullName=@VendorRef_FullName"
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            sSQLCmd2 &= ",UserData=@UserData"
                        End If
                        ' Same comma repair as in the other writers. It is needed whenever
                        ' TimeCreated is empty.
                        sSQLCmd2 = sSQLCmd2.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            sSQLCmd2 &= " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    ' An exception here skips gRowsUpdated, and the Catch logs the built SQL.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated += 1
                Else
                    CommandFields = ""
                    CommandValues = ""

                    sSQLCmd2 = "INSERT INTO todo ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If toDoItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoItem.ListID)
                            CommandFields &= "ListID"
                            CommandValues &= "@ListID"
                        End If
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated))
                            CommandFields &= ",TimeCreated"
                            CommandValues &= ",@TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoItem.TimeModified))
                            CommandFields &= ",TimeModified"
                            CommandValues &= ",@TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoItem.EditSequence)
                            CommandFields &= ",EditSequence"
                            CommandValues &= ",@EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoItem.Notes)
                            CommandFields &= ",Notes"
                            CommandValues &= ",@Notes"
                        End If
                        If toDoItem.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoItem.Type)
                            CommandFields &= ",Type"
                            CommandValues &= ",@Type"
                        End If
                        If toDoItem.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoItem.Priority)
                            CommandFields &= ",Priority"
                            CommandValues &= ",@Priority"
                        End If
                        If toDoItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoItem.IsActive))
                            CommandFields &= ",IsActive"
                            CommandValues &= ",@IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoItem.IsDone))
                            CommandFields &= ",IsDone"
                            CommandValues &= ",@IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate))
                            CommandFields &= ",ReminderDate"
                            CommandValues &= ",@ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoItem.ReminderTime)
                            CommandFields &= ",ReminderTime"
                            CommandValues &= ",@ReminderTime"
                        End If
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoItem.CustomerRef_ListID)
                            CommandFields &= ",CustomerRef_ListID"
                            CommandValues &= ",@CustomerRef_ListID"
                        End If
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoItem.CustomerRef_FullName)
                            CommandFields &= ",CustomerRef_FullName"
                            CommandValues &= ",@CustomerRef_FullName"
                        End If
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoItem.EmployeeRef_ListID)
                            CommandFields &= ",EmployeeRef_ListID"
                            CommandValues &= ",@EmployeeRef_ListID"
                        End If
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoItem.EmployeeRef_FullName)
                            CommandFields &= ",EmployeeRef_FullName"
                            CommandValues &= ",@EmployeeRef_FullName"
                        End If
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoItem.LeadRef_ListID)
                            CommandFields &= ",LeadRef_ListID"
                            CommandValues &= ",@LeadRef_ListID"
                        End If
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoItem.LeadRef_FullName)
                            CommandFields &= ",LeadRef_FullName"
                            CommandValues &= ",@LeadRef_FullName"
                        End If
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoItem.VendorRef_ListID)
                            CommandFields &= ",VendorRef_ListID"
                            CommandValues &= ",@VendorRef_ListID"
                        End If
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoItem.VendorRef_FullName)
                            CommandFields &= ",VendorRef_FullName"
                            CommandValues &= ",@VendorRef_FullName"
                        End If
                        If toDoItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoItem.UserData)
                            CommandFields &= ",UserData"
                            CommandValues &= ",@UserData"
                        End If

                        sSQLCmd2 &= CommandFields & " ) VALUES ( " & CommandValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The record is logged with its ListID and SQL, and the loop continues with the
                ' next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & toDoItem.ListID & ". " & sSQLCmd2 & " " & ex.Message)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same flow as AccessPopulate but with :name placeholders. Empty fields are never cleared
    ''' here.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sSQLCmd As String = ""
        Dim sSQLCmd2 As String = ""
        Dim CommandFields As String = ""
        Dim CommandValues As String = ""
        Dim currentCount As Object = 0

        For Each toDoItem As ToDo In toDoList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sSQLCmd2 = ""

                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup rule as AccessPopulate: when the condition is False, currentCount
                ' stays 0 and every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Oracle placeholders use a leading colon instead of @. The lookup otherwise
                    ' matches the other writers.
                    sSQLCmd = "SELECT COUNT(*) FROM todo WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sSQLCmd, oConnOracle)
                    ' The parameter name is given without the colon, and the placeholder in the
                    ' text carries it.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", CType(If(toDoItem.ListID, ""), Object)))
                    currentCount = commandOracle.ExecuteScalar()
                End If

                ' A count above 0 sends an UPDATE, and anything else sends an INSERT.
                If currentCount > 0 Then
                    sSQLCmd2 = "UPDATE todo Set "
                    ' OracleCommand binds by position unless BindByName is set, and it is not set
                    ' here. Parameters must therefore be added in the order their :names appear in
                    ' the text.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated)))
                            sSQLCmd2 &= "TimeCreated=:TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(toDoItem.TimeModified)))
                            sSQLCmd2 &= ",TimeModified=:TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", toDoItem.EditSequence))
                            sSQLCmd2 &= ",EditSequence=:EditSequence"
                        End If
                        ' The Oracle update has no NULL branch. An empty field leaves the stored
                        ' column unchanged instead of clearing it, unlike the other three
                        ' providers.
                        If toDoItem.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", toDoItem.Notes))
                            sSQLCmd2 &= ",Notes=:Notes"
                        End If
                        If toDoItem.Type <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Type", toDoItem.Type))
                            sSQLCmd2 &= ",Type=:Type"
                        End If
                        If toDoItem.Priority <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Priority", toDoItem.Priority))
                            sSQLCmd2 &= ",Priority=:Priority"
                        End If
                        If toDoItem.IsActive <> "" Then
                            ' IsActive and IsDone go to Oracle as the text read from QuickBooks.
                            ' The other providers convert them with Convert.ToBoolean first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", toDoItem.IsActive))
                            sSQLCmd2 &= ",IsActive=:IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsDone", toDoItem.IsDone))
                            sSQLCmd2 &= ",IsDone=:IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate)))
                            sSQLCmd2 &= ",ReminderDate=:ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderTime", toDoItem.ReminderTime))
                            sSQLCmd2 &= ",ReminderTime=:ReminderTime"
                        End If
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", toDoItem.CustomerRef_ListID))
                            sSQLCmd2 &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", toDoItem.CustomerRef_FullName))
                            sSQLCmd2 &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_ListID", toDoItem.EmployeeRef_ListID))
                            sSQLCmd2 &= ",EmployeeRef_ListID=:EmployeeRef_ListID"
                        End If
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_FullName", toDoItem.EmployeeRef_FullName))
                            sSQLCmd2 &= ",EmployeeRef_FullName=:EmployeeRef_FullName"
                        End If
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_ListID", toDoItem.LeadRef_ListID))
                            sSQLCmd2 &= ",LeadRef_ListID=:LeadRef_ListID"
                        End If
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_FullName", toDoItem.LeadRef_FullName))
                            sSQLCmd2 &= ",LeadRef_FullName=:LeadRef_FullName"
                        End If
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", toDoItem.VendorRef_ListID))
                            sSQLCmd2 &= ",VendorRef_ListID=:VendorRef_ListID"
                        End If
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", toDoItem.VendorRef_FullName))
                            sSQLCmd2 &= ",VendorRef_FullName=:VendorRef_FullName"
                        End If

                        If toDoItem.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", toDoItem.UserData))
                            sSQLCmd2 &= ",UserData=:UserData"
                        End If
                        sSQLCmd2 = sSQLCmd2.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoItem.ListID <> "" Then
                            ' Added after every SET parameter, so under positional binding it
                            ' lines up with the :ListID in the WHERE clause at the end of the
                            ' text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", toDoItem.ListID))
                            sSQLCmd2 &= " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    ' An exception here skips gRowsUpdated, and the Catch logs the built SQL.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated += 1
                Else
                    CommandFields = ""
                    CommandValues = ""

                    sSQLCmd2 = "INSERT INTO todo ( "
                    ' Positional binding applies to this INSERT as well. ListID is first in the
                    ' column list, in the value list and in the parameter collection.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If toDoItem.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", toDoItem.ListID))
                            CommandFields &= "ListID"
                            CommandValues &= ":ListID"
                        End If
                        If toDoItem.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(toDoItem.TimeCreated)))
                            CommandFields &= ",TimeCreated"
                            CommandValues &= ",:TimeCreated"
                        End If
                        If toDoItem.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(toDoItem.TimeModified)))
                            CommandFields &= ",TimeModified"
                            CommandValues &= ",:TimeModified"
                        End If
                        If toDoItem.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", toDoItem.EditSequence))
                            CommandFields &= ",EditSequence"
                            CommandValues &= ",:EditSequence"
                        End If
                        If toDoItem.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", toDoItem.Notes))
                            CommandFields &= ",Notes"
                            CommandValues &= ",:Notes"
                        End If
                        If toDoItem.Type <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Type", toDoItem.Type))
                            CommandFields &= ",Type"
                            CommandValues &= ",:Type"
                        End If
                        If toDoItem.Priority <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Priority", toDoItem.Priority))
                            CommandFields &= ",Priority"
                            CommandValues &= ",:Priority"
                        End If
                        If toDoItem.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", toDoItem.IsActive))
                            CommandFields &= ",IsActive"
                            CommandValues &= ",:IsActive"
                        End If
                        If toDoItem.IsDone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsDone", toDoItem.IsDone))
                            CommandFields &= ",IsDone"
                            CommandValues &= ",:IsDone"
                        End If
                        If toDoItem.ReminderDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderDate", Convert.ToDateTime(toDoItem.ReminderDate)))
                            CommandFields &= ",ReminderDate"
                            CommandValues &= ",:ReminderDate"
                        End If
                        If toDoItem.ReminderTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderTime", toDoItem.ReminderTime))
                            CommandFields &= ",ReminderTime"
                            CommandValues &= ",:ReminderTime"
                        End If
                        If toDoItem.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", toDoItem.CustomerRef_ListID))
                            CommandFields &= ",CustomerRef_ListID"
                            CommandValues &= ",:CustomerRef_ListID"
                        End If
                        If toDoItem.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", toDoItem.CustomerRef_FullName))
                            CommandFields &= ",CustomerRef_FullName"
                            CommandValues &= ",:CustomerRef_FullName"
                        End If
                        If toDoItem.EmployeeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_ListID", toDoItem.EmployeeRef_ListID))
                            CommandFields &= ",EmployeeRef_ListID"
                            CommandValues &= ",:EmployeeRef_ListID"
                        End If
                        If toDoItem.EmployeeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_FullName", toDoItem.EmployeeRef_FullName))
                            CommandFields &= ",EmployeeRef_FullName"
                            CommandValues &= ",:EmployeeRef_FullName"
                        End If
                        If toDoItem.LeadRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_ListID", toDoItem.LeadRef_ListID))
                            CommandFields &= ",LeadRef_ListID"
                            CommandValues &= ",:LeadRef_ListID"
                        End If
                        If toDoItem.LeadRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_FullName", toDoItem.LeadRef_FullName))
                            CommandFields &= ",LeadRef_FullName"
                            CommandValues &= ",:LeadRef_FullName"
                        End If
                        If toDoItem.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", toDoItem.VendorRef_ListID))
                            CommandFields &= ",VendorRef_ListID"
                            CommandValues &= ",:VendorRef_ListID"
                        End If
                        If toDoItem.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", toDoItem.VendorRef_FullName))
                            CommandFields &= ",VendorRef_FullName"
                            CommandValues &= ",:VendorRef_FullName"
                        End If
                        If toDoItem.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", toDoItem.UserData))
                            CommandFields &= ",UserData"
                            CommandValues &= ",:UserData"
                        End If

                        sSQLCmd2 &= CommandFields & " ) VALUES ( " & CommandValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd2
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The record is logged with its ListID and SQL, and the loop continues with the
                ' next record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & toDoItem.ListID & ". " & sSQLCmd2 & " " & ex.Message)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                Continue For
            End Try
        Next
    End Sub
#End Region

#Region "Walkers"
#Region "Query"
    ''' <summary>
    ''' Parses a qbXML reply into _toDoList by appending, so callers pass a fresh list. Parse errors
    ''' are logged and leave whatever was already added.
    ''' </summary>
    Private Sub WalkToDoQueryRs(ByVal _toDoList As List(Of ToDo), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            Dim _qbXML As New XmlDocument
            Dim _responseNode As XmlNodeList
            ' An empty _Response falls back to the global gResponse. Populate and RefreshFromQB
            ' rely on this.
            If _Response <> "" Then
                _qbXML.LoadXml(_Response)
            Else
                _qbXML.LoadXml(gResponse)
            End If
            If _AddRs Then
                _responseNode = _qbXML.GetElementsByTagName("ToDoAddRs")
            ElseIf _ModRs Then
                _responseNode = _qbXML.GetElementsByTagName("ToDoModRs")
            Else
                _responseNode = _qbXML.GetElementsByTagName("ToDoQueryRs")
            End If

            ' A reply without the chosen element leaves _toDoList and gResponseNode as they were.
            If _responseNode.Count > 0 Then
                ' gResponseNode is a shared global and is set to the first matching element only.
                gResponseNode = _responseNode.Item(0)
                ' gStatusCode comes from the GetAttributes call that ran before this walk. A
                ' negative code stops before any record is read, although gResponseNode has
                ' already been set. Non-numeric text makes Convert.ToInt32 throw into the Catch.
                If Convert.ToInt32(gStatusCode) < 0 Then Return
                Dim _toDoRetList As XmlNodeList = gResponseNode.SelectNodes("//ToDoRet")
                For i As Integer = 0 To _toDoRetList.Count - 1
                    Dim _toDoRet As XmlNode = _toDoRetList.Item(i)
                    ' WalkToDoRet catches its own errors, so a bad record is skipped and the loop
                    ' goes on with the next one.
                    WalkToDoRet(_toDoRet, _toDoList)
                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ToDo Table." & ex.Message)
            NewError(TableNameQB, "Error Parsing ToDo Table.", ex.Message)
            Return
        End Try
    End Sub

    Private Sub WalkToDoRet(ByVal ToDoRet As XmlNode, ByVal _toDoList As List(Of ToDo))
        Try
            ' A Nothing node returns without adding anything.
            If ToDoRet Is Nothing Then Return

            Dim _toDo As New ToDo
            With _toDo
                If Not ToDoRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = ToDoRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' TimeCreated, TimeModified and ReminderDate pass through DateTimeFromQBToDB. The
                    ' Populate methods later give these strings to Convert.ToDateTime, so the
                    ' result must parse in the current culture.
                    .TimeCreated = DateTimeFromQBToDB(ToDoRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If Not ToDoRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(ToDoRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If Not ToDoRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    ' Copied as plain text. ModRecords reads it from here after a "3200" reply to
                    ' resend with the new value.
                    .EditSequence = ToDoRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Notes") Is Nothing Then
                    .Notes = ToDoRet.SelectSingleNode("./Notes").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Type") Is Nothing Then
                    .Type = ToDoRet.SelectSingleNode("./Type").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Priority") Is Nothing Then
                    .Priority = ToDoRet.SelectSingleNode("./Priority").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./IsActive") Is Nothing Then
                    ' Stored as the raw text from the reply. Three writers convert it with
                    ' Convert.ToBoolean, and the Oracle writer sends it unchanged.
                    .IsActive = ToDoRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./IsDone") Is Nothing Then
                    .IsDone = ToDoRet.SelectSingleNode("./IsDone").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./ReminderDate") Is Nothing Then
                    .ReminderDate = DateTimeFromQBToDB(ToDoRet.SelectSingleNode("./ReminderDate").InnerText)
                End If
                If Not ToDoRet.SelectSingleNode("./ReminderTime") Is Nothing Then
                    ' Kept as raw text. Unlike ReminderDate, it does not go through
                    ' DateTimeFromQBToDB, and the writers send it as a string.
                    .ReminderTime = ToDoRet.SelectSingleNode("./ReminderTime").InnerText
                End If
                ' The ListID and FullName of each reference are read only when the parent Ref
                ' element exists. Either child alone is enough.
                If Not ToDoRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                        .CustomerRef_ListID = ToDoRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                        .CustomerRef_FullName = ToDoRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./EmployeeRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./EmployeeRef/ListID") Is Nothing Then
                        .EmployeeRef_ListID = ToDoRet.SelectSingleNode("./EmployeeRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./EmployeeRef/FullName") Is Nothing Then
                        .EmployeeRef_FullName = ToDoRet.SelectSingleNode("./EmployeeRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./LeadRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./LeadRef/ListID") Is Nothing Then
                        .LeadRef_ListID = ToDoRet.SelectSingleNode("./LeadRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./LeadRef/FullName") Is Nothing Then
                        .LeadRef_FullName = ToDoRet.SelectSingleNode("./LeadRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./VendorRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./VendorRef/ListID") Is Nothing Then
                        .VendorRef_ListID = ToDoRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./VendorRef/FullName") Is Nothing Then
                        .VendorRef_FullName = ToDoRet.SelectSingleNode("./VendorRef/FullName").InnerText
                    End If
                End If
            End With

            ' Reached only when every field above was read without an exception.
            _toDoList.Add(_toDo)
        Catch ex As Exception
            ' Only the exception message is logged, without the ListID of the record that failed.
            glog.LogEntry(gError, ex.Message)
            NewError(TableNameQB, "WalkToDoRet", ex.Message)
            Return
        End Try
    End Sub

#End Region
#End Region
End Class
