' Moves ShipMethod list records between QuickBooks and a relational database in three directions.
' Populate does a full load, RefreshFromQB applies the deletions and changes QuickBooks reports,
' and UpdateQB pushes rows the database marks for add, delete or refresh back to QuickBooks. Each
' path sends a request through shared helpers and reads the outcome from shared globals such as
' gResponse, gStatusCode and gStatusMessage. It then parses ShipMethodRet elements into
' shipMethodList with WalkShipMethodQueryRs and hands that list to SendResponseToDatabase, which
' picks an Access, SQL Server, MySQL or Oracle routine. Progress and cancellation go through
' StatusEvent, RecordEvent, CancelEvent and the gCancel flag, which is checked between steps and
' before each row.
Imports System.Xml
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' The class has little state of its own: two lists and constants. Request results, counters,
''' connections and options are module-level globals, so the order of calls matters. A check on
''' gStatusCode or gResponse reads whatever the most recent helper call left there, not a value
''' returned to the caller.
''' </summary>
Public Class ShipMethods

    ''' <summary>
    ''' Holds the records parsed from the latest QuickBooks response, and every database writer
    ''' reads it. Populate, RefreshFromQB, RefreshRecords and the database-refresh branch of
    ''' AddRecords each assign a fresh list before parsing, so records from an earlier call are not
    ''' written twice.
    ''' </summary>
    Public shipMethodList As New List(Of ShipMethod)
    ''' <summary>
    ''' The work list for UpdateQB, filled from three database readers in order: rows to refresh,
    ''' then rows to add, then rows to delete. Each entry's Operation value decides which of
    ''' RefreshRecords, AddRecords or DeleteRecords handles it.
    ''' </summary>
    Public shipMethodListToUpd As New List(Of ShipMethod)
    ''' <summary>
    ''' The QuickBooks-side name. It is passed to every request builder and parser helper and is the
    ''' table label in each NewError record.
    ''' </summary>
    Public Const TableNameQB As String = "ShipMethod"
    ''' <summary>
    ''' The database-side name passed to the DB helpers (delete, operation-field and reader
    ''' queries). The SQL text built in this class spells the table as the literal shipmethod, so a
    ''' rename must change both.
    ''' </summary>
    Public Const TableNameDB As String = "shipmethod"
    ''' <summary>
    ''' Passed alongside TableNameQB to each request helper that takes a table enumeration.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ShipMethod
    ''' <summary>
    ''' Capability flags exposed as constants. Nothing in this class reads them, so they do not
    ''' switch any path here.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
    '
    ' Summary:
    '     events delegates declared here. This will prevent the error messages to hjow up
    '     on the error list when the project is being compiled. The error list will only
    '     display errors in the compilation of the project not the SDK.
    '
    ' Parameters:
    '   _Status:
    '       status string
    Public Event StatusEvent(_Status As String)
    '
    ' Summary:
    '     events delegates declared here. This will prevent the error messages to how up
    '     on the error list when the project is being compiled. The error list will only
    '     display errors in the compilation of the project not the SDK.
    '
    ' Parameters:
    '   _CountSent:
    '       current record count being sent to database during Populate or current record
    '       being added in new records from database to QuickBooks
    '
    '   _CountTotal:
    '       total records from QuickBooks or new records found in the Database ready to insert
    '       into QuickBooks.
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    '
    ' Summary:
    '     events delegates declared here. This will prevent the error messages to hjow up
    '     on the error list when the project is being compiled. The error list will only
    '     display errors in the compilation of the project not the SDK.
    '
    Public Event CancelEvent()
    '
    ' Summary:
    '     Populate table in database.
    '
    ' Returns:
    '     True: Table populated in Database successfully
    '     False: Error in table populating.
    Public Function Populate() As Boolean

        ' The full-load path: count, query, parse, prepare the table, open the connection, write.
        ' A True result does not mean rows were written. The empty-table and unmatched-status
        ' cases also return True, and False comes only from cancellation, an empty response,
        ' status "-1", a failed connection or an exception.
        Try
            glog.LogEntry(gInfo, "Populating ShipMethod Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ShipMethod Table.")
            ' Reset before any row is sent, because the populate routines raise RecordEvent with
            ' this counter as the progress numerator.
            gRecordSent = 0

            shipMethodList = New List(Of ShipMethod)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is polled at each stage boundary. Each check raises CancelEvent before
            ' returning False, so listeners see the cancel whichever stage it lands in.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Asks QuickBooks for a record count before fetching the records. The result comes
            ' back as the string gRetCount, compared as text: "0" skips the query entirely.
            GetRecordCountFullPopulateTables(TableNameQB, _
                                EnumTableName)
            ' On a zero count nothing is queried or written. Control falls through to the
            ' status-message checks after this block, and both of those branches return True.
            If gRetCount = "0" Then
                'no data available
                'returns true for setting all the count to zero
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends the full query for the table. The checks below read gResponse, gStatusCode
                ' and gStatusMessage as left by this call and by GetAttributes, not any return
                ' value.
                SendRequestToQB(TableNameQB, _
                                EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")


                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response string ends the load as a failure. Whatever gStatusMessage
                ' holds at this point is logged, with no NewError entry.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' GetAttributes sets the status globals read here. "-1" is a hard failure and "0"
                ' is success. Any other code skips the write and reaches the message checks below,
                ' which return True.
                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Only a zero status code leads to parsing and writing. The trace is saved before
                ' parsing, so it is recorded even if WalkShipMethodQueryRs later fails on the
                ' response.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    ' Called without a response argument, so the parser reads gResponse as left by
                    ' the query above.
                    WalkShipMethodQueryRs(shipMethodList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Sets the denominator for RecordEvent in the populate routines. Example: 12
                    ' parsed records give progress events 1/12 through 12/12.
                    gtotalRecord = shipMethodList.Count
                    gRecordSent = 0

                    'if the option drop and create a table is enable then ok else skip it
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        ' Table preparation happens only in "del" append mode and only when
                        ' gTableHasRecords is False. One option recreates the table and the other
                        ' deletes its rows. In any other mode the table is left alone, and each
                        ' populate routine decides per row between update and insert.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        'if the option drop and create a table is NOT enable then ok else skip it
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        'Delete the data from the table
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection is opened after table preparation and before any row is
                    ' written. If it fails, nothing is sent, CancelEvent is raised and the load
                    ' returns False.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ShipMethod Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Row-level write failures are logged and recorded inside the populate
                    ' routines without stopping the loop, so True is returned even if some rows
                    ' failed.
                    SendResponseToDatabase()
                    Return True

                End If
            End If
            ' The comparison is an exact string match on the QuickBooks message. Both branches log
            ' a warning and return True, so an empty or unsupported table does not count as a
            ' failed load.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ShipMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate ShipMethod Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            ' Any exception escaping the steps above is logged and turned into False. Unlike
            ' RefreshFromQB, no NewError entry is recorded here.
            glog.LogEntry(gError, "Error Populating ShipMethod Table. " & ex.Message, gMyName, False)
            Return False
        End Try

    End Function
    '
    ' Summary:
    '     Refresh table in database.
    '
    ' Returns:
    '     True: Table refreshed in Database successfully
    '     False: Error in table refreshing.
    Public Function RefreshFromQB() As Boolean

        ' The incremental path. It first processes list deletions reported by QuickBooks, then
        ' queries records changed since the last run and writes them with the same upsert routines
        ' Populate uses. It does not prepare the table or open a connection. True comes only from
        ' the success branch.
        Try
            glog.LogEntry(gInfo, "Refreshing ShipMethod Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ShipMethod Table.")
            ' The counter is reset here, so RecordEvent progress restarts at 1 for this refresh.
            gRecordSent = 0

            shipMethodList = New List(Of ShipMethod)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Runs before the change query. Its own try block swallows and records any failure, so
            ' a problem with the deleted list never stops the refresh that follows.
            HandlesDeletedListFromQB()

            ' Uses the refresh variant of the request, which scopes the query to changes. The same
            ' GetAttributes and status-code checks as in Populate follow.
            SendRequestToQB_RefreshOperation(TableNameQB,
                            EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")


            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Mirrors the success branch of Populate but saves a refresh trace. No table drop or
            ' delete and no OpenDatabaseConnection call is made before SendResponseToDatabase.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkShipMethodQueryRs(shipMethodList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord becomes the number of changed records parsed, not the table size.
                ' For example, three edited ship methods give progress 1/3 to 3/3.
                gtotalRecord = shipMethodList.Count
                gRecordSent = 0
                SendResponseToDatabase()
                Return True

            End If


            ' Every branch from here returns False, including the no-change message logged as
            ' information. A False result from this method therefore does not by itself mean an
            ' error occurred.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ShipMethod table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "ShipMethod table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ShipMethod table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ShipMethod table. " & ex.Message, gMyName, False)
            ' The catch here, unlike the one in Populate, also records a NewError entry with the
            ' table name and the exception message.
            NewError(TableNameQB, _
                     "Error Refreshing ", _
                     ex.Message, _
                     "")

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fetches the list of ShipMethod records QuickBooks reports as deleted and applies it to the
    ''' database in up to two independent ways. Failures are recorded with NewError and never
    ''' rethrown.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        Try

            ' Uses the list-deleted request and its own attribute parser. The zero check below
            ' therefore reads the status code set by GetAttributesListDeleted, not by the main
            ' query.
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                'Call the Response class below to manipulate the responseXML and
                'pass it back as the structure required
                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    ' Declared once before the loop and passed to DeleteListRecordFromDB. After
                    ' each call it is read to decide whether the deleted record's PrintData is
                    ' logged under the "ListDeleted" source.
                    Dim _GoodResponse As Boolean = True

                    For Each _tempListDeleted As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB,
                                               _tempListDeleted.ListID,
                                               _GoodResponse)

                        If _GoodResponse Then
                            glog.LogEntry(gInfo,
                                          _tempListDeleted.PrintData,
                                          "ListDeleted",
                                          False)
                        End If
                    Next

                End If

                ' Separate from the deletion flag above. With both flags on, each reported record
                ' is first deleted from the table by ListID and then sent to the database through
                ' SendListDeletedRecordsToDatabase.
                If gSendDeletedRecordsToDatabase Then
                    For Each _tempListDeleted As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_tempListDeleted)
                    Next
                End If
            End If
        Catch ex As Exception

            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ShipMethod table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "HandlesDeletedListFromQB", _
                     ex.Message, _
                     "")
        End Try

    End Sub

    ''' <summary>
    ''' Pushes database-marked changes to QuickBooks. It builds shipMethodListToUpd from three
    ''' readers, then dispatches each entry by its Operation text. Per-record exceptions are caught
    ''' and the loop moves on, so one bad row does not stop the batch. True means the loop finished
    ''' without cancellation.
    ''' </summary>
    Public Function UpdateQB() As Boolean


        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. ShipMethod table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ShipMethod table.")
            gRecordSent = 0

            ' Numbers requests for the add headers. It goes up once per record of any operation,
            ' on success or exception, so an add gets its 1-based position in the list. Example:
            ' two refresh rows followed by one add give the add request ID 3.
            Dim _requestID As Integer = 1

            ' Both lists are replaced at the start, so they hold only this run's request/response
            ' pairs, each keyed by the record's ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            shipMethodListToUpd = New List(Of ShipMethod)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'generate the list of records to be updated
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' dataReaderObject is a shared field reused by all three queries. Each reader is
            ' closed after its loop and before the next query assigns it. A Nothing reader simply
            ' adds no rows for that operation.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempShipMethod As New ShipMethod
                    ' SetDataFromDB fills the record from the current reader row, including the
                    ' Operation and UserData values the dispatch loop reads.
                    _tempShipMethod.SetDataFromDB(dataReaderObject)

                    shipMethodListToUpd.Add(_tempShipMethod)
                Loop
                dataReaderObject.Close()
            End If

            'generate the record to be added
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempShipMethod As New ShipMethod
                    _tempShipMethod.SetDataFromDB(dataReaderObject)

                    shipMethodListToUpd.Add(_tempShipMethod)
                Loop
                dataReaderObject.Close()
            End If

            'generate the record to be removed
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim _tempShipMethod As New ShipMethod
                    _tempShipMethod.SetDataFromDB(dataReaderObject)

                    shipMethodListToUpd.Add(_tempShipMethod)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The progress totals come from the table-list entry for gCurrentTableNameDB, not from
            ' TableNameDB. DeleteRecords and AddRecords use these totals as the denominators of
            ' RecordEvent.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            For Each _tempShipMethod As ShipMethod In shipMethodListToUpd
                Try
                    ' Set before dispatch because the handlers read these globals instead of
                    ' parameters. RefreshRecords queries QuickBooks by gIDKEYUpdating, and both
                    ' the refresh and add paths copy gUserData onto the parsed record.
                    gIDKEYUpdating = _tempShipMethod.ListID
                    gUserData = _tempShipMethod.UserData
                    ' Operation is matched as exact lowercase text. A row whose Operation is
                    ' anything else is skipped silently but still uses up a request ID.
                    If _tempShipMethod.Operation = "delete" Then
                        DeleteRecords(_tempShipMethod)
                    End If

                    If _tempShipMethod.Operation = "add" Then
                        AddRecords(_tempShipMethod, _requestID)
                    End If

                    If _tempShipMethod.Operation = "refresh" Then
                        RefreshRecords(_tempShipMethod)
                    End If

                    _requestID += 1

                Catch ex As Exception

                    ' The increment is repeated here because Continue For skips the one in the Try
                    ' block. Without it, the next add would reuse this record's request ID.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, _
                             "UpdateQB", _
                             ex.Message, _
                             gIDKEYUpdating)


                    Continue For
                End Try


                ' Checked after each record. A cancel returns False before TraceUpdateSave, so no
                ' update trace is written for a cancelled run.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Saved once after the whole batch. By then gRequestXmlList and gResponseXmlList hold
            ' the pairs collected by the add and delete handlers.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ShipMethod table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "UpdateQB", _
                     ex.Message, _
                     "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Re-reads one record from QuickBooks by the ListID in gIDKEYUpdating and upserts it into the
    ''' database, replacing the local values with the QuickBooks copy.
    ''' </summary>
    Private Sub RefreshRecords(_tempShipMethod As ShipMethod)

        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The query and the attribute parse set gStatusSeverity, gResponse and gStatusMessage,
            ' and the success test below reads them.
            SendRequestToQB_ListID(TableNameQB, EnumTableName, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' Success means any severity other than "Error" with a non-empty response. A warning
            ' severity still counts as success and the record is written.
            If gStatusSeverity <> "Error" And gResponse <> "" Then


                shipMethodList = New List(Of ShipMethod)
                WalkShipMethodQueryRs(shipMethodList, gResponse)

                ' UserData is copied from the database row because the parser does not read a
                ' UserData element. Without this, the upsert would leave the column unset. If the
                ' response held no ShipMethodRet, First throws and the catch below records the
                ' error.
                shipMethodList.First.UserData = gUserData

                SendResponseToDatabase()

                ' gOperationResult must be set before SetOperationFieldListID, which is called
                ' with only the table name and ListID and does not receive the result text.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, shipMethodList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' For the not-found message a warning is logged first. The error log line and
                ' NewError entry below follow in every failure case.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ShipMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database ShipMethod Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, _
                            "Refreshing database: ", _
                            gStatusMessage, _
                            gIDKEYUpdating)

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "RefreshRecords", _
                     ex.Message, _
                     gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID. On success it may also remove the database row.
    ''' On failure it records the error and, depending on an option, marks the row's Operation field
    ''' as "Error".
    ''' </summary>
    Private Sub DeleteRecords(_tempShipMethod As ShipMethod)

        Try


            ' Trial mode returns before any request is built. No NewError entry is made, and the
            ' row's Operation field is not changed.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return
            End If


            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The delete request sets gStatusCode, gStatusMessage, gResponse and gResponseQBError,
            ' which the lines below read.
            DeleteListRecordFromQB(_tempShipMethod.ListID, TableNameQB)

            ' The request/response pair is recorded before the outcome is checked, so failed
            ' deletes are also kept for the update trace.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' gRecordDeleted is not reset in this class. Its starting value at each run is
                ' whatever the global held before UpdateQB started.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempShipMethod.ListID, gMyName, False)

                If gRefreshDatabase Then
                    ' With gRefreshDatabase on, the database row is removed so the table matches
                    ' QuickBooks. Otherwise the row stays and only a warning is logged.
                    DeleteListRecordFromDB(TableNameDB, _tempShipMethod.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempShipMethod.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else

                'the record couldn't be delete in QB. So, placing the record back into the delete form
                NewError(TableNameQB, _
                         "DeleteRecords", _
                         gStatusMessage, _
                         gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ShipMethod. Record: " & _tempShipMethod.ListID & ". " & gStatusMessage, gMyName, False)
                ' Marking the row is optional here. With the flag off, a failed delete leaves the
                ' database row as it was, with nothing showing the failure beyond the log and
                ' NewError.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "DeleteRecords", _
                     ex.Message, _
                     gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one database record to QuickBooks in four stages: local validation, XML build, send,
    ''' and handling of the reply. Each stage can end the record with an "Error" result. The request
    ''' ID comes from UpdateQB's counter so each add request in the batch carries its own ID.
    ''' </summary>
    Private Sub AddRecords(_tempShipMethod As ShipMethod, _requestID As Integer)


        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If


            'Qb Desktop validations before sending the XML
            Dim _ret As String = ""
            ' An empty string means the record passed the pre-send checks. Any other text is the
            ' error message and is stored as the response in the validation-failure branch.
            _ret = _tempShipMethod.CheckBeforeSend_AddRq

            If _ret = "" Then
                ' The header, the record body from BuildXml_AddRq and the footer are written into
                ' gXmlBuilder in that order. The footer must come last, before NewSendRequest
                ' sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result means the XML for this record could not be built
                ' (BuildXml_AddRq has logged and recorded the error). The record is marked as a
                ' failed add and no request is sent.
                _ret = _tempShipMethod.BuildXml_AddRq
                If _ret <> "" Then
                    'the record couldn't be added because some of the data is wrong
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, _ret))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                ' The reply is stored in the shared gResponse. GetAttributesFromAddRs then sets
                ' gResponseQBError, gStatusSeverity and gStatusMessage from it.
                gResponse = gXmlBuilder.NewSendRequest

                'Need to evaluate the response from the inserted record in QB. Just looking for the message id
                GetAttributesFromAddRs(TableNameQB)

                ' This preliminary result is overwritten by "Added" or "Error" in every branch
                ' below that writes the Operation field.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' gResponseQBError is appended to the stored response, so the trace for a rejected
                ' add holds both the reply and the error text.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gResponse & gResponseQBError))

                ' This counter goes up, and RecordEvent is raised, only on success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' The database row keyed by the local ListID is removed and replaced by
                        ' the record parsed from the add reply. The Operation field is then set
                        ' through the ListID from the reply, not the local one.
                        DeleteListRecordFromDB(TableNameDB, _tempShipMethod.ListID, False)
                        'Build the Response array which results will be used to populate the database
                        shipMethodList = New List(Of ShipMethod)
                        ' _AddRs True makes the parser look for the ShipMethodAddRs element
                        ' instead of ShipMethodQueryRs.
                        WalkShipMethodQueryRs(shipMethodList, gResponse, True)

                        shipMethodList.First.UserData = gUserData

                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, shipMethodList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without a database refresh, the row is marked "Added" only when
                        ' gSetOperationFieldToResult is on. Otherwise the row is left unchanged
                        ' even though QuickBooks accepted it.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                        End If
                    End If

                Else
                    'the record couldn't be added because some of the data is wrong
                    NewError(TableNameQB, _
                             "AddRecords", _
                             gStatusMessage, _
                             gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ShipMethod. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    ' This failure path writes "Error" to the Operation field whether or not
                    ' gSetOperationFieldToResult is set. The validation failure below checks that
                    ' flag first.
                    SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' The validation-failure branch. The validation message takes the place of a
                ' response in the trace list, and no request is sent to QuickBooks for this
                ' record.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempShipMethod.ListID, _ret))
                glog.LogEntry(gError, "ShipMethod table. ListID: " & _tempShipMethod.ListID & ". Error . " & _ret, gMyName, False)
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                End If
                NewError(TableNameQB, _
                         "AddRecords", _
                         _ret, _
                         gIDKEYUpdating)
                ' The status text reports a parse error because validation failed before any
                ' request was sent.
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            ' Exceptions from any stage, including First on an empty parsed list, end here. The
            ' error is logged and recorded, but the Operation field is not changed in this path.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "AddRecords", _
                     ex.Message, _
                     gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Routes shipMethodList to the writer for the configured database type. Each writer handles
    ''' its own row errors, so this catch only sees failures outside the per-row try blocks.
    ''' </summary>
    Private Sub SendResponseToDatabase()

        Try
            ' SQLServer and Azure both use the SQL Server path. Any other database type writes
            ' nothing.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ShipMethod Response to database. " & ex.Message, gMyName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Upserts every record in shipMethodList into an Access table through OleDb. For each record
    ''' it looks up the ListID, builds an UPDATE or INSERT from the non-empty fields, and executes
    ''' it. A failing row is logged and recorded and the loop continues with the next one.
    ''' </summary>
    Private Sub AccessPopulate()

        Dim sSQLString As String = ""
        Dim sSQLStringInsert As String = ""
        Dim sSQLStringInsert1 As String = ""
        Dim sSQLStringInsert2 As String = ""
        ' Held as Object because ExecuteScalar returns Object. The comparison with 0 below relies
        ' on late-bound conversion of the returned count.
        Dim iCount As Object = 0

        For Each oTempShipMethod As ShipMethod In shipMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counted before the write, so the progress numerator includes rows whose write
                ' later fails.
                gRecordSent += 1
                sSQLStringInsert = ""
                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs when UserData is supported, when no append mode is set, or when
                ' the table already had rows. These are the cases where a row with this ListID may
                ' already exist, as opposed to a table Populate just emptied or recreated.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sSQLString = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sSQLString, oConnAccess)
                    ' If() turns a Nothing ListID into an empty string, so the parameter always
                    ' has a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(oTempShipMethod.ListID, ""))
                    iCount = commandAccess.ExecuteScalar
                End If

                'if the record exist then push the update else push the insert
                If iCount > 0 Then
                    ' Each non-empty field adds one "column=@param" fragment. Only the first field
                    ' has no leading comma, and empty fields are left out so they do not overwrite
                    ' stored values with blanks.
                    sSQLStringInsert = "UPDATE shipmethod Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert = sSQLStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert = sSQLStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert = sSQLStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert = sSQLStringInsert & ",Name=@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert = sSQLStringInsert & ",IsActive=@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert = sSQLStringInsert & ",UserData=@UserData"
                        End If

                        ' Removes the stray comma left when TimeCreated is empty. Example: with
                        ' only Name and IsActive set, "UPDATE shipmethod Set
                        ' ,Name=@Name,IsActive=@IsActive" becomes "UPDATE shipmethod Set
                        ' Name=@Name,IsActive=@IsActive".
                        sSQLStringInsert = sSQLStringInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If oTempShipMethod.ListID <> "" Then
                            ' OleDb binds parameters by position and ignores their names. ListID
                            ' is added last so it lines up with the WHERE placeholder that ends
                            ' the text.
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            sSQLStringInsert = sSQLStringInsert & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsUpdated += 1
                Else
                    sSQLStringInsert1 = ""
                    sSQLStringInsert2 = ""
                    ' Builds matching column and placeholder lists in the same order as the
                    ' parameters, which positional OleDb binding requires. Example: ListID, Name
                    ' and IsActive give "INSERT INTO shipmethod ( ListID,Name,IsActive ) VALUES (
                    ' @ListID,@Name,@IsActive )".
                    sSQLStringInsert = "INSERT INTO shipmethod ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If oTempShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            sSQLStringInsert1 = sSQLStringInsert1 & "ListID"
                            sSQLStringInsert2 = sSQLStringInsert2 & "@ListID"
                        End If

                        If oTempShipMethod.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the stored text with the current culture.
                            ' Text it cannot parse throws FormatException, which the per-row catch
                            ' logs, and the row is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeCreated"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeModified"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",EditSequence"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",Name"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Other text throws, and the row is skipped by the catch below.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",IsActive"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",UserData"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@UserData"
                        End If

                        sSQLStringInsert = sSQLStringInsert & sSQLStringInsert1 & " ) VALUES ( " & sSQLStringInsert2 & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The log line includes the SQL text built so far, which shows which columns were
                ' involved when the statement failed.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & oTempShipMethod.ListID & ". " & sSQLStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, _
                         "Populating Access", _
                         ex.Message, _
                         "")
                Continue For
            End Try

        Next

    End Sub

    ''' <summary>
    ''' The same upsert as AccessPopulate over SqlClient, used for both SQL Server and Azure. The
    ''' existence check, the UPDATE and INSERT text and the per-row error handling match the Access
    ''' routine.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim sSQLString As String = ""
        Dim sSQLStringInsert As String = ""
        Dim sSQLStringInsert1 As String = ""
        Dim sSQLStringInsert2 As String = ""
        Dim iCount As Object = 0

        For Each oTempShipMethod As ShipMethod In shipMethodList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sSQLStringInsert = ""
                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sSQLString = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sSQLString, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(oTempShipMethod.ListID, ""))
                    ' ExecuteScalar returns the COUNT(*) value, and any value above zero selects
                    ' the UPDATE branch below.
                    iCount = commandSQL.ExecuteScalar
                End If

                'if the record exist then push the update else push the insert
                If iCount > 0 Then
                    sSQLStringInsert = "UPDATE shipmethod Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert = sSQLStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert = sSQLStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert = sSQLStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert = sSQLStringInsert & ",Name=@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert = sSQLStringInsert & ",IsActive=@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert = sSQLStringInsert & ",UserData=@UserData"
                        End If

                        ' Same comma cleanup as in the Access writer, needed whenever TimeCreated
                        ' is empty and a later field starts the SET list.
                        sSQLStringInsert = sSQLStringInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If oTempShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            ' SqlClient binds parameters by name, so the position of ListID in the
                            ' collection does not affect the WHERE clause.
                            sSQLStringInsert = sSQLStringInsert & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated += 1
                Else
                    sSQLStringInsert1 = ""
                    sSQLStringInsert2 = ""
                    sSQLStringInsert = "INSERT INTO shipmethod ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If oTempShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            sSQLStringInsert1 = sSQLStringInsert1 & "ListID"
                            sSQLStringInsert2 = sSQLStringInsert2 & "@ListID"
                        End If

                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeCreated"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeModified"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",EditSequence"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",Name"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",IsActive"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",UserData"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@UserData"
                        End If

                        ' Column and placeholder lists are built in step, so the Nth column always
                        ' pairs with the Nth placeholder in the VALUES list.
                        sSQLStringInsert = sSQLStringInsert & sSQLStringInsert1 & " ) VALUES ( " & sSQLStringInsert2 & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Each failed row is logged and recorded, then Continue For moves to the next
                ' record. One bad row does not stop the rest of the batch.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & oTempShipMethod.ListID & ". " & sSQLStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, _
                         "Populating Sql server db", _
                         ex.Message, _
                         "")
                Continue For
            End Try

        Next

    End Sub

    Private Sub MySQLServerPopulate()

        Dim sSQLString As String = ""
        Dim sSQLStringInsert As String = ""
        Dim sSQLStringInsert1 As String = ""
        Dim sSQLStringInsert2 As String = ""
        Dim iCount As Object = 0

        For Each oTempShipMethod As ShipMethod In shipMethodList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sSQLStringInsert = ""
                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The existence check again compares by ListID only, which makes ListID the
                    ' key that decides between update and insert.
                    sSQLString = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sSQLString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(oTempShipMethod.ListID, ""))
                    iCount = commandMySQL.ExecuteScalar
                End If

                'if the record exist then push the update else push the insert
                If iCount > 0 Then
                    sSQLStringInsert = "UPDATE shipmethod Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert = sSQLStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert = sSQLStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert = sSQLStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert = sSQLStringInsert & ",Name=@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert = sSQLStringInsert & ",IsActive=@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert = sSQLStringInsert & ",UserData=@UserData"
                        End If

                        ' Strips the leading comma when TimeCreated is missing, as in the other
                        ' writers.
                        sSQLStringInsert = sSQLStringInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If oTempShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            sSQLStringInsert = sSQLStringInsert & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated += 1
                Else
                    sSQLStringInsert1 = ""
                    sSQLStringInsert2 = ""
                    sSQLStringInsert = "INSERT INTO shipmethod ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If oTempShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oTempShipMethod.ListID)
                            sSQLStringInsert1 = sSQLStringInsert1 & "ListID"
                            sSQLStringInsert2 = sSQLStringInsert2 & "@ListID"
                        End If

                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeCreated"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeModified"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oTempShipMethod.EditSequence)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",EditSequence"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oTempShipMethod.Name)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",Name"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oTempShipMethod.IsActive))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",IsActive"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oTempShipMethod.UserData)
                            sSQLStringInsert1 = sSQLStringInsert1 & ",UserData"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",@UserData"
                        End If

                        ' Example: a record with every field set gives six columns and six
                        ' matching placeholders, ending " ) VALUES (
                        ' @ListID,@TimeCreated,@TimeModified,@EditSequence,@Name,@IsActive )",
                        ' with ",@UserData" added when UserData is present.
                        sSQLStringInsert = sSQLStringInsert & sSQLStringInsert1 & " ) VALUES ( " & sSQLStringInsert2 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & oTempShipMethod.ListID & ". " & sSQLStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, _
                         "Populating MySQL server db", _
                         ex.Message, _
                         "")
                Continue For
            End Try

        Next

    End Sub

    ''' <summary>
    ''' The Oracle form of the upsert. It uses ":name" placeholders in the SQL and parameter names
    ''' without the prefix. IsActive is bound as its text value, while the other three writers
    ''' convert it to Boolean first.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim sSQLString As String = ""
        Dim sSQLStringInsert As String = ""
        Dim sSQLStringInsert1 As String = ""
        Dim sSQLStringInsert2 As String = ""
        Dim iCount As Object = 0

        For Each oTempShipMethod As ShipMethod In shipMethodList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                sSQLStringInsert = ""
                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The colon placeholder is Oracle's bind syntax. The parameter below is named
                    ' without the colon.
                    sSQLString = "SELECT COUNT(*) FROM shipmethod WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sSQLString, oConnOracle)
                    ' With a single parameter, positional and named binding give the same result.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(oTempShipMethod.ListID, "")))
                    iCount = commandOracle.ExecuteScalar()
                End If

                'if the record exist then push the update else push the insert
                If iCount > 0 Then
                    sSQLStringInsert = "UPDATE shipmethod Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated)))
                            sSQLStringInsert = sSQLStringInsert & "TimeCreated=:TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified)))
                            sSQLStringInsert = sSQLStringInsert & ",TimeModified=:TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oTempShipMethod.EditSequence))
                            sSQLStringInsert = sSQLStringInsert & ",EditSequence=:EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", oTempShipMethod.Name))
                            sSQLStringInsert = sSQLStringInsert & ",Name=:Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", oTempShipMethod.IsActive))
                            sSQLStringInsert = sSQLStringInsert & ",IsActive=:IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", oTempShipMethod.UserData))
                            sSQLStringInsert = sSQLStringInsert & ",UserData=:UserData"
                        End If

                        ' Same comma cleanup as the other writers. With only EditSequence set,
                        ' ",EditSequence=:EditSequence" becomes "EditSequence=:EditSequence" after
                        ' "Set ".
                        sSQLStringInsert = sSQLStringInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If oTempShipMethod.ListID <> "" Then
                            ' An OracleCommand binds by position unless BindByName is set. ListID
                            ' is added after UserData so it matches the WHERE clause at the end of
                            ' the text.
                            .Parameters.Add(New OracleParameter("ListID", oTempShipMethod.ListID))
                            sSQLStringInsert = sSQLStringInsert & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated += 1
                Else
                    sSQLStringInsert1 = ""
                    sSQLStringInsert2 = ""
                    sSQLStringInsert = "INSERT INTO shipmethod ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If oTempShipMethod.ListID <> "" Then
                            ' Parameters are added in the same order as the placeholders are
                            ' written, which positional binding depends on for the INSERT.
                            .Parameters.Add(New OracleParameter("ListID", oTempShipMethod.ListID))
                            sSQLStringInsert1 = sSQLStringInsert1 & "ListID"
                            sSQLStringInsert2 = sSQLStringInsert2 & ":ListID"
                        End If


                        If oTempShipMethod.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oTempShipMethod.TimeCreated)))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeCreated"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:TimeCreated"
                        End If

                        If oTempShipMethod.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oTempShipMethod.TimeModified)))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",TimeModified"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:TimeModified"
                        End If

                        If oTempShipMethod.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oTempShipMethod.EditSequence))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",EditSequence"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:EditSequence"
                        End If

                        If oTempShipMethod.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", oTempShipMethod.Name))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",Name"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:Name"
                        End If

                        If oTempShipMethod.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", oTempShipMethod.IsActive))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",IsActive"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:IsActive"
                        End If

                        If oTempShipMethod.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", oTempShipMethod.UserData))
                            sSQLStringInsert1 = sSQLStringInsert1 & ",UserData"
                            sSQLStringInsert2 = sSQLStringInsert2 & ",:UserData"
                        End If

                        ' Example: ListID and Name only give "INSERT INTO shipmethod ( ListID,Name
                        ' ) VALUES ( :ListID,:Name )".
                        sSQLStringInsert = sSQLStringInsert & sSQLStringInsert1 & " ) VALUES ( " & sSQLStringInsert2 & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLStringInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Each failed row is logged and recorded, and the loop continues with the next
                ' record.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & oTempShipMethod.ListID & ". " & sSQLStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, _
                         "Populating Oracle  db", _
                         ex.Message, _
                         "")
                Continue For
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into ShipMethod objects appended to the list it is given. It takes
    ''' the reply from _Response when supplied and from gResponse otherwise. _AddRs selects the
    ''' add-reply element instead of the query-reply element.
    ''' </summary>
    Private Sub WalkShipMethodQueryRs(_ShipMethodList As List(Of ShipMethod), _
                                    Optional _Response As String = "", _
                                    Optional _AddRs As Boolean = False)

        Try

            Dim xmlDoc As New XmlDocument
            ' An empty _Response means "use the shared reply", so callers passing the global
            ' explicitly and callers passing nothing parse the same text.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim xNodeList As XmlNodeList
            Dim xNode As XmlNode

            If _AddRs = True Then
                xNodeList = xmlDoc.GetElementsByTagName("ShipMethodAddRs")
            Else
                xNodeList = xmlDoc.GetElementsByTagName("ShipMethodQueryRs")
            End If

            ' Only the first matching reply element is kept, in gResponseNode. Convert.ToInt32 on
            ' gStatusCode throws for non-numeric text, which the catch below logs.
            If xNodeList.Count > 0 Then
                gResponseNode = xNodeList.Item(0)
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // makes the XPath search start at the document root. Every
                    ' ShipMethodRet in the document is collected, not only those under
                    ' gResponseNode.
                    Dim xNodes As XmlNodeList = gResponseNode.SelectNodes("//ShipMethodRet")
                    For i = 0 To xNodes.Count - 1
                        xNode = xNodes.Item(i)

                        'Handle the ShipMethodRet response
                        WalkShipMethodRet(xNode, _ShipMethodList)
                    Next i
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ShipMethod Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "WalkShipMethodQueryRs", _
                     ex.Message, _
                     "")
        End Try

    End Sub

    ''' <summary>
    ''' Copies the known child elements of one ShipMethodRet node into a new ShipMethod and appends
    ''' it to the list. Fields whose element is absent keep their default values, which the database
    ''' writers treat as "not set" when they are empty.
    ''' </summary>
    Private Sub WalkShipMethodRet(ShipMethodRet As XmlNode, _ShipMethodList As List(Of ShipMethod))

        Try
            ' A Nothing node adds nothing to the list and is not logged.
            If ShipMethodRet Is Nothing Then Return

            Dim oShipMethod As New ShipMethod

            With oShipMethod
                ' Each field is read only when its child element exists. UserData is never read
                ' from the reply, which is why callers copy gUserData onto the parsed record.
                If ShipMethodRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ShipMethodRet.SelectSingleNode("./ListID").InnerText
                ' Both timestamps go through DateTimeFromQBToDB. The writers later parse the
                ' result with Convert.ToDateTime, so the two formats must stay compatible.
                If ShipMethodRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ShipMethodRet.SelectSingleNode("./TimeCreated").InnerText)
                If ShipMethodRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ShipMethodRet.SelectSingleNode("./TimeModified").InnerText)
                If ShipMethodRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ShipMethodRet.SelectSingleNode("./EditSequence").InnerText
                If ShipMethodRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ShipMethodRet.SelectSingleNode("./Name").InnerText
                If ShipMethodRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ShipMethodRet.SelectSingleNode("./IsActive").InnerText

            End With
            ' The record is added only after every field was read without an exception. A failure
            ' on one node skips that node, and the parser continues with the next.
            _ShipMethodList.Add(oShipMethod)


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, _
                     "WalkShipMethodRet", _
                     ex.Message, _
                     "")
        End Try

    End Sub

End Class
