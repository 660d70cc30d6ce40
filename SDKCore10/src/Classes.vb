' Copies QuickBooks class records between QuickBooks and a database in both directions. Populate
' and RefreshFromQB send a query, parse the ClassQueryRs reply into qbclassList with
' WalkClassQueryRs, then call SendResponseToDatabase, whose per-database writer updates rows
' matched by ListID and inserts the rest. UpdateQB works the other way: it reads rows marked for
' refresh, update or add and passes each one to RefreshRecords, ModRecords or AddRecords. Results
' travel through globals such as gResponse, gStatusCode and gStatusMessage, so a GetAttributes
' call must follow each send before the status is read. Each stage polls gCancel and raises
' CancelEvent when it is set.
#Disable Warning IDE1006

''' <summary>
''' One instance handles the class table for one operation at a time. Every public method starts by
''' replacing qbclassList, and the database writers read that field rather than taking a list as a
''' parameter, so overlapping calls on one instance would overwrite each other's working list.
''' </summary>
Public Class Classes
    ''' <summary>
    ''' Working list shared by the methods. Query results are parsed into it and the database
    ''' writers send whatever it holds. Single-record paths replace it with a one-item list before
    ''' writing, so after UpdateQB it may hold only the last record written back rather than the
    ''' rows read from the database.
    ''' </summary>
    Public qbclassList As List(Of QBClass)
    ''' <summary>
    ''' StatusEvent carries progress text. RecordEvent carries a running count and its total, for
    ''' example 3 and 10 while the third of ten rows is written. CancelEvent is raised each time a
    ''' method sees gCancel set and stops early.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' TableNameQB names the QuickBooks list in requests, logs and error records, and TableNameDB
    ''' names the database table for the shared helpers. The SQL text in the writers below spells
    ''' out "class" itself, so renaming the table means changing both places.
    ''' </summary>
    Public Const TableNameQB As String = "Class"
    Public Const TableNameDB As String = "class"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Class
    ''' <summary>
    ''' Capability constants for this table: adding to and updating QuickBooks are allowed, deleting
    ''' is not, and full populate and refresh are supported. Being Const, they can be read from the
    ''' type without creating an instance.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True


    ''' <summary>
    ''' Starts with an empty list, so code that reads qbclassList before any query sees zero items
    ''' rather than Nothing.
    ''' </summary>
    Public Sub New()
        qbclassList = New List(Of QBClass)
    End Sub


    ''' <summary>
    ''' Fetches every class from QuickBooks without touching the database and returns the list. The
    ''' returned object is qbclassList itself, so a later call on this instance replaces the field
    ''' but leaves a list already handed out untouched. On cancel, an empty reply or an error, the
    ''' list comes back empty or holding whatever was parsed before the failure; Nothing is never
    ''' returned.
    ''' </summary>
    Public Function GetClassesNameFromQB() As List(Of QBClass)
        Try
            qbclassList = New List(Of QBClass)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' In a single-line If, every statement after Then joined by colons belongs to the If,
            ' so CancelEvent and the Return run only when gCancel is True.
            If gCancel = True Then RaiseEvent CancelEvent() : Return qbclassList
            RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Classes name...")

            If gCancel = True Then RaiseEvent CancelEvent() : Return qbclassList

            ' A new builder is created for each call and NewClear empties it. The ClassQueryRq
            ' aggregate is opened and closed with no child elements, so no filter narrows the
            ' result.
            gXmlBuilder = New XMLBLDR
            gXmlBuilder.NewClear()
            gXmlBuilder.OpenAggregateOnly("ClassQueryRq", "", "", "")
            gXmlBuilder.EndAggregate("ClassQueryRq")
            ' NewSendRequest sends the built XML and leaves the raw reply text in gResponse. An
            ' empty string is handled below as a failed send and logged with whatever
            ' gStatusMessage holds.
            gResponse = gXmlBuilder.NewSendRequest

            RaiseEvent StatusEvent("QuickBooks Queried: Classes name retrieved")

            If gCancel = True Then RaiseEvent CancelEvent() : Return qbclassList
            If gResponse = "" Then
                glog.LogEntry(gError, "Class: " & gStatusMessage, gMyName, False)
                Return qbclassList
            End If

            ' GetAttributes must run before gStatusCode and gStatusMessage are read, because the
            ' branches below test them straight away for this reply.
            GetAttributes(TableNameQB)

            ' Status "0" is the only code that leads to parsing. The no-match message is compared
            ' as an exact string and logged only as a warning, with the list returned empty; any
            ' other status is logged as an error.
            If gStatusCode = "0" Then
                WalkClassQueryRs(qbclassList)
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Class is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error GetClassesNameFromQB Class Table. " & gStatusMessage, gMyName, False)
            End If
        Catch ex As Exception
            ' The error is logged and recorded through NewError, and the method still falls
            ' through to return the list built so far.
            glog.LogEntry(gError, "Error GetClassesNameFromQB Class Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetClassesNameFromQB", ex.Message, "")
        End Try
        Return qbclassList
    End Function

    ''' <summary>

    '''     <title>Populate</title>
    '''     <description>
    '''         Populate Class data from the QuickBooks to a Database.
    '''     </description>
    '''     <param name=""></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''              Populate()
    '''         </code>
    '''     </example>

    ''' </summary>
    Public Function Populate() As Boolean
        ' Returns False only on cancel, an empty QuickBooks reply, a failed database connection or
        ' an exception. A zero record count, the no-match message or any other non-zero status is
        ' logged as a warning and still returns True.
        Try
            glog.LogEntry(gInfo, $"Populating Class Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Class Table.")

            ' gRecordSent is cleared here and again after parsing, so the RecordEvent counts
            ' raised by the database writer start from 1 for this table.
            gRecordSent = 0
            qbclassList = New List(Of QBClass)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then RaiseEvent CancelEvent() : Return False
            ' GetRecordCountFullPopulateTables leaves the count in gRetCount as text. When it is
            ' "0", the query and the writes are skipped and control drops to the status-message
            ' checks at the end.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.Class)
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then RaiseEvent CancelEvent() : Return False
                ' SendRequestToQB builds and sends the full-populate query for the class table and
                ' leaves the reply in gResponse for the checks and parsing below.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.Class)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then RaiseEvent CancelEvent() : Return False
                If gResponse = "" Then
                    glog.LogEntry(gError, "Class: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' TracePopulateSave runs before parsing, while gResponse still holds the raw
                    ' reply of this query.
                    TracePopulateSave(TableNameQB, "")
                    WalkClassQueryRs(qbclassList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then RaiseEvent CancelEvent() : Return False
                    ' gtotalRecord is the parsed row count and becomes the total in every
                    ' RecordEvent raised by the writer. For 25 parsed classes the writer reports 1
                    ' of 25 through 25 of 25.
                    gtotalRecord = qbclassList.Count
                    gRecordSent = 0

                    ' Prepares the table before writing. With gAppendData "del",
                    ' gCreateTablesFromScratch set and gTableHasRecords False, the table is
                    ' created through the database DLL. With "del", no from-scratch flag and
                    ' gTableHasRecords False, its rows are deleted instead. Any other combination
                    ' leaves the table as it is, and the writer updates or appends.
                    If gAppendData = "del" And gCreateTablesFromScratch And
                        gTableHasRecords = False Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType,
                                                 True,
                                                 True,
                                                 TableNameDB,
                                                 gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    Else
                        ' leave table as is and append data. nop
                    End If

                    ' The connection is opened only after the table step. If it fails, CancelEvent
                    ' is raised and the parsed list is not written.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Class Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Returns True once the writer has run, even if single rows failed, because
                    ' each writer catches and logs errors row by row.
                    SendResponseToDatabase()
                    Return True
                End If
            End If

            ' Reached when the record count was "0" or the query status was not "0". Both branches
            ' return True; only the log text differs, chosen by an exact match on the no-match
            ' message.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Class is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Class Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Class Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>

    '''     <title>RefreshFromQB</title>
    '''     <description>
    '''         Refresh Class data from QuickBooks to a Database.
    '''     </description>
    '''     <param name=""></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''              RefreshFromQB()
    '''         </code>
    '''     </example>

    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' Returns True only when the refresh query ends with status "0" and its records are passed
        ' to the writer. The two no-change messages, other errors, an empty reply, cancel and
        ' exceptions all return False. Unlike Populate, it neither prepares the table nor opens a
        ' database connection here.
        Try
            glog.LogEntry(gInfo, $"Refreshing Class Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Class Table.")
            gRecordSent = 0
            qbclassList = New List(Of QBClass)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then RaiseEvent CancelEvent() : Return False
            ' Deleted-list handling runs before the changed-records query. Its own status calls
            ' overwrite the shared status globals, but GetAttributes after the refresh query sets
            ' them again, so the checks below see only the refresh result.
            HandlesDeletedListFromQB()
            ' SendRequestToQB_RefreshOperation sends the refresh query for the class table and
            ' leaves its reply in gResponse.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.Class)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then RaiseEvent CancelEvent() : Return False
            If gResponse = "" Then
                glog.LogEntry(gError, "Class: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                ' TraceRefreshSave runs before parsing, in the same order Populate uses for
                ' TracePopulateSave.
                TraceRefreshSave(TableNameQB)
                WalkClassQueryRs(qbclassList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then RaiseEvent CancelEvent() : Return False
                ' gRecordSent is reset after the deleted-list step and the query, so the writer's
                ' RecordEvent counts run from 1 up to the parsed total.
                gtotalRecord = qbclassList.Count
                gRecordSent = 0
                SendResponseToDatabase()
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Class table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Class table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Class table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Class table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a ListDeleted query for classes, parses the reply, then loops over
    ''' gListDeletedRetList. Two independent settings decide what happens to each entry: deleting
    ''' its ListID from the class table, and sending the entry itself to the database. Both can run
    ''' in one call. Any exception is logged and recorded but not rethrown, so RefreshFromQB goes on
    ''' with its own query.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.Class)
            ' GetAttributesListDeleted sets the status globals for the ListDeleted reply; only
            ' status "0" leads to any database change.
            Call GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    ' FlagDelete is declared once, outside the loop, and is read after each
                    ' DeleteListRecordFromDB call; the entry's PrintData is logged only while it
                    ' is True.
                    Dim FlagDelete As Boolean = True
                    For Each ld In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, ld.ListID, FlagDelete)
                        If FlagDelete = True Then
                            glog.LogEntry(gInfo, ld.PrintData, "ListDeleted", False)
                        End If
                    Next ld
                End If
                ' This step does not depend on the deletion setting above: every entry from the
                ' ListDeleted reply is passed to SendListDeletedRecordsToDatabase.
                If gSendDeletedRecordsToDatabase = True Then
                    For Each ld In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(ld)
                    Next ld
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Class table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>

    '''     <title>UpdateQB</title>
    '''     <description>
    '''         Update Class data from a Database to the QuickBooks.
    '''         Add, Mod, Refresh and Delete Records to the QuickBooks.
    '''     </description>
    '''     <param name=""></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''            UpdateQB()
    '''         </code>
    '''     </example>

    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' Gathers every row marked for work, then sends each one to QuickBooks in turn. Returns
        ' False only on cancel before the loop or on an exception outside it. A failure on a
        ' single row is logged and recorded and the loop goes on, so True does not mean that every
        ' row succeeded.
        Try
            glog.LogEntry(gInfo, $"Updating to QuickBooks. Class table.", gMyName, False)
            RaiseEvent StatusEvent($"Updating to QuickBooks. Class table.")

            gRecordSent = 0
            ' count is the request ID handed to AddRecords and ModRecords. It starts at 1 and
            ' rises by one for every list entry, including refreshes, unknown operations and rows
            ' that threw. For a list of refresh, update, add, the update is sent with 2 and the
            ' add with 3.
            Dim count As Integer = 1
            ' The request and response lists pair each ListID with the XML sent and the reply or
            ' error text. They are reset here so they cover only this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            qbclassList = New List(Of QBClass)
            Dim tempQBClass As QBClass
            ' get Enumerations.UpdateOperationType.Refresh records that have checked RefreshCheck field and unchecked UpdateCheck field
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                While (dataReaderObject.Read)
                    tempQBClass = New QBClass
                    tempQBClass.SetDataFromDB(dataReaderObject)
                    qbclassList.Add(tempQBClass)
                End While
                dataReaderObject.Close()
            End If

            ' get all Enumerations.UpdateOperationType records that have checked UpdateCheck field.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                While (dataReaderObject.Read)
                    tempQBClass = New QBClass
                    tempQBClass.SetDataFromDB(dataReaderObject)
                    qbclassList.Add(tempQBClass)
                End While
                dataReaderObject.Close()
            End If

            ' get Enumerations.UpdateOperationType.Add records that have checked AddToQB field.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If (dataReaderObject IsNot Nothing) Then
                While (dataReaderObject.Read)
                    tempQBClass = New QBClass
                    tempQBClass.SetDataFromDB(dataReaderObject)
                    qbclassList.Add(tempQBClass)
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected insert, update and refresh totals come from the table entry for
            ' gCurrentTableNameDB, not TableNameDB. AddRecords and ModRecords send these as the
            ' total in RecordEvent.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            ' gIDKEYUpdating and gUserData are set before dispatch because RefreshRecords reads
            ' the ListID from gIDKEYUpdating, and all three paths copy gUserData onto any record
            ' they write back. The operation strings are matched exactly and in lower case; any
            ' other value sends nothing but still advances count.
            For Each _tempQBClass As QBClass In qbclassList
                Try
                    gIDKEYUpdating = _tempQBClass.ListID
                    gUserData = _tempQBClass.UserData
                    If _tempQBClass.Operation = "add" Then AddRecords(_tempQBClass, count)
                    If _tempQBClass.Operation = "update" Then ModRecords(_tempQBClass, count)
                    If _tempQBClass.Operation = "refresh" Then RefreshRecords(_tempQBClass)
                    count = count + 1

                Catch ex As Exception
                    ' The inner Try keeps one row's exception from ending the loop, and count
                    ' still advances here so later rows keep their request IDs.
                    count = count + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Class table. ListID:" & _tempQBClass.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                End Try
            Next

            ' TraceUpdateSave runs once, after every row has been handled.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Class table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>

    '''     <title>RefreshRecords</title>
    '''     <description>
    '''         Refresh selected data from a Database to the QuickBooks.
    '''     </description>
    '''     <param name="_tempQBClass"></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''            RefreshRecords(_tempQBClass)
    '''         </code>
    '''     </example>

    ''' </summary>
    Private Sub RefreshRecords(_tempQBClass As QBClass)
        ' Re-reads one class from QuickBooks by the ListID in gIDKEYUpdating, not by its
        ' parameter, and writes it over the database row. The parameter is used only in the
        ' exception log, so UpdateQB must set gIDKEYUpdating first.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
            SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Class, gIDKEYUpdating)
            GetAttributes(TableNameQB)

            ' A write happens for any severity other than "Error" with a non-empty reply. This
            ' test is looser than the status "0" check used by Populate.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                ' qbclassList is replaced with a one-item list because SendResponseToDatabase
                ' writes whatever that field holds. UpdateQB's For Each keeps enumerating the list
                ' it started with, since the loop took its reference before this assignment. If
                ' the reply holds no ClassRet, First throws and the catch below records the error.
                qbclassList = New List(Of QBClass)
                WalkClassQueryRs(qbclassList, gResponse)
                qbclassList.First.UserData = gUserData
                SendResponseToDatabase()
                ' gOperationResult is assigned before each SetOperationFieldListID call in this
                ' file; here it is "Refreshed", and the call uses the ListID from QuickBooks'
                ' reply.
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, qbclassList.First.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")

            Else
                ' The no-match message adds a warning entry, but the error entry and the NewError
                ' record below are written for every failure, including that one.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Class is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If

                glog.LogEntry(gError, "Error Refreshing database Class Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Class table. ListID:" & _tempQBClass.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>

    '''     <title>AddRecords</title>
    '''     <description>
    '''         Add new records from a Database to the QuickBooks.
    '''     </description>
    '''     <param name="_tempQBClass"></param>
    '''     <param name="_requestID"></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''            AddRecords(_tempQBClass, _requestID)
    '''         </code>
    '''     </example>

    ''' </summary>
    Private Sub AddRecords(_tempQBClass As QBClass, _requestID As Integer)
        ' Sends one add request for a database row and records the outcome. CheckBeforeSend_AddRq
        ' returns an empty string when the row may be sent, or else error text that jumps to the
        ' failure handling after the If block. The header carries _requestID, so each row in one
        ' UpdateQB run gets its own ID.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
            Dim _ErrorString As String = ""
            _ErrorString = _tempQBClass.CheckBeforeSend_AddRq()
            If _ErrorString = "" Then
                ' Header, body and footer go into the shared gXmlBuilder in that order, with
                ' BuildXml_AddRq filling in the record between them, so the footer must not be
                ' written before it returns.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty return from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the row here, before anything is sent, and marks it as a failed
                ' add.
                _ErrorString = _tempQBClass.BuildXml_AddRq
                If _ErrorString <> "" Then
                    ' The request text built so far is logged with the error, and the operation
                    ' field is set here whether or not gSetOperationFieldToResult is on.
                    gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, _ErrorString))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' Each add is its own round trip: NewSendRequest sends only this record, and
                ' gResponse is overwritten with its reply.
                gResponse = gXmlBuilder.NewSendRequest
                ' GetAttributesFromAddRs reads the ClassAddRs status into the globals.
                ' gOperationResult takes "Error" when gResponseQBError is set and the severity
                ' text otherwise; the success paths below may replace it with "Added".
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Request and reply are logged for every row that reached QuickBooks, whatever the
                ' outcome, keyed by the ListID read from the database.
                gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, gResponse))
                ' gRecordAdded counts the requests QuickBooks accepted, and is the count sent in
                ' RecordEvent.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded is not reset anywhere in this class, so the reported count
                    ' carries on from whatever value it held before this call.
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase set, the row keyed by the ListID read from the
                    ' database is deleted first. The ClassAddRs record is then parsed and written,
                    ' so the row ends up keyed by the ListID QuickBooks returned. WalkClassRet
                    ' never sets UserData, so gUserData is copied back before the write.
                    If gRefreshDatabase Then
                        DeleteListRecordFromDB(TableNameDB, _tempQBClass.ListID, False)
                        qbclassList = New List(Of QBClass)
                        WalkClassQueryRs(qbclassList, gResponse, True)
                        qbclassList.First.UserData = gUserData
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, qbclassList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without the refresh, the operation field is marked "Added" only when
                        ' gSetOperationFieldToResult is on; otherwise nothing is written to the
                        ' row.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)

                        End If
                    End If
                    Exit Sub
                Else
                    ' A reply with severity "Error" or no reply at all is recorded as a failure
                    ' and always marks the operation field. The validation failure below marks it
                    ' only when gSetOperationFieldToResult is on.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Class. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
            End If
            ' Reached only when CheckBeforeSend_AddRq returned an error, so nothing was sent. The
            ' error text is stored as the response for this ListID and recorded through NewError.
            gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, _ErrorString))
            glog.LogEntry(gError, "Class table. ListID: " & _tempQBClass.ListID & ". Error . " & _ErrorString, gMyName, False)
            If gSetOperationFieldToResult Then
                gOperationResult = "Error"
                SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
            End If
            NewError(TableNameQB, "AddRecords", _ErrorString, gIDKEYUpdating)
            RaiseEvent StatusEvent("Error parsing record from database...")
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Class table. ListID:" & _tempQBClass.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>

    '''     <title>ModRecords</title>
    '''     <description>
    '''         Mod selected data from a Database to the QuickBooks.
    '''     </description>
    '''     <param name="_tempQBClass"></param>
    '''     <param name="_requestID"></param>
    '''     <example>
    '''         Following is a example of calling this Class method.
    '''         <code>
    '''            ModRecords(_tempQBClass, _requestID)
    '''         </code>
    '''     </example>

    ''' </summary>
    Private Sub ModRecords(_tempQBClass As QBClass, _requestID As Integer)
        ' Sends one modify request for a database row. The flow follows AddRecords, with
        ' _xErrorString holding the validation result and _ErrorString the body-build result, plus
        ' a loop that can resend the request.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
            Dim _ErrorString As String = ""
            Dim _xErrorString As String = ""
            _xErrorString = _tempQBClass.CheckBeforeSend_ModRq()

            If _xErrorString = "" Then

                ' The request is rebuilt from the header on each pass. When GetAttributesFromModRs
                ' reports status code 3200, the EditSequence from the ClassModRs reply is copied
                ' onto the record and the loop sends again; any other code ends the loop. For
                ' example, a row sent with EditSequence 100 whose 3200 reply carries 105 is resent
                ' with 105.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    _ErrorString = _tempQBClass.BuildXml_ModRq
                    If _ErrorString <> "" Then
                        ' BuildXml_ModRq has logged and recorded the error; the row is marked as
                        ' a failed modify and nothing is sent.
                        gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, _ErrorString))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                        RaiseEvent StatusEvent("Error parsing record from database...")
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim moddedList As New List(Of QBClass)
                        WalkClassQueryRs(moddedList, gResponse, False, True)
                        ' moddedList is kept apart from qbclassList, so reading the new
                        ' EditSequence leaves the working list alone. If the reply holds no
                        ' ClassRet, First throws and the catch records the error.
                        _tempQBClass.EditSequence = moddedList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                ' The status of the last pass decides the outcome. Earlier passes that returned
                ' 3200 leave no entry in the request and response lists, which are appended only
                ' after the loop.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, gResponse))
                ' gRecordUpdated counts the requests QuickBooks accepted, and is the count sent
                ' in RecordEvent.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' gOperationResult is set to "Updated" before the branch, so both the refresh
                    ' path and the flagged path record "Updated". With neither, the value is set
                    ' but no field is written.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        ' Unlike AddRecords, no row is deleted first; the parsed ClassModRs record
                        ' is written under its ListID with gUserData copied back onto it.
                        qbclassList = New List(Of QBClass)
                        WalkClassQueryRs(qbclassList, gResponse, False, True)
                        qbclassList.First.UserData = gUserData
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, qbclassList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                        End If
                    End If
                    Exit Sub
                Else
                    ' As in AddRecords, a rejected or empty reply always marks the operation field
                    ' "Error".
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Class. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    Exit Sub
                End If
            End If
            ' Reached only when CheckBeforeSend_ModRq returned an error, so nothing was sent.
            ' _xErrorString is logged, stored as the response and recorded.
            gRequestXmlList.Add(Tuple.Create(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempQBClass.ListID, _xErrorString))
            glog.LogEntry(gError, "Class table. ListID: " & _tempQBClass.ListID & ". Error . " & _xErrorString, gMyName, False)
            If gSetOperationFieldToResult Then
                gOperationResult = "Error"
                SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
            End If
            NewError(TableNameQB, "ModRecords", _xErrorString, gIDKEYUpdating)
            RaiseEvent StatusEvent("Error parsing record from database...")
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Class table. ListID:" & _tempQBClass.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the writer for gDatabaseSchema.DbType. Azure uses the SQL Server writer, and a type
    ''' not listed writes nothing. Every writer walks qbclassList and reports progress from
    ''' gRecordSent and gtotalRecord.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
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
            glog.LogEntry(gError, "Error Sending Class Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each record in qbclassList to the Access table through oConnAccess, one parameterised
    ''' statement per row. A COUNT on ListID chooses between UPDATE and INSERT. Each row has its own
    ''' Try, so a failing row is logged with its SQL text and the rest are still written. Cancel
    ''' stops the loop at the next row and leaves the remaining rows unsent.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim strSQL As String = ""
        Dim strSQLValues As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLFieldsValues As String = ""
        Dim I As Object = 0

        For Each qbo In qbclassList
            Try
                If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent = gRecordSent + 1
                strSQLValues = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(strSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", qbo.ListID)
                    I = commandAccess.ExecuteScalar()
                End If

                ' A positive count means the ListID is already stored, so the row is updated in
                ' place; ListID itself appears only in the WHERE clause.
                If I > 0 Then
                    strSQLValues = "UPDATE class Set "
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' Fields with an empty value are left out of the statement, so an empty
                        ' value never clears a column; the row keeps its old value. The first
                        ' assignment has no leading comma and every later one starts with one, so
                        ' TimeCreated must stay first. When it is empty, the comma left in front is
                        ' removed before the WHERE.
                        If qbo.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse; the per-row catch
                            ' then logs the partly built SQL and the row is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLValues = strSQLValues & "TimeCreated=@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLValues = strSQLValues & ",TimeModified=@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLValues = strSQLValues & ",EditSequence=@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLValues = strSQLValues & ",Name=@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLValues = strSQLValues & ",FullName=@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" text, ignoring case
                            ' and surrounding white space, and throws on anything else, which
                            ' skips the row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLValues = strSQLValues & ",IsActive=@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLValues = strSQLValues & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLValues = strSQLValues & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            ' Integer.Parse throws on text that is not a whole number in range,
                            ' such as "2.0", and the row is then skipped.
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLValues = strSQLValues & ",Sublevel=@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLValues = strSQLValues & ",UserData=@UserData"
                        End If
                        strSQLValues = strSQLValues.Replace("UPDATE class Set ,", "UPDATE class Set ")

                        If qbo.ListID <> "" Then
                            ' OleDb binds parameters by position and ignores their names, so
                            ' @ListID must be added after every SET parameter to line up with the
                            ' WHERE placeholder at the end of the text.
                            .Parameters.AddWithValue("@ListID", qbo.ListID)
                            strSQLValues = strSQLValues & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded are global tallies that this class never resets,
                    ' so they keep accumulating over every call.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strSQLFields = ""
                    strSQLFieldsValues = ""
                    strSQLValues = "INSERT INTO class ( "
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID opens both the column list and the VALUES list with no leading
                        ' comma, and every later field starts with one, so ListID must stay first.
                        ' For a row with only ListID and Name filled, the text is INSERT INTO
                        ' class ( ListID,Name ) VALUES ( @ListID,@Name ).
                        If qbo.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbo.ListID)

                            strSQLFields = strSQLFields & "ListID"
                            strSQLFieldsValues = strSQLFieldsValues & "@ListID"
                        End If
                        If qbo.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLFields = strSQLFields & ",TimeCreated"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLFields = strSQLFields & ",TimeModified"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLFields = strSQLFields & ",EditSequence"
                            strSQLFieldsValues = strSQLFieldsValues & ",@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLFields = strSQLFields & ",Name"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLFields = strSQLFields & ",FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLFields = strSQLFields & ",IsActive"
                            strSQLFieldsValues = strSQLFieldsValues & ",@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLFields = strSQLFields & ",ParentRef_ListID"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLFields = strSQLFields & ",ParentRef_FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLFields = strSQLFields & ",Sublevel"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLFields = strSQLFields & ",UserData"
                            strSQLFieldsValues = strSQLFieldsValues & ",@UserData"
                        End If

                        ' Empty fields are left out of both lists, so on insert those columns get
                        ' whatever the table gives a column that is not named.
                        strSQLValues = strSQLValues & strSQLFields & " ) " &
                                "VALUES ( " & strSQLFieldsValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbo.ListID & ". " & strSQLValues & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same row-by-row UPDATE-or-INSERT logic as AccessPopulate, through SqlClient on oConnSQL,
    ''' which also serves Azure. SqlClient binds parameters by name, so the order of the Parameters
    ''' calls does not matter here, but the order of the text pieces still decides where the commas
    ''' go.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim strSQL As String = ""
        Dim strSQLValues As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLFieldsValues As String = ""
        Dim I As Object = 0

        For Each qbo In qbclassList
            Try
                If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent = gRecordSent + 1
                strSQLValues = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(strSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", qbo.ListID)
                    ' SQL Server returns COUNT(*) as an Integer, which the late-bound I > 0
                    ' compares directly.
                    I = commandSQL.ExecuteScalar()
                End If

                If I > 0 Then
                    strSQLValues = "UPDATE class Set "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If qbo.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLValues = strSQLValues & "TimeCreated=@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLValues = strSQLValues & ",TimeModified=@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLValues = strSQLValues & ",EditSequence=@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLValues = strSQLValues & ",Name=@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLValues = strSQLValues & ",FullName=@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLValues = strSQLValues & ",IsActive=@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLValues = strSQLValues & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLValues = strSQLValues & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLValues = strSQLValues & ",Sublevel=@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLValues = strSQLValues & ",UserData=@UserData"
                        End If
                        ' Worked example: a row with only ListID and Name "Sales" filled builds
                        ' "UPDATE class Set ,Name=@Name", and the Replace turns it into "UPDATE
                        ' class Set Name=@Name" before the WHERE is added.
                        strSQLValues = strSQLValues.Replace("UPDATE class Set ,", "UPDATE class Set ")

                        If qbo.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbo.ListID)
                            strSQLValues = strSQLValues & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strSQLFields = ""
                    strSQLFieldsValues = ""
                    strSQLValues = "INSERT INTO class ( "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If qbo.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbo.ListID)

                            strSQLFields = strSQLFields & "ListID"
                            strSQLFieldsValues = strSQLFieldsValues & "@ListID"
                        End If
                        If qbo.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLFields = strSQLFields & ",TimeCreated"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLFields = strSQLFields & ",TimeModified"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLFields = strSQLFields & ",EditSequence"
                            strSQLFieldsValues = strSQLFieldsValues & ",@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLFields = strSQLFields & ",Name"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLFields = strSQLFields & ",FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLFields = strSQLFields & ",IsActive"
                            strSQLFieldsValues = strSQLFieldsValues & ",@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLFields = strSQLFields & ",ParentRef_ListID"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLFields = strSQLFields & ",ParentRef_FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLFields = strSQLFields & ",Sublevel"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLFields = strSQLFields & ",UserData"
                            strSQLFieldsValues = strSQLFieldsValues & ",@UserData"
                        End If

                        strSQLValues = strSQLValues & strSQLFields & " ) " &
                                "VALUES ( " & strSQLFieldsValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & qbo.ListID & ". " & strSQLValues & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same logic again through MySqlClient on oConnMySQL, using @-prefixed named parameters.
    ''' COUNT(*) arrives as a 64-bit integer, which the late-bound I &gt; 0 handles.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim strSQL As String = ""
        Dim strSQLValues As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLFieldsValues As String = ""
        Dim I As Object = 0

        For Each qbo In qbclassList
            Try
                If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent = gRecordSent + 1
                strSQLValues = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(strSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", qbo.ListID)
                    I = commandMySQL.ExecuteScalar()
                End If

                If I > 0 Then
                    strSQLValues = "UPDATE class Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If qbo.TimeCreated <> "" Then
                            ' Convert.ToDateTime turns the text into a DateTime parameter, so the
                            ' column receives a date value rather than the stored text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLValues = strSQLValues & "TimeCreated=@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLValues = strSQLValues & ",TimeModified=@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLValues = strSQLValues & ",EditSequence=@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLValues = strSQLValues & ",Name=@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLValues = strSQLValues & ",FullName=@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLValues = strSQLValues & ",IsActive=@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLValues = strSQLValues & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLValues = strSQLValues & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLValues = strSQLValues & ",Sublevel=@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLValues = strSQLValues & ",UserData=@UserData"
                        End If
                        strSQLValues = strSQLValues.Replace("UPDATE class Set ,", "UPDATE class Set ")

                        If qbo.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbo.ListID)
                            strSQLValues = strSQLValues & " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strSQLFields = ""
                    strSQLFieldsValues = ""
                    strSQLValues = "INSERT INTO class ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If qbo.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbo.ListID)

                            strSQLFields = strSQLFields & "ListID"
                            strSQLFieldsValues = strSQLFieldsValues & "@ListID"
                        End If
                        If qbo.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbo.TimeCreated))
                            strSQLFields = strSQLFields & ",TimeCreated"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbo.TimeModified))
                            strSQLFields = strSQLFields & ",TimeModified"
                            strSQLFieldsValues = strSQLFieldsValues & ",@TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbo.EditSequence)
                            strSQLFields = strSQLFields & ",EditSequence"
                            strSQLFieldsValues = strSQLFieldsValues & ",@EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbo.Name)
                            strSQLFields = strSQLFields & ",Name"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", qbo.FullName)
                            strSQLFields = strSQLFields & ",FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbo.IsActive))
                            strSQLFields = strSQLFields & ",IsActive"
                            strSQLFieldsValues = strSQLFieldsValues & ",@IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", qbo.ParentRef_ListID)
                            strSQLFields = strSQLFields & ",ParentRef_ListID"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", qbo.ParentRef_FullName)
                            strSQLFields = strSQLFields & ",ParentRef_FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",@ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(qbo.Sublevel))
                            strSQLFields = strSQLFields & ",Sublevel"
                            strSQLFieldsValues = strSQLFieldsValues & ",@Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbo.UserData)
                            strSQLFields = strSQLFields & ",UserData"
                            strSQLFieldsValues = strSQLFieldsValues & ",@UserData"
                        End If

                        strSQLValues = strSQLValues & strSQLFields & " ) " &
                                "VALUES ( " & strSQLFieldsValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & qbo.ListID & ". " & strSQLValues & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle writer over ODP.NET on oConnOracle. Placeholders carry a colon prefix, parameters are
    ''' added as OracleParameter objects named without the colon, and COUNT(*) arrives as a Decimal
    ''' that is compared to 0 by late binding.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim strSQL As String = ""
        Dim strSQLValues As String = ""
        Dim strSQLFields As String = ""
        Dim strSQLFieldsValues As String = ""
        Dim I As Object = 0

        For Each qbo In qbclassList
            Try
                If gCancel = True Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent = gRecordSent + 1
                strSQLValues = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQL = "SELECT COUNT(*) FROM class WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(strSQL, oConnOracle)
                    ' The count command has a single parameter, so positional binding cannot put
                    ' it in the wrong place.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", qbo.ListID))
                    I = commandOracle.ExecuteScalar()
                End If

                If I > 0 Then
                    strSQLValues = "UPDATE class Set "
                    ' ODP.NET binds parameters by position unless BindByName is set. Each
                    ' Parameters.Add must therefore stay in the same order as its placeholder in
                    ' the SQL text, and ListID comes last for the WHERE clause.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        If qbo.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(qbo.TimeCreated)))
                            strSQLValues = strSQLValues & "TimeCreated=:TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(qbo.TimeModified)))
                            strSQLValues = strSQLValues & ",TimeModified=:TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", qbo.EditSequence))
                            strSQLValues = strSQLValues & ",EditSequence=:EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", qbo.Name))
                            strSQLValues = strSQLValues & ",Name=:Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", qbo.FullName))
                            strSQLValues = strSQLValues & ",FullName=:FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", qbo.IsActive))
                            strSQLValues = strSQLValues & ",IsActive=:IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", qbo.ParentRef_ListID))
                            strSQLValues = strSQLValues & ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", qbo.ParentRef_FullName))
                            strSQLValues = strSQLValues & ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", qbo.Sublevel))
                            strSQLValues = strSQLValues & ",Sublevel=:Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", qbo.UserData))
                            strSQLValues = strSQLValues & ",UserData=:UserData"
                        End If
                        ' The leading-comma cleanup matches the statement prefix, so the colon
                        ' placeholders do not affect it.
                        strSQLValues = strSQLValues.Replace("UPDATE class Set ,", "UPDATE class Set ")

                        If qbo.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", qbo.ListID))
                            strSQLValues = strSQLValues & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    strSQLFields = ""
                    strSQLFieldsValues = ""
                    strSQLValues = "INSERT INTO class ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' Positional binding applies to the INSERT too. Each Parameters.Add must
                        ' follow the order of its :name in the VALUES list, which the paired
                        ' appends inside each If keep in step.
                        If qbo.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", qbo.ListID))

                            strSQLFields = strSQLFields & "ListID"
                            strSQLFieldsValues = strSQLFieldsValues & ":ListID"
                        End If
                        If qbo.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(qbo.TimeCreated)))
                            strSQLFields = strSQLFields & ",TimeCreated"
                            strSQLFieldsValues = strSQLFieldsValues & ",:TimeCreated"
                        End If
                        If qbo.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(qbo.TimeModified)))
                            strSQLFields = strSQLFields & ",TimeModified"
                            strSQLFieldsValues = strSQLFieldsValues & ",:TimeModified"
                        End If
                        If qbo.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", qbo.EditSequence))
                            strSQLFields = strSQLFields & ",EditSequence"
                            strSQLFieldsValues = strSQLFieldsValues & ",:EditSequence"
                        End If
                        If qbo.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", qbo.Name))
                            strSQLFields = strSQLFields & ",Name"
                            strSQLFieldsValues = strSQLFieldsValues & ",:Name"
                        End If
                        If qbo.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", qbo.FullName))
                            strSQLFields = strSQLFields & ",FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",:FullName"
                        End If
                        If qbo.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", qbo.IsActive))
                            strSQLFields = strSQLFields & ",IsActive"
                            strSQLFieldsValues = strSQLFieldsValues & ",:IsActive"
                        End If
                        If qbo.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", qbo.ParentRef_ListID))
                            strSQLFields = strSQLFields & ",ParentRef_ListID"
                            strSQLFieldsValues = strSQLFieldsValues & ",:ParentRef_ListID"
                        End If
                        If qbo.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", qbo.ParentRef_FullName))
                            strSQLFields = strSQLFields & ",ParentRef_FullName"
                            strSQLFieldsValues = strSQLFieldsValues & ",:ParentRef_FullName"
                        End If
                        If qbo.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", qbo.Sublevel))
                            strSQLFields = strSQLFields & ",Sublevel"
                            strSQLFieldsValues = strSQLFieldsValues & ",:Sublevel"
                        End If
                        If qbo.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", qbo.UserData))
                            strSQLFields = strSQLFields & ",UserData"
                            strSQLFieldsValues = strSQLFieldsValues & ",:UserData"
                        End If

                        strSQLValues = strSQLValues & strSQLFields & " ) " &
                                "VALUES ( " & strSQLFieldsValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQLValues
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & qbo.ListID & ". " & strSQLValues & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a reply into ClassRet records and appends them to the list passed in. The list is not
    ''' cleared, and every caller passes a fresh one. Without _Response it reads gResponse. _AddRs
    ''' selects ClassAddRs and takes priority over _ModRs, which selects ClassModRs; with neither,
    ''' ClassQueryRs is used.
    ''' </summary>
    Private Sub WalkClassQueryRs(_qbclassList As List(Of QBClass), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            Dim XMLDoc As New Xml.XmlDocument
            ' With XmlResolver set to Nothing, XmlDocument does not fetch external resources, such
            ' as a DTD named in the reply.
            XMLDoc.XmlResolver = Nothing
            Dim NodeList As Xml.XmlNodeList

            If _Response = "" Then
                XMLDoc.LoadXml(gResponse)
            Else
                XMLDoc.LoadXml(_Response)
            End If

            If _AddRs = True Then
                NodeList = XMLDoc.GetElementsByTagName("ClassAddRs")
            Else
                If _ModRs = True Then
                    NodeList = XMLDoc.GetElementsByTagName("ClassModRs")
                Else
                    NodeList = XMLDoc.GetElementsByTagName("ClassQueryRs")
                End If
            End If

            ' Only the first matching response element is stored in gResponseNode. Parsing also
            ' needs gStatusCode to convert to a non-negative integer; a non-numeric code throws
            ' into the catch and the list is left unchanged.
            If NodeList.Count > 0 Then
                gResponseNode = NodeList.Item(0)
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The path starts with //, which XPath evaluates from the document root, so
                    ' every ClassRet in the loaded reply is collected, not only those under
                    ' gResponseNode.
                    Dim ClassRetList As Xml.XmlNodeList = gResponseNode.SelectNodes("//ClassRet")
                    For i As Integer = 0 To ClassRetList.Count - 1
                        Dim ClassRet As Xml.XmlNode = ClassRetList.Item(i)
                        ' WalkClassRet has its own Try, so a ClassRet that fails to parse is
                        ' skipped and the loop goes on to the next one.
                        WalkClassRet(ClassRet, _qbclassList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Class Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Turns one ClassRet node into a QBClass. Each property is set only when its child element
    ''' exists; otherwise it keeps the value a new QBClass starts with, and the database writers
    ''' leave out any field that is still empty.
    ''' </summary>
    Private Sub WalkClassRet(ClassRet As Xml.XmlNode, _qbclassList As List(Of QBClass))
        Try
            If ClassRet Is Nothing Then Exit Sub

            Dim _qbclass As New QBClass
            With _qbclass
                If ClassRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ClassRet.SelectSingleNode("./ListID").InnerText
                ' Time stamps pass through DateTimeFromQBToDB here, and the writers later give
                ' them to Convert.ToDateTime, so that helper must return text Convert.ToDateTime
                ' can parse.
                If ClassRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ClassRet.SelectSingleNode("./TimeCreated").InnerText)
                If ClassRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ClassRet.SelectSingleNode("./TimeModified").InnerText)
                If ClassRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ClassRet.SelectSingleNode("./EditSequence").InnerText
                If ClassRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ClassRet.SelectSingleNode("./Name").InnerText
                If .Name.Contains("!") Then .Name.Replace("!", "!")
                If ClassRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ClassRet.SelectSingleNode("./FullName").InnerText
                If ClassRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ClassRet.SelectSingleNode("./IsActive").InnerText

                If ClassRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    ' Both parent fields are read from inside ParentRef; when ParentRef is absent,
                    ' neither is set.
                    If ClassRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ClassRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If ClassRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ClassRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If

                ' Sublevel is kept as text here; the Access, SQL Server and MySQL writers parse it
                ' with Integer.Parse.
                If ClassRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ClassRet.SelectSingleNode("./Sublevel").InnerText
            End With
            ' The Add comes last, so a failure partway through leaves no half-filled record in the
            ' list.
            _qbclassList.Add(_qbclass)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try

    End Sub
End Class
