' Copies QuickBooks custom field definitions (DataExtDef records) into a database table on Access,
' SQL Server, Azure, MySQL or Oracle, sends pending database changes for them back to QuickBooks,
' and answers position lookups for custom fields. Populate and RefreshFromQB send a query, read
' the status through GetAttributes, and parse each DataExtDefRet node into dataExtDefList with
' WalkDataExtDefQueryRs. SendResponseToDatabase then hands that list to an engine-specific routine
' that clears the table and inserts one row per record. UpdateQB reads rows marked for change and
' sends each one to AddRecords, ModRecords or DeleteRecords by its Operation text. Almost all
' state is passed through globals such as gResponse, gStatusCode, gStatusMessage, gXmlBuilder and
' gCancel, so each step must run after the call that sets the globals it reads.
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client

Public Class DataExtDefs
    ''' <summary>
    ''' TableNameQB is the name used in the QuickBooks request and response helpers and in error
    ''' records; TableNameDB is the lower-case table name used for database operations.
    ''' </summary>
    Public Const TableNameQB As String = "DataExtDef"
    Public Const TableNameDB As String = "dataextdef"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CustomFieldDefinitions
    ''' <summary>
    ''' The three operation flags are all False and FullPopulate is True; the methods in this class
    ''' do not read any of them.
    ''' </summary>
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' A buffer shared by every method here: the parsers append to it, the populate routines insert
    ''' from it, UpdateQB reuses it for database rows, and the position lookups read whatever it
    ''' last held.
    ''' </summary>
    Public dataExtDefList As List(Of DataExtDef)

    Public Sub New()
        ' Starting with an empty list lets the position lookups run before any populate; they then
        ' return -1 or an empty string.
        dataExtDefList = New List(Of DataExtDef)
    End Sub

#Region "###### Common ItemLineRet Variables ######"
    ''' <summary>
    ''' StatusEvent carries progress text, RecordEvent carries (records done, records expected) for
    ''' a progress display, and CancelEvent is raised each time a method stops because gCancel was
    ''' set.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
#End Region

#Region "###### Populate ######"
    ''' <summary>
    ''' Does a full load: query QuickBooks, parse, then replace the database table. It returns False
    ''' only on cancel, an empty response, a failed connection or an exception; a QuickBooks status
    ''' other than "0" is logged as a warning and still returns True.
    ''' </summary>
    Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating DataExtDef Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating DataExtDef Table.")
            ' gRecordSent is the running counter the insert routines report through RecordEvent;
            ' it is reset here and again once the record total is known.
            gRecordSent = 0

            ' A new list ensures the parse below does not append to records left from an earlier
            ' run or lookup.
            dataExtDefList = New List(Of DataExtDef)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before and after the slow QuickBooks round trip, so a cancel
            ' during the query takes effect before any parsing or database work.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The request result lands in gResponse and the status fields, not in a return value;
            ' every check below reads those globals.
            SendRequestToQB(TableNameQB, Enumerations.qbTableName.CustomFieldDefinitions)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means no XML came back at all, so there is nothing for
            ' GetAttributes or the parser to read; the reason is taken from gStatusMessage.
            If gResponse = "" Then
                glog.LogEntry(gError, "DataExtDef: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' GetAttributes must run before the status test below, because the branches that
            ' follow depend on gStatusCode and gStatusMessage.
            GetAttributes(TableNameQB)

            ' Status code "0" is the only branch that writes to the database; every other code
            ' leaves the existing table untouched.
            If gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")

                ' With no arguments the parser reads gResponse and looks for DataExtDefQueryRs,
                ' filling dataExtDefList.
                WalkDataExtDefQueryRs()
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord becomes the denominator for RecordEvent, so with 12 parsed
                ' definitions the insert loop reports 1 of 12 up to 12 of 12.
                gtotalRecord = dataExtDefList.Count
                gRecordSent = 0

                'Create table. If Table Exist then Delete data
                If gAppendData = "del" And gCreateTablesFromScratch = True Then
                    ' The table is rebuilt only when append mode is "del" and tables are built
                    ' from scratch; in every other mode the existing rows are deleted, so the new
                    ' set fully replaces the old one in either case.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                Else
                    'Delete data
                    DeleteRecordFromDB(TableNameDB, True)
                End If
                'Open database connection
                If OpenDatabaseConnection() = False Then
                    ' The insert routines run their commands on the shared connection objects, so
                    ' a failed open stops the load here and signals cancel to listeners.
                    glog.LogEntry(gError, "Error Populating DataExtDef Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Whichever engine routine this reaches clears the table again before inserting,
                ' so the table ends up holding exactly the parsed list.
                SendResponseToDatabase()

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' The message is compared as an exact string. A company with no custom fields
                ' produces this message, so it is logged as a warning and treated as success
                ' rather than failure.
                glog.LogEntry(gWarning, "DataExtDef is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                ' Any other non-zero status is also reported as success with a warning, so callers
                ' cannot tell a skipped table from a loaded one by the return value.
                glog.LogEntry(gWarning, "Could not populate DataExtDef Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            ' Exceptions from any step are logged and also recorded with NewError under the
            ' QuickBooks table name, so they show up in the run's error list.
            glog.LogEntry(gError, "Error Populating DataExtDef  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating DataExtDef  Table. ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "###### Refresh from QuickBooks ######"
    ''' <summary>
    ''' Refreshes the table from QuickBooks and returns True only when records were fetched, parsed
    ''' and written; "nothing changed", cancel and every error all return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            'This Refresh works because DataExtDef is read only in Qbxml (QBXML WP6.0) 
            glog.LogEntry(gInfo, "Refreshing DataExtDef Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing DataExtDef Table.")
            gRecordSent = 0
            ' The list is cleared first so the parsed refresh results are the only rows the
            ' database routines insert.
            dataExtDefList = New List(Of DataExtDef)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The record count comes back in gRetCount; "0" skips the query entirely and drops to
            ' the status-message checks at the end.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.CustomFieldDefinitions)
            If gRetCount = "0" Then
                'no more records to refresh.
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The refresh variant of the request is used, so the records that come back may
                ' differ from those of a full populate.
                SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CustomFieldDefinitions)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "DataExtDef: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' As in Populate, the status globals are only valid after GetAttributes has run on
                ' the response.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    TraceRefreshSave(TableNameQB)
                    ' Parsing into the newly created list replaces any earlier contents of
                    ' dataExtDefList.
                    WalkDataExtDefQueryRs()
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' No separate delete step is needed here because the engine routine clears the
                    ' whole table before inserting, so a refresh rewrites the full table with the
                    ' returned records.
                    SendResponseToDatabase()
                    Return True
                End If
            End If

            ' This message, like the one below, is matched exactly; it is logged as information,
            ' but the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "DataExtDef table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "DataExtDef table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                ' Reached for a status code other than "0" that matches neither message; the
                ' message text is appended to the log entry.
                glog.LogEntry(gError, "Error Refreshing DataExtDef table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' NewError records only a short context label, while the log entry keeps the full
            ' exception message.
            glog.LogEntry(gError, "Error Refreshing DataExtDef table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "###### CUD Operations ######"
    'Inserting, Updating and Deleting records from database to QuickBooks
    Private Function UpdateQB() As Boolean

        ' Sends database rows marked for change to QuickBooks. It reads them into dataExtDefList,
        ' then dispatches each by its Operation text; a failure on one record is logged and the
        ' loop moves on to the next.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. DataExtDef table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. DataExtDef table.")
            gRecordSent = 0
            ' Each record gets its own request ID starting at 1, which AddRecords and ModRecords
            ' pass into the XML header.
            Dim _requestID As Integer = 1
            ' The request and response lists collect one (key, xml) pair per record sent, so they
            ' are reset here for this run.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            dataExtDefList = New List(Of DataExtDef)
            'Get records from database 
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            'Read the table from the DB
            If dataReaderObject IsNot Nothing Then
                ' Each row is turned into a DataExtDef through SetDataFromDB; if the reader is
                ' Nothing the list stays empty and the loop below does nothing.
                Dim DataExtDef As DataExtDef
                While dataReaderObject.Read
                    DataExtDef = New DataExtDef
                    DataExtDef.SetDataFromDB(dataReaderObject)
                    dataExtDefList.Add(DataExtDef)
                End While
                ' The reader is closed before any QuickBooks calls, because the add and delete
                ' paths may write to the database again.
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Get record count 
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' The three expected counts come from the table entry found by gCurrentTableNameDB,
            ' and they serve as the totals that RecordEvent reports during adds and deletes.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            'Delete Record on QuickBooks
            For Each _dataExtDef As DataExtDef In dataExtDefList
                Try
                    'Deleting records from QuickBooks
                    If _dataExtDef.Operation = "delete" Then
                        ' Deletes go by DataExtName, and the request and response are logged under
                        ' DataExtID.
                        DeleteRecords(_dataExtDef)
                    End If

                    'Adding records to QuickBooks
                    If _dataExtDef.Operation = "add" Then
                        ' If AddRecords refreshes the database it reassigns dataExtDefList, but
                        ' this For Each keeps enumerating the list it started with, because the
                        ' collection expression is evaluated only once.
                        AddRecords(_dataExtDef, _requestID)
                    End If

                    'Update records to QuickBooks
                    If _dataExtDef.Operation = "update" Then
                        ModRecords(_dataExtDef, _requestID)
                    End If

                    ' Incrementing after the dispatch gives records 1, 2, 3 the request IDs 1, 2,
                    ' 3 whatever their operation.
                    _requestID += 1

                Catch ex As Exception
                    ' The increment is repeated here so that a record that throws still consumes
                    ' its ID and the records after it keep their numbering.
                    _requestID += 1
                    'Save Error
                    glog.LogEntry(gError, "Error Updating QuickBooks DataExtDef table. DataExtID:" & _dataExtDef.DataExtID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", "Error Updating QuickBooks DataExtDef table. DataExtID:" & _dataExtDef.DataExtID & ". " & ex.Message, "")
                    Continue For
                End Try
                ' Cancel is checked after each record, so records already sent stay sent and only
                ' the rest are skipped.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The trace is saved only when the loop finishes; a cancel returns before it runs.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks DataExtDef table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

#Region "###### PopulateMethods ######"
    ''' <summary>
    ''' Inserts every record in dataExtDefList into the Access table through OleDb, one command per
    ''' record, after clearing the table. A record that fails to insert is logged and skipped, and
    ''' the loop carries on.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _insertStmt As String = ""
        Dim _values As String = ""
        Dim _strfield As String = ""
        Dim _strValues As String = ""
        Dim _ID As Integer = 0

        'Delete data
        DeleteRecordFromDB(TableNameDB, True)

        ' Rows inserted before a cancel or a failure remain in the table, since there is no
        ' transaction around the loop.
        For Each _dataExtDef As DataExtDef In dataExtDefList
            Try
                ' Cancel is tested per record before any work, so Exit Sub leaves the earlier rows
                ' inserted and inserts nothing further.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Progress is counted before the insert runs, so RecordEvent reports attempted
                ' records, not successful ones; gRowsAdded below counts only the successes.
                gRecordSent += 1
                _insertStmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                _strfield = ""
                _strValues = ""
                _insertStmt = "INSERT INTO dataextdef ( "

                ' A new command is made per record because both the parameter set and the column
                ' list change with which fields are filled in.
                commandAccess = New OleDb.OleDbCommand
                'Insert columns
                _ID = _ID + 1
                With commandAccess
                    .Parameters.Clear()
                    ' _ID counts every record, so an empty DataExtID takes the record's 1-based
                    ' position in the list; the third record, if it has no ID, is stored with ID
                    ' "3".
                    If _dataExtDef.DataExtID = "" Then
                        _dataExtDef.DataExtID = CStr(_ID)
                    End If
                    If _dataExtDef.DataExtID <> "" Then
                        ' OleDb binds parameters by position and ignores their names, so each
                        ' AddWithValue must stay in the same order as its placeholder in
                        ' _strValues.
                        .Parameters.AddWithValue("@DataExtID", _dataExtDef.DataExtID)
                        _strfield = _strfield & "DataExtID"
                        _strValues = _strValues & "@DataExtID"
                    End If

                    ' Only non-empty fields become columns; each later column starts with a comma,
                    ' which works because DataExtID is always filled in and written first.
                    If _dataExtDef.OwnerID <> "" Then
                        .Parameters.AddWithValue("@OwnerID", _dataExtDef.OwnerID)
                        _strfield = _strfield & ",OwnerID"
                        _strValues = _strValues & ",@OwnerID"
                    End If

                    If _dataExtDef.DataExtName <> "" Then
                        .Parameters.AddWithValue("@DataExtName", _dataExtDef.DataExtName)
                        _strfield = _strfield & ",DataExtName"
                        _strValues = _strValues & ",@DataExtName"
                    End If

                    If _dataExtDef.DataExtType <> "" Then
                        .Parameters.AddWithValue("@DataExtType", _dataExtDef.DataExtType)
                        _strfield = _strfield & ",DataExtType"
                        _strValues = _strValues & ",@DataExtType"
                    End If

                    If _dataExtDef.AssignToObject <> "" Then
                        .Parameters.AddWithValue("@AssignToObject", _dataExtDef.AssignToObject)
                        _strfield = _strfield & ",AssignToObject"
                        _strValues = _strValues & ",@AssignToObject"
                    End If

                    If _dataExtDef.RemoveFromObject <> "" Then
                        .Parameters.AddWithValue("@RemoveFromObject", _dataExtDef.RemoveFromObject)
                        _strfield = _strfield & ",RemoveFromObject"
                        _strValues = _strValues & ",@RemoveFromObject"
                    End If

                    If _dataExtDef.DataExtListRequire <> "" Then
                        ' Convert.ToBoolean accepts "true" or "false" in any case; any other text
                        ' throws, and the catch below logs the record and skips it.
                        .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_dataExtDef.DataExtListRequire))
                        _strfield = _strfield & ",DataExtListRequire"
                        _strValues = _strValues & ",@DataExtListRequire"
                    End If

                    If _dataExtDef.DataExtTxnRequire <> "" Then
                        .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_dataExtDef.DataExtTxnRequire))
                        _strfield = _strfield & ",DataExtTxnRequire"
                        _strValues = _strValues & ",@DataExtTxnRequire"
                    End If

                    If _dataExtDef.DataExtFormatString <> "" Then
                        .Parameters.AddWithValue("@DataExtFormatString", _dataExtDef.DataExtFormatString)
                        _strfield = _strfield & ",DataExtFormatString"
                        _strValues = _strValues & ",@DataExtFormatString"
                    End If

                    ' A record with only an ID and a name yields "INSERT INTO dataextdef (
                    ' DataExtID,DataExtName ) VALUES ( @DataExtID,@DataExtName )", and columns
                    ' left out take their database defaults.
                    _insertStmt = _insertStmt & _strfield & " ) VALUES ( " & _strValues & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = _insertStmt
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
                ' gRowsAdded is a global running total, so it keeps adding across tables instead
                ' of resetting per table.
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                'Save error 
                glog.LogEntry(gError, "Error Populating Access db. DataExtID:" & _dataExtDef.DataExtID & ". " & _insertStmt & " " & ex.Message, gMyName, False)
                ' The log entry includes the SQL text that was built, which shows which optional
                ' columns the failing record produced.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same algorithm as the Access routine, using SqlClient; SendResponseToDatabase also sends
    ''' Azure here. SqlClient binds by parameter name, so the @ names must match the placeholders
    ''' exactly.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim _insertStmt As String = ""
        Dim _values As String = ""
        Dim _strfield As String = ""
        Dim _strValues As String = ""
        Dim _ID As Integer = 0

        'Delete data
        DeleteRecordFromDB(TableNameDB, True)

        For Each _dataExtDef As DataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertStmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                _strfield = ""
                _strValues = ""
                _insertStmt = "INSERT INTO dataextdef ( "

                commandSQL = New SqlClient.SqlCommand
                'Insert columns
                _ID = _ID + 1
                With commandSQL
                    .Parameters.Clear()
                    ' As in every engine routine, an empty DataExtID becomes the record's 1-based
                    ' position in the list.
                    If _dataExtDef.DataExtID = "" Then
                        _dataExtDef.DataExtID = CStr(_ID)
                    End If
                    If _dataExtDef.DataExtID <> "" Then
                        .Parameters.AddWithValue("@DataExtID", _dataExtDef.DataExtID)
                        _strfield = _strfield & "DataExtID"
                        _strValues = _strValues & "@DataExtID"
                    End If

                    If _dataExtDef.OwnerID <> "" Then
                        .Parameters.AddWithValue("@OwnerID", _dataExtDef.OwnerID)
                        _strfield = _strfield & ",OwnerID"
                        _strValues = _strValues & ",@OwnerID"
                    End If

                    If _dataExtDef.DataExtName <> "" Then
                        .Parameters.AddWithValue("@DataExtName", _dataExtDef.DataExtName)
                        _strfield = _strfield & ",DataExtName"
                        _strValues = _strValues & ",@DataExtName"
                    End If

                    If _dataExtDef.DataExtType <> "" Then
                        .Parameters.AddWithValue("@DataExtType", _dataExtDef.DataExtType)
                        _strfield = _strfield & ",DataExtType"
                        _strValues = _strValues & ",@DataExtType"
                    End If

                    If _dataExtDef.AssignToObject <> "" Then
                        .Parameters.AddWithValue("@AssignToObject", _dataExtDef.AssignToObject)
                        _strfield = _strfield & ",AssignToObject"
                        _strValues = _strValues & ",@AssignToObject"
                    End If

                    If _dataExtDef.RemoveFromObject <> "" Then
                        .Parameters.AddWithValue("@RemoveFromObject", _dataExtDef.RemoveFromObject)
                        _strfield = _strfield & ",RemoveFromObject"
                        _strValues = _strValues & ",@RemoveFromObject"
                    End If

                    If _dataExtDef.DataExtListRequire <> "" Then
                        ' The text flags are turned into Boolean values before binding; text that
                        ' is not a Boolean makes this record fail in the catch.
                        .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_dataExtDef.DataExtListRequire))
                        _strfield = _strfield & ",DataExtListRequire"
                        _strValues = _strValues & ",@DataExtListRequire"
                    End If

                    If _dataExtDef.DataExtTxnRequire <> "" Then
                        .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_dataExtDef.DataExtTxnRequire))
                        _strfield = _strfield & ",DataExtTxnRequire"
                        _strValues = _strValues & ",@DataExtTxnRequire"
                    End If

                    If _dataExtDef.DataExtFormatString <> "" Then
                        .Parameters.AddWithValue("@DataExtFormatString", _dataExtDef.DataExtFormatString)
                        _strfield = _strfield & ",DataExtFormatString"
                        _strValues = _strValues & ",@DataExtFormatString"
                    End If

                    ' The column list and the placeholder list grow side by side in the same
                    ' order, so they always have the same number of entries.
                    _insertStmt = _insertStmt & _strfield & " ) VALUES ( " & _strValues & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = _insertStmt
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                'Save error
                glog.LogEntry(gError, "Error Populating Sql server db. DataExtID:" & _dataExtDef.DataExtID & ". " & _insertStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same algorithm again, using the MySQL client with @-named parameters on the shared MySQL
    ''' connection.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim _insertStmt As String = ""
        Dim _values As String = ""
        Dim _strfield As String = ""
        Dim _strValues As String = ""
        Dim _ID As Integer = 0

        'Delete data
        DeleteRecordFromDB(TableNameDB, True)

        For Each _dataExtDef As DataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertStmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                _strfield = ""
                _strValues = ""
                _insertStmt = "INSERT INTO dataextdef ( "

                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                'Insert columns
                _ID = _ID + 1
                With commandMySQL
                    .Parameters.Clear()
                    ' ID substitution matches the other engines, so the same list gets the same
                    ' generated IDs on every database type.
                    If _dataExtDef.DataExtID = "" Then
                        _dataExtDef.DataExtID = CStr(_ID)
                    End If
                    If _dataExtDef.DataExtID <> "" Then
                        .Parameters.AddWithValue("@DataExtID", _dataExtDef.DataExtID)
                        _strfield = _strfield & "DataExtID"
                        _strValues = _strValues & "@DataExtID"
                    End If

                    If _dataExtDef.OwnerID <> "" Then
                        .Parameters.AddWithValue("@OwnerID", _dataExtDef.OwnerID)
                        _strfield = _strfield & ",OwnerID"
                        _strValues = _strValues & ",@OwnerID"
                    End If

                    If _dataExtDef.DataExtName <> "" Then
                        .Parameters.AddWithValue("@DataExtName", _dataExtDef.DataExtName)
                        _strfield = _strfield & ",DataExtName"
                        _strValues = _strValues & ",@DataExtName"
                    End If

                    If _dataExtDef.DataExtType <> "" Then
                        .Parameters.AddWithValue("@DataExtType", _dataExtDef.DataExtType)
                        _strfield = _strfield & ",DataExtType"
                        _strValues = _strValues & ",@DataExtType"
                    End If

                    If _dataExtDef.AssignToObject <> "" Then
                        .Parameters.AddWithValue("@AssignToObject", _dataExtDef.AssignToObject)
                        _strfield = _strfield & ",AssignToObject"
                        _strValues = _strValues & ",@AssignToObject"
                    End If

                    If _dataExtDef.RemoveFromObject <> "" Then
                        .Parameters.AddWithValue("@RemoveFromObject", _dataExtDef.RemoveFromObject)
                        _strfield = _strfield & ",RemoveFromObject"
                        _strValues = _strValues & ",@RemoveFromObject"
                    End If

                    If _dataExtDef.DataExtListRequire <> "" Then
                        ' Boolean conversion is the same here as for Access and SQL Server.
                        .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_dataExtDef.DataExtListRequire))
                        _strfield = _strfield & ",DataExtListRequire"
                        _strValues = _strValues & ",@DataExtListRequire"
                    End If

                    If _dataExtDef.DataExtTxnRequire <> "" Then
                        .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_dataExtDef.DataExtTxnRequire))
                        _strfield = _strfield & ",DataExtTxnRequire"
                        _strValues = _strValues & ",@DataExtTxnRequire"
                    End If

                    If _dataExtDef.DataExtFormatString <> "" Then
                        .Parameters.AddWithValue("@DataExtFormatString", _dataExtDef.DataExtFormatString)
                        _strfield = _strfield & ",DataExtFormatString"
                        _strValues = _strValues & ",@DataExtFormatString"
                    End If

                    ' Placeholder names are built from the same field names used as columns, so
                    ' each parameter name matches its placeholder.
                    _insertStmt = _insertStmt & _strfield & " ) VALUES ( " & _strValues & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = _insertStmt
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                'Save error
                glog.LogEntry(gError, "Error Populating MySQL db. DataExtID:" & _dataExtDef.DataExtID & ". " & _insertStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle version of the insert routine: placeholders use a colon prefix and parameters are
    ''' added as OracleParameter objects.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _insertStmt As String = ""
        Dim _values As String = ""
        Dim _strfield As String = ""
        Dim _strValues As String = ""
        Dim _ID As Integer = 0

        'Delete data
        DeleteRecordFromDB(TableNameDB, True)

        For Each _dataExtDef As DataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                _insertStmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                _strfield = ""
                _strValues = ""
                _insertStmt = "INSERT INTO dataextdef ( "

                commandOracle = New OracleCommand
                'Insert columns
                _ID = _ID + 1
                With commandOracle
                    .Parameters.Clear()
                    If _dataExtDef.DataExtID = "" Then
                        _dataExtDef.DataExtID = CStr(_ID)
                    End If
                    If _dataExtDef.DataExtID <> "" Then
                        ' Parameter names are given without the colon. OracleCommand binds by
                        ' position unless BindByName is set, so the Add order must match the
                        ' placeholder order.
                        .Parameters.Add(New OracleParameter("DataExtID", _dataExtDef.DataExtID))
                        _strfield = _strfield & "DataExtID"
                        _strValues = _strValues & ":DataExtID"
                    End If

                    If _dataExtDef.OwnerID <> "" Then
                        .Parameters.Add(New OracleParameter("OwnerID", _dataExtDef.OwnerID))
                        _strfield = _strfield & ",OwnerID"
                        _strValues = _strValues & ",:OwnerID"
                    End If

                    If _dataExtDef.DataExtName <> "" Then
                        .Parameters.Add(New OracleParameter("DataExtName", _dataExtDef.DataExtName))
                        _strfield = _strfield & ",DataExtName"
                        _strValues = _strValues & ",:DataExtName"
                    End If

                    If _dataExtDef.DataExtType <> "" Then
                        .Parameters.Add(New OracleParameter("DataExtType", _dataExtDef.DataExtType))
                        _strfield = _strfield & ",DataExtType"
                        _strValues = _strValues & ",:DataExtType"
                    End If

                    If _dataExtDef.AssignToObject <> "" Then
                        .Parameters.Add(New OracleParameter("AssignToObject", _dataExtDef.AssignToObject))
                        _strfield = _strfield & ",AssignToObject"
                        _strValues = _strValues & ",:AssignToObject"
                    End If

                    If _dataExtDef.RemoveFromObject <> "" Then
                        .Parameters.Add(New OracleParameter("RemoveFromObject", _dataExtDef.RemoveFromObject))
                        _strfield = _strfield & ",RemoveFromObject"
                        _strValues = _strValues & ",:RemoveFromObject"
                    End If

                    If _dataExtDef.DataExtListRequire <> "" Then
                        ' In this routine the two Require flags are bound as their original text,
                        ' not converted to Boolean as in the other engines, so the column receives
                        ' the string from QuickBooks.
                        .Parameters.Add(New OracleParameter("DataExtListRequire", _dataExtDef.DataExtListRequire))
                        _strfield = _strfield & ",DataExtListRequire"
                        _strValues = _strValues & ",:DataExtListRequire"
                    End If

                    If _dataExtDef.DataExtTxnRequire <> "" Then
                        .Parameters.Add(New OracleParameter("DataExtTxnRequire", _dataExtDef.DataExtTxnRequire))
                        _strfield = _strfield & ",DataExtTxnRequire"
                        _strValues = _strValues & ",:DataExtTxnRequire"
                    End If

                    If _dataExtDef.DataExtFormatString <> "" Then
                        .Parameters.Add(New OracleParameter("DataExtFormatString", _dataExtDef.DataExtFormatString))
                        _strfield = _strfield & ",DataExtFormatString"
                        _strValues = _strValues & ",:DataExtFormatString"
                    End If

                    ' The statement has the same shape as for the other engines, with ":"
                    ' placeholders in place of "@".
                    _insertStmt = _insertStmt & _strfield & " ) VALUES ( " & _strValues & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = _insertStmt
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                'Save error 
                glog.LogEntry(gError, "Error Populating Oracle  db. DataExtID:" & _dataExtDef.DataExtID & ". " & _insertStmt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                Continue For
            End Try
        Next
    End Sub


#End Region

#Region "###### AddRecords ######"
    ''' <summary>
    ''' Sends one add request for a record and, on success, either rewrites the database table from
    ''' the response or marks the source row with the result. Validation failures and QuickBooks
    ''' errors are recorded through NewError and are not thrown.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempDataExtDef As DataExtDef, _requestID As Integer)
        Try
            Dim _responseStr As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _responseStr = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record passes, or the error
            ' text otherwise; only an empty string lets the request be built.
            _responseStr = _tempDataExtDef.CheckBeforeSend_AddRq

            If _responseStr = "" Then
                ' Header, body and footer must be built in this order into the shared gXmlBuilder
                ' before NewSendRequest sends the assembled XML.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _tempDataExtDef.BuildXml_AddRq()
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()

                ' This reads the add response's status into gStatusSeverity and the related
                ' globals, which the test below depends on.
                GetAttributesFromAddRs(TableNameQB)

                ' Add requests are logged under DataExtName, because a new record may have no
                ' DataExtID yet.
                gRequestXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtName, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtName, gResponse & gResponseQBError))

                ' Success needs both a non-error severity and a non-empty response; an empty
                ' response with a non-error severity is neither counted nor reported as an error.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'Refresh record on the database 
                    If gRefreshDatabase = True Then
                        'Delete the record so it can be replaced with the update
                        DeleteDataExtDefRecordFromQB(_tempDataExtDef.DataExtName)
                        ' The add response is parsed into a fresh list using the DataExtDefAddRs
                        ' element; the populate routine it then reaches clears the dataextdef
                        ' table before inserting those parsed rows.
                        dataExtDefList = New List(Of DataExtDef)
                        WalkDataExtDefQueryRs(gResponse, True)
                        SendResponseToDatabase()
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' When the database is not refreshed, the source row can instead be tagged
                        ' "Added", looked up by the record's DataExtID.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempDataExtDef.DataExtID)
                        End If
                    End If

                Else
                    ' Only an error severity is recorded; gIDKEYUpdating ties the error to the row
                    ' being processed.
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: DataExtDef. " & gStatusMessage, gMyName, False)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If

            Else
                ' On a validation failure, the validation message is stored as the response for
                ' this record together with whatever request text the builder currently holds.
                gRequestXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtName, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtName, _responseStr))
                'record was not added because the input values were not according to schema.
                glog.LogEntry(gError, "DataExtDef table. DataExtName: " & _tempDataExtDef.DataExtName & ". Error . " & _responseStr, gMyName, False)
                NewError(TableNameQB, "AddRecords", _responseStr, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. DataExtDef table. DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "###### ModRecords ######"
    ''' <summary>
    ''' Sends one modify request for a record. The response is only stored in gResponseXmlList; it
    ''' is not parsed, counted or written back to the database.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempDataExtDef As DataExtDef, _requestID As Integer)

        Try
            'Update records to QuickBooks 
            Dim _responseStr As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _responseStr = ""
            Dim _errorString As String = ""

            ' An empty string from CheckBeforeSend_ModRq means the record is valid; any other text
            ' is treated as the error and no request is sent.
            _errorString = _tempDataExtDef.CheckBeforeSend_ModRq()
            If _errorString = "" Then
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                _tempDataExtDef.BuildXml_ModRq()
                BuildXmlTableFooterModRq(TableNameQB)
                ' The response goes into a local string rather than gResponse, so the status
                ' globals read by other steps keep their earlier values.
                _responseStr = gXmlBuilder.NewSendRequest()
                gRequestXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, _responseStr))
            Else
                ' Modify entries are logged under DataExtID, unlike adds, which use DataExtName.
                gRequestXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, _errorString))
                'record was not modified because the input values were not according to schema.
                glog.LogEntry(gError, "DataExtDef table. DataExtID: " & _tempDataExtDef.DataExtID & ". Error . " & _errorString, gMyName, False)
                NewError(TableNameQB, "ModRecords", _errorString, gIDKEYUpdating)
            End If
        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. DataExtDef table. DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "###### DeleteRecord ######"
    ''' <summary>
    ''' Deletes one definition in QuickBooks by name and, if that succeeds and refresh is on,
    ''' deletes the matching database row by ID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempDataExtDef As DataExtDef)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' The outcome is read afterwards from gStatusCode, gResponse and gResponseQBError,
            ' which this call leaves behind.
            DeleteDataExtDefRecordFromQB(_tempDataExtDef.DataExtName)

            ' gResponseQBError is appended to the response so the logged text also carries any
            ' QuickBooks error detail.
            gRequestXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempDataExtDef.DataExtID, gResponse & gResponseQBError))

            'SAVE COUNTS FOR ROLLBACK SCRIPT 
            If gStatusCode = "0" Then
                ' Status "0" is the only success; the counter feeds RecordEvent against the
                ' expected delete count read in UpdateQB.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempDataExtDef.DataExtID, gMyName, False)

                If gRefreshDatabase = True Then
                    ' Only this one row is removed, by DataExtID, rather than rewriting the table
                    ' as the add path does.
                    DeleteDataExtDefRecordFromDB(TableNameDB, _tempDataExtDef.DataExtID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempDataExtDef.DataExtID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without refresh the database row stays as it is after QuickBooks has deleted
                    ' the record, and this is logged as a warning.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If

            Else
                ' The failing status message is recorded against gIDKEYUpdating so the error can
                ' be traced to its source row.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: DataExtDef. Record: " & _tempDataExtDef.DataExtID & ". " & gStatusMessage, gMyName, False)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, "Error deleting record from QuickBooks. DataExtDef table. DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "###### SendResponseToDatabase ######"
    ''' <summary>
    ''' Sends dataExtDefList to the routine for the configured database type; each routine clears
    ''' the table first. A type not listed matches no case and writes nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            'Populating  the Qb Item Data table 
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                ' Azure uses the SQL Server routine, which works on the same shared SQL Server
                ' connection and command objects.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
            Exit Sub

        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, "Error Sending DataExtDef Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub
#End Region

#Region "###### Parse Response Xml ######"
    ''' <summary>
    ''' Parses a response into dataExtDefList, appending one record per DataExtDefRet. It reads
    ''' gResponse unless an explicit response is given, and the two flags pick the add or modify
    ''' response element instead of the query one.
    ''' </summary>
    Private Sub WalkDataExtDefQueryRs(Optional _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            Dim doc As New Xml.XmlDocument
            ' A non-empty _Response takes priority, which lets AddRecords parse its add response
            ' without overwriting gResponse.
            If Not _Response = "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If
            Dim NodeList As Xml.XmlNodeList

            ' If both flags are True, _AddRs wins because it is tested first.
            If _AddRs Then
                NodeList = doc.GetElementsByTagName("DataExtDefAddRs")
            ElseIf _ModRs Then
                NodeList = doc.GetElementsByTagName("DataExtDefModRs")
            Else
                NodeList = doc.GetElementsByTagName("DataExtDefQueryRs")
            End If

            ' With no matching response element nothing is parsed and the list stays as it was.
            If NodeList.Count > 0 Then
                ' The first response element is stored in the global gResponseNode, so other code
                ' that reads it sees this response.
                gResponseNode = NodeList.Item(0)
                'define the start of the loops
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative gStatusCode stops parsing; a non-numeric status makes
                    ' Convert.ToInt32 throw, which the catch below logs.
                    Exit Sub
                End If
                ' An XPath starting with "//" searches from the document root, so this finds every
                ' DataExtDefRet in the whole document, not only those under gResponseNode.
                Dim dataExtDefRetNodes As Xml.XmlNodeList = gResponseNode.SelectNodes("//DataExtDefRet")
                Dim i As Integer
                ' Records are added in document order, and the position lookups below depend on
                ' that order.
                For i = 0 To dataExtDefRetNodes.Count - 1
                    Dim DataExtDefReturn As Xml.XmlNode = dataExtDefRetNodes.Item(i)
                    WalkDataExtDefRet(DataExtDefReturn)
                Next
            End If
        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, "Error Parsing DataExtDef Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkDataExtDefQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one DataExtDef from a DataExtDefRet node and appends it to dataExtDefList; child
    ''' elements that are missing leave their fields untouched.
    ''' </summary>
    Private Sub WalkDataExtDefRet(ByVal DataExtDefRet As Xml.XmlNode)
        Try
            If DataExtDefRet Is Nothing Then
                Exit Sub
            End If
            ' A failure while reading fields happens before the Add below, so a bad node is logged
            ' and left out of the list.
            Dim rec As New DataExtDef()

            With rec

                ' Each field is read only when its child element exists, so absent elements keep
                ' the values DataExtDef starts with.
                If Not (DataExtDefRet.SelectSingleNode("./DataExtID") Is Nothing) Then
                    .DataExtID = DataExtDefRet.SelectSingleNode("./DataExtID").InnerText
                End If
                If Not (DataExtDefRet.SelectSingleNode("./OwnerID") Is Nothing) Then
                    .OwnerID = DataExtDefRet.SelectSingleNode("./OwnerID").InnerText
                End If
                If Not (DataExtDefRet.SelectSingleNode("./DataExtName") Is Nothing) Then
                    .DataExtName = DataExtDefRet.SelectSingleNode("./DataExtName").InnerText
                End If
                If Not (DataExtDefRet.SelectSingleNode("./DataExtType") Is Nothing) Then
                    .DataExtType = DataExtDefRet.SelectSingleNode("./DataExtType").InnerText
                End If
                ' AssignToObject can repeat, so all occurrences are joined with a trailing colon
                ' after each; two nodes holding "Customer" and "Vendor" give "Customer:Vendor:".
                Dim assignToObjectList As XmlNodeList = DataExtDefRet.SelectNodes("./AssignToObject")
                Dim assignIndex As Integer = 0
                For assignIndex = 0 To assignToObjectList.Count - 1
                    .AssignToObject &= assignToObjectList.Item(assignIndex).InnerText & ":"
                Next
                If Not (DataExtDefRet.SelectSingleNode("./DataExtListRequire") Is Nothing) Then
                    .DataExtListRequire = DataExtDefRet.SelectSingleNode("./DataExtListRequire").InnerText
                End If
                If Not (DataExtDefRet.SelectSingleNode("./DataExtTxnRequire") Is Nothing) Then
                    .DataExtTxnRequire = DataExtDefRet.SelectSingleNode("./DataExtTxnRequire").InnerText
                End If
                If Not (DataExtDefRet.SelectSingleNode("./DataExtFormatString") Is Nothing) Then
                    .DataExtFormatString = DataExtDefRet.SelectSingleNode("./DataExtFormatString").InnerText
                End If
            End With
            ' The list keeps every parsed record, duplicates included, because no name or ID check
            ' is made before adding.
            dataExtDefList.Add(rec)
        Catch ex As Exception
            'Save Error
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkDataExtDefRet", ex.Message, "")
        End Try

    End Sub
#End Region

#Region " QB Custom Fields "
    ''' <summary>
    ''' Returns the 1-based position of a named custom field among the definitions assigned to a
    ''' table, or -1 if it is not found. The position counts only the definitions that qualify for
    ''' that table, in list order, so the list must have been filled before calling.
    ''' </summary>
    Public Function GetCustomFieldPosition(_CustomFieldName As String, _TableNameQB As String) As Long
        Try
            'Find Position number
            Dim _position As Long = 1
            For Each _rec As DataExtDef In dataExtDefList
                ' Definitions whose AssignToObject contains "Item" as a substring are skipped for
                ' every table except "Item", even if they also name the requested table.
                If _TableNameQB <> "Item" And _rec.AssignToObject.Contains("Item") Then Continue For
                ' The match is a substring test on the joined, colon-separated text. With A
                ' "Customer:", B "Item:Customer:" and C "Customer:Vendor:", a lookup for Customer
                ' skips B, so A is position 1 and C is position 2.
                If _rec.AssignToObject.Contains(_TableNameQB) Then
                    If _rec.DataExtName = _CustomFieldName Then
                        ' Names are compared with case, and the first match wins if two qualifying
                        ' definitions share a name.
                        Return _position
                    End If
                    _position += 1
                End If
            Next
            ' -1 means no qualifying definition has this name, and it covers an empty list as
            ' well.
            Return -1
        Catch ex As Exception
            glog.LogEntry(gError, "GetCustomFieldPosition" & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetCustomFieldPosition", ex.Message, "")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The reverse of GetCustomFieldPosition: it walks the same filter in the same order and
    ''' returns the name at the given 1-based position, or an empty string.
    ''' </summary>
    Public Function GetCustomFieldNameByPosition(_CustomFieldPosition As Long, _TableNameQB As String) As String
        Try
            'Find Position number
            Dim _position As Long = 1
            For Each _rec As DataExtDef In dataExtDefList
                If _TableNameQB <> "Item" And _rec.AssignToObject.Contains("Item") Then Continue For
                If _rec.AssignToObject.Contains(_TableNameQB) Then
                    ' Because the same skipping and counting rules are used, a position returned
                    ' by GetCustomFieldPosition maps back to the same name as long as the list has
                    ' not changed.
                    If _position = _CustomFieldPosition Then
                        Return _rec.DataExtName
                    End If
                    _position += 1
                End If
            Next
            ' An empty string is returned for a position of zero, a negative position, or a
            ' position past the last qualifying definition.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, "GetCustomFieldNameByPosition" & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetCustomFieldNameByPosition", ex.Message, "")
            Return ""
        End Try
    End Function

#End Region

End Class
