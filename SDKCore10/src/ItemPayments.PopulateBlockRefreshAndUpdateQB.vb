' Moves ItemPayment records between QuickBooks and the database in both directions. PopulateBlock
' pulls every record through an SDK iterator, one block at a time, walking each response into
' itemPaymentList and sending that list to the database; RefreshFromQB first applies list-deleted
' records and then sends one refresh response the same way; UpdateQB loads pending database rows
' and sends each to a delete, add, update or refresh handler by its Operation value. The steps
' communicate through shared globals such as gResponse, gStatusCode, gStatusMessage, gRetCount and
' gIteratorID, so each SDK request has to run before the GetAttributes call and walk that read its
' results. gCancel is checked between steps, and CancelEvent is raised before returning early.
Imports DataLayer
Imports Enumerations
Imports System.Data
Imports System.Security

Imports System.Xml

Partial Public Class ItemPayments
    'Receive Event to Form to control the progress bar Status, cancel button and Record update.

    '******************************************************************************************************************************

    'Populate Block by Block from QuickBooks to DatabaseStart
    '******************************************************************************************************************************
    Private Function PopulateBlock() As Boolean

        ' Any exception in the query, walk or send steps ends the whole populate. It is logged and
        ' recorded with NewError, and the function returns False.
        Try

            ' Both counters restart at zero so the progress bar and the block loop measure only
            ' this populate run.
            gRecordSent = 0
            mRecordCount = 0

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Instantiate object
            itemPaymentList = New List(Of ItemPayment)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked after each status message, so a cancel takes effect at the
            ' next step boundary and not in the middle of an SDK call.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''
            '  SDK Query
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, True, "")
            ''''''''''''''''''''''''''''''''''''''''''''''''
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' The True argument and empty iterator ID start a new iterator. Later blocks pass
            ' False and gIteratorID to continue that same iterator.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ''''''''''''''''''''''''''''''''''''''''''''''''
            ' Walk the response from the SDK query
            WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''

            RaiseEvent StatusEvent("Sending records to database")
            ' This check comes before the table is created or cleared, so a cancel here leaves the
            ' existing database table untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Only creates/delete tables if the table doesn't have records or if the table doesn't exists
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                'if appenddata = del, it means that it is populate, so if for some reason a table doesn't exists, it will create it and populate again.
                '11/12/2020 - added condition for createtablesfromscratch
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                'delete all records and populate. localdb
                Call DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The database is opened only after the first block is queried and walked, so a
            ' missing connection aborts before anything is written.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False

            End If

            ' Only the first block is sent here. Every later block is sent inside the loop below.
            SendResponseToDatabase(itemPaymentList)

            ' The total comes from the first response alone: records returned plus records the
            ' iterator still holds. For example, 500 returned with 1200 remaining gives a total of
            ' 1700 and a running count of 500, so the loop fetches until the count reaches 1700.
            ' Integer.Parse throws on a non-numeric count, which the Catch handles.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' The running count is checked at the top of the While, which decides whether another
            ' block is needed.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            '######################################################################################

            While mRecordCount < gtotalRecord

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Instantiate object
                itemPaymentList = New List(Of ItemPayment)
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''
                '  SDK Query
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, False, gIteratorID)
                ''''''''''''''''''''''''''''''''''''''''''''''''
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The loop ends once the running count reaches the total, or when a block
                ' returns zero records.
                mRecordCount += Integer.Parse(gRetCount)
                ' A zero-record block ends the loop even if the running count is still below the
                ' total. Without this exit, the loop would keep asking for empty blocks.
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                ''''''''''''''''''''''''''''''''''''''''''''''''
                ' Walk the response from the SDK query
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                ''''''''''''''''''''''''''''''''''''''''''''''''''''

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Each block's list is a new instance, so records sent earlier are not sent again.
                SendResponseToDatabase(itemPaymentList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            ' True is returned both when the running count reaches the total and when an empty
            ' block ends the loop early.
            Return True


        Catch ex As Exception
            ' The log entry and NewError both keep the exception message, so a failed block shows
            ' up in the log and in the error record.
            glog.LogEntry(gError, "Error Populating Block ItemPayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try

    End Function

    ''Refresh Block
    ''******************************************************************************************************************************
    Public Function RefreshFromQB() As Boolean

        ' Exceptions anywhere in the refresh, including inside the walk or the send, are logged
        ' and turned into a False result.
        Try

            glog.LogEntry(gInfo, "Refreshing ItemPayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemPayment Table.")

            ' Only the progress counter is reset here. The refresh makes one request, so there is
            ' no block counter.
            gRecordSent = 0

            ''''''''''''''''''''''''''''''''''''''''''''''
            ' Instantiate object
            itemPaymentList = New List(Of ItemPayment)
            ''''''''''''''''''''''''''''''''''''''''''''''
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' The cancel check comes before deleted-list handling, so a cancel here leaves the
            ' database unchanged.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'DO NOT DELETE THIS ROUTINE. IT PROCESSES THE DELETED RECORDS CREATED BY THE LIST DELETED QUERY FOR THE SPECIFIC TABLE
            HandlesDeletedListFromQB()

            ''''''''''''''''''''''''''''''''''''''''''''''
            ' Queries data from QuickBooks
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.ItemPayment)
            ''''''''''''''''''''''''''''''''''''''''''''''
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'No data
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' GetAttributes reads the status of the response just received, and the gStatusCode
            ' checks below rely on it.
            GetAttributes(TableNameQB)

            'Abort function if error occurs
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' A status of 0 is the only path that writes refreshed records. Every other status
            ' falls through to the message checks and returns False.
            If gStatusCode = "0" Then

                '###############################################################################################
                ' Write to Trace File
                TraceRefreshSave(TableNameQB)
                '###############################################################################################
                ' Walk the response from the SDK query
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                '###############################################################################################
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress is measured against the records actually walked from this one response,
                ' not against an iterator total.
                gtotalRecord = itemPaymentList.Count

                'This code will reinitiate the gRecordSent everytime it reachs 500. This way when the very last record is reached, the code set the progressed bar to 1
                gRecordSent = 0

                ' True is returned only when a status-0 response has been walked and sent.
                SendResponseToDatabase(itemPaymentList)
                Return True
            End If

            'No records found
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This exact message means the query matched nothing. It is logged as info, not as
                ' an error, yet the function still returns False.
                glog.LogEntry(gInfo, "ItemPayment table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            'No records found
            If gStatusMessage = "ItemPayment table. A query request did not find a matching object in QuickBooks" Then
                ' The same no-match case with a table-prefixed message is also logged as info
                ' only.
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' Any other status lands here and is logged as an error.
            glog.LogEntry(gError, "Error Refreshing ItemPayment table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ListDeleted records
    ''' </summary>
    ''' <remarks>'DO NOT DELETE THIS SECTION, IT HANDLES THE LISTDELETED RECORDS</remarks>
    Private Sub HandlesDeletedListFromQB()

        ' Errors here are logged and recorded but not rethrown, so RefreshFromQB goes on with its
        ' own query even when deleted-list handling fails.
        Try

            ' The list-deleted request has its own attribute reader, GetAttributesListDeleted,
            ' which sets the gStatusCode tested below.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.ItemPayment)

            GetAttributesListDeleted()

            ' The deleted list is walked and applied only on status 0. Any other status skips both
            ' the database delete and the database send.
            If gStatusCode = "0" Then

                WalkListDeletedRetQueryRs()

                ' Each deleted ListID is removed twice: once from the items table and once from
                ' this table.
                If gDeleteDeletedRecordsFromDatabase = True Then

                    ' The flag starts True and is passed to the call on this table. The info entry
                    ' is written only if the flag is True after that call.
                    Dim deleted As Boolean = True

                    ' gListDeletedRetList is filled by WalkListDeletedRetQueryRs just above, and
                    ' both loops read that same list.
                    For Each _tempListDeletedRet As ListDeletedRet In gListDeletedRetList

                        'Deletes the list from the lists table
                        Call DeleteListRecordFromDB("items", _tempListDeletedRet.ListID, False)

                        'Deletes the list from the transactions tables
                        Call DeleteListRecordFromDB(TableNameDB, _tempListDeletedRet.ListID, deleted)

                        If deleted Then
                            glog.LogEntry(gInfo, _tempListDeletedRet.PrintData(), "ListDeleted", False)
                        End If

                    Next _tempListDeletedRet

                End If

                ' This option is separate from the delete option. With both on, each deleted entry
                ' is removed from the tables and also sent to the database as a deleted record.
                If gSendDeletedRecordsToDatabase = True Then

                    For Each _tempListDeletedRet As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_tempListDeletedRet)
                    Next _tempListDeletedRet

                End If

            End If


        Catch ex As Exception
            ' The exception is logged and recorded as this routine's own error, without changing
            ' the caller's result.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try


    End Sub

    'UpdateToQuickBooks
    '******************************************************************************************************************************
    Public Function UpdateQB() As Boolean

        ' Only failures outside the per-record loop reach this Catch. Failures on a single record
        ' are caught inside the loop.
        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemPayment table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemPayment table.")

            gRecordSent = 0

            ' The counter starts at 1 and goes up for every record, including failed ones, and is
            ' passed to the add and update handlers.
            Dim counter As Integer = 1

            ' Both XML lists are reset on each run. The delete handler appends one request and one
            ' response per ListID, in the same order.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            '**************************************************************************
            ' Instantiate object
            itemPaymentListToUpd = New List(Of ItemPayment)
            '**************************************************************************

            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' Rows are queued in a fixed order: refresh, update, add, delete. The loop below
            ' handles them in that order. A reader that returns Nothing adds no rows.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _ItemPayment = New ItemPayment
                    _ItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_ItemPayment)
                End While
                dataReaderObject.Close()
            End If

            '####################################################################################################################
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _ItemPayment = New ItemPayment
                    _ItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_ItemPayment)
                End While
                dataReaderObject.Close()
            End If

            '####################################################################################################################
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _ItemPayment = New ItemPayment
                    _ItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_ItemPayment)
                End While
                dataReaderObject.Close()
            End If

            '####################################################################################################################
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _ItemPayment = New ItemPayment
                    _ItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_ItemPayment)
                End While
                dataReaderObject.Close()
            End If


            ' Cancellation is checked after all rows are loaded and before anything is sent to
            ' QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected counts come from the table entry for gCurrentTableNameDB. RecordEvent
            ' uses them as denominators, for example deleted count over gRecordDeleteCount.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            '**************************************************************************************************************
            For Each _tempItemPayment As ItemPayment In itemPaymentListToUpd

                ' Each record has its own Try, so one failing record is logged with its ListID and
                ' the loop goes on with the next one.
                Try

                    ' The handlers read the ListID and user data from these globals, not only from
                    ' their parameter, so they must be set before the dispatch.
                    gIDKEYUpdating = _tempItemPayment.ListID
                    gUserData = _tempItemPayment.UserData

                    ' The Operation value is compared exactly against four lowercase strings. Any
                    ' other value is skipped, but the counter still goes up.
                    If _tempItemPayment.Operation = "delete" Then DeleteRecords(_tempItemPayment)

                    If _tempItemPayment.Operation = "add" Then AddRecords(_tempItemPayment, counter)

                    If _tempItemPayment.Operation = "update" Then ModRecords(_tempItemPayment, counter)

                    If _tempItemPayment.Operation = "refresh" Then RefreshRecords(_tempItemPayment)

                    counter += 1

                Catch ex As Exception
                    ' The counter also goes up on failure, so later records keep the same
                    ' numbering they would have had without the error.
                    counter += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' The cancel check runs after each successful record. A record that failed goes to
                ' the next one through Continue For without this check.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next _tempItemPayment
            '*********************************************************************************************************************

            TraceUpdateSave(TableNameQB)

            ' True means the loop finished. Individual record failures are recorded through
            ' NewError and do not change this result.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    '#######################################################################################################################################################
    '                                                                   ADD, REFRESH, UPDATE AND DELETE BY LISTID
    '#######################################################################################################################################################
    Private Sub RefreshRecords(ByVal _tempItemPayment As ItemPayment)

        ' Errors are logged against the record's ListID and not rethrown, so UpdateQB moves on to
        ' the next record.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The request is keyed by gIDKEYUpdating, which UpdateQB set from this record before
            ' calling.
            SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, gIDKEYUpdating)

            GetAttributes(TableNameQB)

            ' Records are written only when the severity is not Error and a response exists.
            ' Anything else goes to the error branch.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                'Instantiate item entity object
                itemPaymentList = New List(Of ItemPayment)

                'Walk the response from the SDK query
                WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, False)

                ' If the walk yields no records, First raises an exception, which the Catch below
                ' logs. The stored user data is copied onto the refreshed record so it is not lost
                ' when the record is written back.
                itemPaymentList.First.UserData = gUserData

                SendResponseToDatabase(itemPaymentList)

                gOperationResult = "Refreshed"

                ' The Operation field is set using the ListID from the refreshed record, after
                ' gOperationResult is set to Refreshed.
                SetOperationFieldListID(TableNameDB, itemPaymentList.First.ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")

            Else

                'If there are no records, log a warning
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                'If there is not a ListId, write Error on the Log File and on the Operation Result Field on the DB
                glog.LogEntry(gError, "Error Refreshing database ItemPayment Table. " & gStatusMessage, gMyName, False)
                ' NewError is called for every failed refresh, including the no-match case above,
                ' which also writes a warning.
                Call NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    ''' <summary>
    ''' Removes a record from QuickBooks by ListID. On success it may also delete the row from the
    ''' database; on failure it may mark the row's Operation field with Error.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempItemPayment As ItemPayment)

        Try

            'Only works in Subscription Model. You won't be able to delete in Trial mode
            If gIsTrialMode Then
                ' In trial mode the record is skipped with a warning, and no request, XML pair or
                ' error is recorded.
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''
            ' assemble Xml for Delete ListCollection
            DeleteListRecordFromQB(_tempItemPayment.ListID, ItemPayments.TableNameQB)
            ' The request and response are stored as pairs keyed by ListID. The response text
            ' appends gResponseQBError to gResponse, so any QuickBooks error text is kept with the
            ' response.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest))
            ' Both pairs are added before the status is checked, so a failed delete is recorded
            ' here too.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, gResponse & gResponseQBError))
            ''''''''''''''''''''''''''''''''''''''''''''''''
            If gStatusCode = "0" Then

                ' RecordEvent reports progress as deletes so far over the expected delete count
                ' taken in UpdateQB.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemPayment.ListID, gMyName, False)

                'Sometimes, when we update a transaction in QB, we want to delete it on the database and re-insert it. Therefore, we don't want to display a deleted message on the database because the record is re-inserted afterwards. So, only do this when
                'gRefreshDatabase is true
                If gRefreshDatabase Then
                    ' The database row is removed only when gRefreshDatabase is set. Otherwise the
                    ' row stays, with only a warning logged.
                    Call DeleteListRecordFromDB(TableNameDB, _tempItemPayment.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemPayment.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemPayment. Record: " & _tempItemPayment.ListID & ". " & gStatusMessage, gMyName, False)
                ' The row is marked Error only when gSetOperationFieldToResult is on. Otherwise
                ' the failure shows only in the log and through NewError.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    Call SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

End Class
