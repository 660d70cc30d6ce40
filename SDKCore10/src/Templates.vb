' Reads Template list records from QuickBooks, parses the XML reply into Template objects and
' writes them to whichever database type the shared schema names. Populate and RefreshFromQB send
' the request, then read the outcome back through shared module globals (gResponse, gStatusCode,
' gStatusMessage, gCancel and the record counters). After that, WalkTemplateQueryRs fills
' templateList through WalkTemplateRet. SendResponseToDatabase then hands the list to one writer
' per provider. Each writer can look a record up by ListID and issues a parameterised UPDATE or
' INSERT built only from the non-empty fields. Populate calls DeleteRecordFromDB and opens the
' connection before writing, while RefreshFromQB does neither; progress and cancellation reach
' callers through three events.
Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml

''' <summary>
''' Holds one fetch-and-store cycle for Template records. The only instance state is templateList;
''' everything else it reads or changes, such as the connections, commands, counters and status
''' values, lives in the imported module.
''' </summary>
Public Class Templates
    ''' <summary>
    ''' Replaced by an empty list at the start of each Populate and RefreshFromQB, filled by
    ''' WalkTemplateRet in document order, then read in that order by whichever writer runs. Its
    ''' Count becomes gtotalRecord, the total reported through RecordEvent.
    ''' </summary>
    Public templateList As List(Of Template)

    '*** TableName Constants ***
    Public Const TableNameQB As String = "Template"
    ''' <summary>
    ''' TableNameDB goes to CreateTable and DeleteRecordFromDB, and TableNameQB goes to the
    ''' QuickBooks request, attribute, trace and error helpers. The writers' SQL text spells the
    ''' table name out itself, so renaming the table means changing those strings as well as this
    ''' constant.
    ''' </summary>
    Public Const TableNameDB As String = "template"

    '*** Table Constants ***
    Public Const EnumTableName As qbTableName = qbTableName.Template

    '*** Allow Constants ***
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False

    '*** Populate Allows ***
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Starting with an empty list means a writer or a Count read before any fetch sees zero
    ''' records rather than Nothing.
    ''' </summary>
    Public Sub New()
        templateList = New List(Of Template)
    End Sub

#Region "Public User Events"

    ''' <summary>
    ''' Carries a human-readable stage message. It is raised at each phase change and once per
    ''' record while writing, so a listener receives many repeats of the same text.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Reports (records sent so far, total). Both come from shared counters that are reset just
    ''' before writing, so for three parsed templates a listener receives (1,3), (2,3) and then
    ''' (3,3).
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever gCancel is found set, and also by Populate when the database connection
    ''' cannot be opened. In both cases the running method stops at that point.
    ''' </summary>
    Public Event CancelEvent()

#End Region

#Region "Populate"

    ''' <summary>
    ''' Full load. It returns False on cancel, an empty response, status -1, a failed connection or
    ''' an exception. It returns True after the writers run, and also when QuickBooks answers with
    ''' any other non-zero status, in which case the database is not touched.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Template Table.", gMyName)
            RaiseEvent StatusEvent("Populating Template Table.")
            ' The sent counter is zeroed here and again just before writing, so a cancelled
            ' earlier run cannot carry its count into this one.
            gRecordSent = 0
            templateList = New List(Of Template) 'Refresh the list
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is polled only between stages here; once writing starts, the writer
            ' polls it again before every record.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The call returns nothing. The checks that follow read its outcome back from
            ' gResponse, and after GetAttributes from gStatusCode and gStatusMessage.
            SendRequestToQB(TableNameQB, qbTableName.Template)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response means nothing came back to parse. The status message is logged as
            ' an error and no later stage runs.
            If gResponse = "" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If
            ' The status code is only examined after GetAttributes has run with the QuickBooks
            ' table name, so these two steps must stay in this order.
            GetAttributes(TableNameQB)
            ' The status code is compared as text. "-1" is a hard failure, "0" means records are
            ' present, and any other value falls to the warning branch below.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")
                ' Parsing fills templateList. A parse error is logged inside WalkTemplateQueryRs
                ' and does not stop Populate, which then writes whatever records were collected
                ' before the failure.
                WalkTemplateQueryRs()
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The counters are set after parsing, so RecordEvent reports against the real list
                ' size. For example, 12 parsed templates give a total of 12 and a count starting
                ' again at 0.
                gtotalRecord = templateList.Count
                gRecordSent = 0
                ' The table is only recreated when the from-scratch flag is set; otherwise the
                ' existing table is kept.
                If gCreateTablesFromScratch = True Then gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True,
                                                                                 TableNameDB, gConnectionString)
                ' This runs before the connection check below, so it happens even when the later
                ' connection attempt fails.
                DeleteRecordFromDB(TableNameDB, True)
                ' Without an open connection the writers cannot run. The failure is logged as an
                ' error and CancelEvent is raised as well, so listeners see it as a stop.
                If OpenDatabaseConnection() = False Then
                    glog.LogEntry(gError, "Error Populating Template Table. NO database connection.", gMyName)
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Failures on individual records are caught and logged inside the writers, so
                ' Populate returns True even when some rows were not written.
                SendResponseToDatabase()
                Return True
            Else
                ' Only this exact message text is matched. In this branch no database work has
                ' happened, so the table keeps whatever rows it already had, and the result is
                ' still True.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Template is empty or not supported for your version of QuickBooks. " &
                                  gStatusMessage, gMyName)
                    Return True
                End If
                ' Any other non-zero status is logged only as a warning, and Populate still
                ' returns True.
                glog.LogEntry(gWarning, "Could not populate Template Table. " & gStatusMessage, gMyName)
                Return True
            End If
        Catch ex As Exception
            ' Exceptions from any stage land here and give False. Unlike RefreshFromQB, no
            ' NewError entry is recorded.
            glog.LogEntry(gError, "Error Populating Template  Table. " & ex.Message, gMyName)
            Return False
        End Try
    End Function

#End Region

#Region "Refresh From QB"

    ''' <summary>
    ''' Incremental load with the same stages as Populate, but it uses the refresh request and never
    ''' creates or clears the table. It also does not open the connection, so the writers use
    ''' whatever connection objects the module already holds. It returns True only when the writers
    ''' have run.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Template Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Template Table.")
            gRecordSent = 0
            templateList = New List(Of Template) 'Refresh the list
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' This is the refresh variant of the request. Its result is read back through the same
            ' globals as in Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Template)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                ' Only the records returned by the refresh request are parsed, so templateList
                ' holds just that subset, not the full table.
                WalkTemplateQueryRs()
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total comes from this refresh's list only. A refresh returning two changed
                ' templates reports (1,2) and then (2,2), regardless of how many rows the table
                ' holds.
                gtotalRecord = templateList.Count
                gRecordSent = 0
                ' Records are merged into the existing rows. Depending on the lookup flags, each
                ' writer updates the row whose ListID it finds and inserts the rest.
                SendResponseToDatabase()
                Return True
            Else
                ' A not-found answer here means no template changed since the last run. It is
                ' logged as information, yet the method still returns False, unlike the same case
                ' in Populate.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo,
                                  "Template table records haven't changed since the last populate or refresh ran to the database.",
                                  gMyName)
                    Return False
                End If
                ' A second spelling of the not-found message, with the table prefix, is matched
                ' exactly and logged as it stands.
                If gStatusMessage = "Template table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                End If
                ' Every other non-zero status is treated as an error here, whereas Populate logs
                ' it only as a warning.
                glog.LogEntry(gError, "Error Refreshing Template table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Template table. " & ex.Message, gMyName)
            ' Besides the log line, the failure is also recorded through NewError under the
            ' QuickBooks table name.
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Database Populate"

    Private Sub SendResponseToDatabase()
        Try
            ' The writer is chosen from the shared schema's DbType. A type with no Case of its own
            ' reaches Case Else, so nothing is written and no log entry is made.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                ' Azure shares the SQL Server path.
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
                Case Else
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Template Response to database. " & ex.Message, gMyName)
        End Try
    End Sub

    ''' <summary>
    ''' Access writer: for each record, a COUNT(*) on ListID decides between UPDATE and INSERT
    ''' when the flags allow the lookup.
    ''' </summary>
    Private Sub AccessPopulate()
        ' rowCount is an Object because ExecuteScalar returns Object. The later test rowCount > 0
        ' is a late-bound comparison, so it works with whatever numeric type the provider hands
        ' back.
        Dim sqlCmd As String = ""
        Dim sqlInsertValues As String = ""
        Dim sqlInsertFields As String = ""
        Dim sqlUpdateValues As String = ""
        Dim rowCount As Object = 0
        ' Each record runs inside its own Try, so a record that fails is logged and the loop
        ' continues with the next one.
        For Each qbTemplate In templateList
            Try
                ' Exit Sub leaves in the middle of the list. Records already written stay in the
                ' table and the remaining ones are not attempted.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The counter goes up before the write, so RecordEvent counts attempts, including
                ' records whose statement later fails.
                gRecordSent += 1
                sqlCmd = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The count query runs only when at least one of the three flags holds. The
                ' existing summary explains how its result selects UPDATE or INSERT.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    commandAccess = New OleDbCommand("SELECT COUNT(*) FROM template WHERE ListID = @ListID", oConnAccess)
                    ' If(…, "") replaces a Nothing ListID with an empty string, so the lookup
                    ' parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(qbTemplate.ListID, ""))
                    rowCount = commandAccess.ExecuteScalar()
                End If
                ' The count is compared late-bound. A count of 1 or more takes the UPDATE path,
                ' and 0 falls through to the INSERT path.
                If rowCount > 0 Then
                    sqlCmd = "UPDATE template Set "
                    ' A new command is built for each statement, so the Parameters.Clear that
                    ' follows starts from an already empty collection.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' In VB a Nothing string compares equal to "", so both unset and empty
                        ' fields are skipped. The UPDATE then leaves those columns as they are in
                        ' the table.
                        If qbTemplate.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. The record is
                            ' then caught, logged and not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                            ' The first SET column carries no leading comma, and each later one
                            ' adds its own. The Replace below relies on this pattern.
                            sqlCmd += "TimeCreated=@TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                            sqlCmd += ",TimeModified=@TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                            sqlCmd += ",EditSequence=@EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbTemplate.Name)
                            sqlCmd += ",Name=@Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws, and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                            sqlCmd += ",IsActive=@IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                            sqlCmd += ",TemplateType=@TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                            sqlCmd += ",UserData=@UserData"
                        End If
                        ' Removes the stray comma left when TimeCreated is empty. For example, a
                        ' record with only Name set builds "UPDATE template Set ,Name=@Name",
                        ' which becomes "UPDATE template Set Name=@Name" before the WHERE clause
                        ' is added.
                        sqlCmd = sqlCmd.Replace("UPDATE template Set ,", "UPDATE template Set ")
                        ' OleDb binds parameters by position rather than by name. ListID is
                        ' therefore added last, matching its placeholder, which is the last one in
                        ' the text.
                        If qbTemplate.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                            sqlCmd += " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    ' The number of affected rows is not inspected. gRowsUpdated counts each
                    ' UPDATE that ran without an exception.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                    ' Skips the INSERT code below. This writer uses Continue For where the other
                    ' three writers use an Else branch.
                    Continue For
                End If
                sqlInsertFields = ""
                sqlInsertValues = ""
                ' The column list and the placeholder list are built in step, then joined around
                ' VALUES at the end.
                sqlCmd = "INSERT INTO template ( "

                commandAccess = New OleDbCommand()
                With commandAccess
                    .Parameters.Clear()
                    ' ListID opens both lists without a comma. Every later field adds a comma to
                    ' both the column list and the placeholder list, so the two lists and the
                    ' positional parameters stay aligned.
                    If qbTemplate.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                        sqlInsertFields += "ListID"
                        sqlInsertValues += "@ListID"
                    End If
                    If qbTemplate.TimeCreated <> "" Then
                        .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                        sqlInsertFields += ",TimeCreated"
                        sqlInsertValues += ",@TimeCreated"
                    End If
                    If qbTemplate.TimeModified <> "" Then
                        .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                        sqlInsertFields += ",TimeModified"
                        sqlInsertValues += ",@TimeModified"
                    End If
                    If qbTemplate.EditSequence <> "" Then
                        .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                        sqlInsertFields += ",EditSequence"
                        sqlInsertValues += ",@EditSequence"
                    End If
                    If qbTemplate.Name <> "" Then
                        .Parameters.AddWithValue("@Name", qbTemplate.Name)
                        sqlInsertFields += ",Name"
                        sqlInsertValues += ",@Name"
                    End If
                    If qbTemplate.IsActive <> "" Then
                        .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                        sqlInsertFields += ",IsActive"
                        sqlInsertValues += ",@IsActive"
                    End If
                    If qbTemplate.TemplateType <> "" Then
                        .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                        sqlInsertFields += ",TemplateType"
                        sqlInsertValues += ",@TemplateType"
                    End If
                    If qbTemplate.UserData <> "" Then
                        .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                        sqlInsertFields += ",UserData"
                        sqlInsertValues += ",@UserData"
                    End If

                    ' For a record with ListID, Name and IsActive set, this yields "INSERT INTO
                    ' template ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                    sqlCmd = sqlCmd + sqlInsertFields + " ) VALUES ( " + sqlInsertValues + " )"

                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = sqlCmd
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
                ' gRowsAdded is only reached after ExecuteNonQuery returns, so inserts that fail
                ' are not counted.
                gRowsAdded += 1
            Catch e As Exception
                ' The log line includes the SQL built so far. That text is empty when the failure
                ' happened during the lookup, because sqlCmd is reset at the start of each record.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & qbTemplate.ListID & ". " & sqlCmd &
                              " " & e.Message, gMyName)
                ' Besides the log line, each failed record is also recorded through NewError, so
                ' one run can produce several entries.
                NewError(TableNameQB, "Populating Access", e.Message)
            End Try
        Next
    End Sub

    Private Sub SQLServerPopulate()
        ' Same flow as the Access writer, using SqlCommand on oConnSQL. It also serves Azure.
        ' SqlClient binds @ parameters by name, so the order in which they are added does not
        ' matter here.
        Dim sqlCmd As String = ""
        Dim sqlInsertFields As String = ""
        Dim sqlInsertValues As String = ""
        Dim sqlSelectCmd As String = ""
        Dim sqlUpdateValues As String = ""
        Dim rowCount As Object = 0
        For Each qbTemplate In templateList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                sqlCmd = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The same three-flag condition decides whether the existence check runs, as in
                ' the other writers.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlSelectCmd = "SELECT COUNT(*) FROM template WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(sqlSelectCmd, oConnSQL)
                    ' A Nothing ListID is sent as an empty string, so AddWithValue always receives
                    ' a value.
                    commandSQL.Parameters.AddWithValue("@ListID", If(qbTemplate.ListID, ""))
                    rowCount = commandSQL.ExecuteScalar()
                End If
                ' The count is compared late-bound. Any count above zero updates the existing row,
                ' and otherwise the record is inserted.
                If rowCount > 0 Then
                    sqlCmd = "UPDATE template Set "
                    commandSQL = New SqlCommand()

                    With commandSQL
                        .Parameters.Clear()
                        ' Empty or Nothing fields are left out, so the UPDATE never overwrites a
                        ' column with a blank value.
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                            sqlCmd += "TimeCreated=@TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                            sqlCmd += ",TimeModified=@TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                            sqlCmd += ",EditSequence=@EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbTemplate.Name)
                            sqlCmd += ",Name=@Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                            sqlCmd += ",IsActive=@IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                            sqlCmd += ",TemplateType=@TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                            sqlCmd += ",UserData=@UserData"
                        End If
                        ' Strips the leading comma that remains when TimeCreated was empty,
                        ' exactly as in the Access writer.
                        sqlCmd = sqlCmd.Replace("UPDATE template Set ,", "UPDATE template Set ")
                        If qbTemplate.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                            ' The WHERE clause is appended after the Replace, so the Replace only
                            ' ever sees the SET list.
                            sqlCmd += " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counts each UPDATE that completed without an exception; the number of rows
                    ' it affected is not checked.
                    gRowsUpdated += 1
                Else
                    sqlInsertFields = ""
                    sqlInsertValues = ""
                    sqlCmd = "INSERT INTO template ( "
                    commandSQL = New SqlCommand()

                    With commandSQL
                        .Parameters.Clear()
                        ' As in the Access writer, ListID opens the lists without a comma and the
                        ' other fields append ",name" to both lists.
                        If qbTemplate.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                            sqlInsertFields += "ListID"
                            sqlInsertValues += "@ListID"
                        End If
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                            sqlInsertFields += ",TimeCreated"
                            sqlInsertValues += ",@TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                            sqlInsertFields += ",TimeModified"
                            sqlInsertValues += ",@TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                            sqlInsertFields += ",EditSequence"
                            sqlInsertValues += ",@EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbTemplate.Name)
                            sqlInsertFields += ",Name"
                            sqlInsertValues += ",@Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                            sqlInsertFields += ",IsActive"
                            sqlInsertValues += ",@IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                            sqlInsertFields += ",TemplateType"
                            sqlInsertValues += ",@TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                            sqlInsertFields += ",UserData"
                            sqlInsertValues += ",@UserData"
                        End If

                        ' Joins the two lists. For example, ListID and TimeModified alone give
                        ' "INSERT INTO template ( ListID,TimeModified ) VALUES (
                        ' @ListID,@TimeModified )".
                        sqlCmd = sqlCmd + sqlInsertFields + " ) VALUES ( " + sqlInsertValues + " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch e As Exception
                ' This entry logs the ListID, the SQL text and the provider message together, so
                ' the failing record can be identified.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & qbTemplate.ListID & ". " & sqlCmd &
                              " " & e.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", e.Message)
            End Try
        Next
    End Sub

    Private Sub MySQLServerPopulate()
        ' Mirrors the SQL Server writer with MySqlCommand on oConnMySQL. The @ markers are MySQL
        ' Connector/NET named parameters.
        Dim sqlCmd As String = ""
        Dim sqlInsertFields As String = ""
        Dim sqlInsertValues As String = ""
        Dim sqlSelectCmd As String = ""
        Dim sqlUpdateValues As String = ""
        Dim rowCount As Object = 0
        For Each qbTemplate In templateList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                sqlCmd = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs under the same three-flag condition as in the other
                ' writers.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlSelectCmd = "SELECT COUNT(*) FROM template WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(sqlSelectCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(qbTemplate.ListID, ""))
                    ' The late-bound comparison below accepts the integer type MySQL returns for
                    ' COUNT(*).
                    rowCount = commandMySQL.ExecuteScalar()
                End If
                If rowCount > 0 Then
                    sqlCmd = "UPDATE template Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                            sqlCmd += "TimeCreated=@TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                            sqlCmd += ",TimeModified=@TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                            sqlCmd += ",EditSequence=@EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbTemplate.Name)
                            sqlCmd += ",Name=@Name"
                        End If
                        ' IsActive is converted to Boolean before binding, as in the Access and
                        ' SQL Server writers.
                        If qbTemplate.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                            sqlCmd += ",IsActive=@IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                            sqlCmd += ",TemplateType=@TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                            sqlCmd += ",UserData=@UserData"
                        End If
                        ' Removes the leading comma left when TimeCreated is empty, so the SET
                        ' list always starts with a column name.
                        sqlCmd = sqlCmd.Replace("UPDATE template Set ,", "UPDATE template Set ")
                        If qbTemplate.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                            sqlCmd += " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counts a completed UPDATE; the number of affected rows is not read.
                    gRowsUpdated += 1
                Else
                    sqlInsertFields = ""
                    sqlInsertValues = ""
                    sqlCmd = "INSERT INTO template ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' ListID starts both the column list and the placeholder list; every later
                        ' field is prefixed with a comma in both.
                        If qbTemplate.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbTemplate.ListID)
                            sqlInsertFields += "ListID"
                            sqlInsertValues += "@ListID"
                        End If
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTemplate.TimeCreated))
                            sqlInsertFields += ",TimeCreated"
                            sqlInsertValues += ",@TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTemplate.TimeModified))
                            sqlInsertFields += ",TimeModified"
                            sqlInsertValues += ",@TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTemplate.EditSequence)
                            sqlInsertFields += ",EditSequence"
                            sqlInsertValues += ",@EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbTemplate.Name)
                            sqlInsertFields += ",Name"
                            sqlInsertValues += ",@Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbTemplate.IsActive))
                            sqlInsertFields += ",IsActive"
                            sqlInsertValues += ",@IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.AddWithValue("@TemplateType", qbTemplate.TemplateType)
                            sqlInsertFields += ",TemplateType"
                            sqlInsertValues += ",@TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTemplate.UserData)
                            sqlInsertFields += ",UserData"
                            sqlInsertValues += ",@UserData"
                        End If

                        ' The final text has the form "INSERT INTO template ( cols ) VALUES (
                        ' @cols )", with one placeholder for each column added above.
                        sqlCmd = sqlCmd + sqlInsertFields + " ) VALUES ( " + sqlInsertValues + " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch e As Exception
                ' The failure is logged with the record's ListID and the SQL text that was built,
                ' then the loop continues with the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & qbTemplate.ListID & ". " &
                              sqlCmd & " " & e.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", e.Message)
            End Try
        Next
    End Sub

    Private Sub OraclePopulate()
        ' Same flow as the other writers, but Oracle placeholders use ':' and each OracleParameter
        ' is created with its name without the colon.
        Dim sqlCmd As String = ""
        Dim sqlInsertFields As String = ""
        Dim sqlInsertValues As String = ""
        Dim sqlSelectCmd As String = ""
        Dim sqlUpdateValues As String = ""

        Dim rowCount As Object = 0
        For Each qbTemplate In templateList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                sqlCmd = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The existence check uses the :ListID placeholder and runs under the same
                    ' three-flag condition.
                    sqlSelectCmd = "SELECT COUNT(*) FROM template WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlSelectCmd, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(qbTemplate.ListID, "")))
                    ' The late-bound comparison below accepts whatever numeric type Oracle returns
                    ' for COUNT(*).
                    rowCount = commandOracle.ExecuteScalar()
                End If
                If rowCount > 0 Then
                    sqlCmd = "UPDATE template Set "
                    commandOracle = New OracleCommand()

                    With commandOracle
                        .Parameters.Clear()
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated",
                                                                Convert.ToDateTime(qbTemplate.TimeCreated)))
                            sqlCmd += "TimeCreated=:TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified",
                                                                Convert.ToDateTime(qbTemplate.TimeModified)))
                            sqlCmd += ",TimeModified=:TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", qbTemplate.EditSequence))
                            sqlCmd += ",EditSequence=:EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", qbTemplate.Name))
                            sqlCmd += ",Name=:Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            ' Unlike the other three writers, IsActive is bound here as the raw
                            ' text from the XML, without conversion to Boolean.
                            .Parameters.Add(New OracleParameter("IsActive", qbTemplate.IsActive))
                            sqlCmd += ",IsActive=:IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateType", qbTemplate.TemplateType))
                            sqlCmd += ",TemplateType=:TemplateType"
                        End If
                        If qbTemplate.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", qbTemplate.UserData))
                            sqlCmd += ",UserData=:UserData"
                        End If

                        ' Drops the comma left when TimeCreated is absent. For example, "UPDATE
                        ' template Set ,Name=:Name" becomes "UPDATE template Set Name=:Name".
                        sqlCmd = sqlCmd.Replace("UPDATE template Set ,", "UPDATE template Set ")
                        If qbTemplate.ListID <> "" Then
                            ' Parameters are added in the same order as their placeholders appear
                            ' in the text, so the statement lines up whether the provider binds by
                            ' name or by position.
                            .Parameters.Add(New OracleParameter("ListID", qbTemplate.ListID))
                            sqlCmd += " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    sqlInsertFields = ""
                    sqlInsertValues = ""
                    sqlCmd = "INSERT INTO template ( "
                    commandOracle = New OracleCommand()

                    With commandOracle
                        .Parameters.Clear()
                        ' ListID opens both lists without a comma; each later field adds ",name"
                        ' and ",:name" to keep the lists aligned.
                        If qbTemplate.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", qbTemplate.ListID))
                            sqlInsertFields += "ListID"
                            sqlInsertValues += ":ListID"
                        End If
                        If qbTemplate.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated",
                                                                Convert.ToDateTime(qbTemplate.TimeCreated)))
                            sqlInsertFields += ",TimeCreated"
                            sqlInsertValues += ",:TimeCreated"
                        End If
                        If qbTemplate.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified",
                                                                Convert.ToDateTime(qbTemplate.TimeModified)))
                            sqlInsertFields += ",TimeModified"
                            sqlInsertValues += ",:TimeModified"
                        End If
                        If qbTemplate.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", qbTemplate.EditSequence))
                            sqlInsertFields += ",EditSequence"
                            sqlInsertValues += ",:EditSequence"
                        End If
                        If qbTemplate.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", qbTemplate.Name))
                            sqlInsertFields += ",Name"
                            sqlInsertValues += ",:Name"
                        End If
                        If qbTemplate.IsActive <> "" Then
                            ' IsActive is bound as raw text here too, matching the UPDATE branch
                            ' above.
                            .Parameters.Add(New OracleParameter("IsActive", qbTemplate.IsActive))
                            sqlInsertFields += ",IsActive"
                            sqlInsertValues += ",:IsActive"
                        End If
                        If qbTemplate.TemplateType <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateType", qbTemplate.TemplateType))
                            sqlInsertFields += ",TemplateType"
                            sqlInsertValues += ",:TemplateType"
                        End If

                        If qbTemplate.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", qbTemplate.UserData))
                            sqlInsertFields += ",UserData"
                            sqlInsertValues += ",:UserData"
                        End If

                        ' For example, ListID and Name give "INSERT INTO template ( ListID,Name )
                        ' VALUES ( :ListID,:Name )".
                        sqlCmd = sqlCmd + sqlInsertFields + " ) VALUES ( " + sqlInsertValues + " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch e As Exception
                ' The failure is logged with the ListID and the SQL text, and recorded through
                ' NewError, before the loop moves on.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & qbTemplate.ListID & ". " & sqlCmd &
                              " " & e.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", e.Message)
            End Try
        Next
    End Sub
#End Region

#Region "Parse QuickBooks Response"

    ''' <summary>
    ''' Parses gResponse into templateList. It walks the first TemplateQueryRs element and hands
    ''' every TemplateRet found to WalkTemplateRet.
    ''' </summary>
    Private Sub WalkTemplateQueryRs()
        Try
            Dim resp As XmlDocument = New XmlDocument()
            ' Setting XmlResolver to Nothing stops LoadXml from resolving external resources, such
            ' as DTDs or external entities, while the response is parsed.
            resp.XmlResolver = Nothing
            ' LoadXml throws on malformed text. The catch below logs the error, and templateList
            ' keeps whatever it held at that point, which is empty on this path.
            resp.LoadXml(gResponse)
            Dim oTemplateQueryRs As XmlNodeList = resp.GetElementsByTagName("TemplateQueryRs")
            ' If no TemplateQueryRs element exists, nothing is parsed and no error is logged.
            If oTemplateQueryRs.Count > 0 Then
                ' Only the first TemplateQueryRs is kept, and it is stored in the shared
                ' gResponseNode, not in a local variable.
                gResponseNode = oTemplateQueryRs.Item(0)
                ' A negative status stops parsing. Non-numeric status text makes Convert.ToInt32
                ' throw, and that exception goes to the catch.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' The leading "//" makes the XPath search from the document root, so every
                ' TemplateRet in the response is collected, not only those under gResponseNode.
                Dim oTemplateRetList As XmlNodeList = gResponseNode.SelectNodes("//TemplateRet")
                Dim i As Integer
                For i = 0 To oTemplateRetList.Count - 1
                    Dim oTemplateRet As XmlNode = oTemplateRetList.Item(i)
                    ' Records are added to templateList in the order they appear in the document.
                    WalkTemplateRet(oTemplateRet)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Template Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkTemplateQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Template from a TemplateRet element and appends it to templateList. Each child
    ''' element is optional, and a missing one leaves that property at its default. UserData is not
    ''' read here, so it keeps whatever the Template class starts with.
    ''' </summary>
    Private Sub WalkTemplateRet(TemplateRet As XmlNode)
        Try
            ' A Nothing node is ignored without logging.
            If TemplateRet Is Nothing Then Exit Sub
            Dim qbTemplate As New Template
            With qbTemplate
                ' The "./" prefix limits each lookup to direct children of this TemplateRet,
                ' unlike the document-wide "//" query that found it.
                If TemplateRet.SelectSingleNode(("./ListID")) IsNot Nothing Then _
                .ListID = TemplateRet.SelectSingleNode(("./ListID")).InnerText
                ' Times pass through DateTimeFromQBToDB before storage. The writers later feed the result to
                ' Convert.ToDateTime, so it must stay parseable there.
                If TemplateRet.SelectSingleNode(("./TimeCreated")) IsNot Nothing Then _
                .TimeCreated = DateTimeFromQBToDB(TemplateRet.SelectSingleNode(("./TimeCreated")).InnerText)
                If TemplateRet.SelectSingleNode(("./TimeModified")) IsNot Nothing Then _
                .TimeModified = DateTimeFromQBToDB(TemplateRet.SelectSingleNode(("./TimeModified")).InnerText)
                ' EditSequence and the fields below are stored as the raw InnerText, with no
                ' conversion.
                If TemplateRet.SelectSingleNode(("./EditSequence")) IsNot Nothing Then _
                .EditSequence = TemplateRet.SelectSingleNode(("./EditSequence")).InnerText
                If TemplateRet.SelectSingleNode(("./Name")) IsNot Nothing Then _
                .Name = TemplateRet.SelectSingleNode(("./Name")).InnerText
                ' IsActive keeps the XML text. Three writers convert it with Convert.ToBoolean,
                ' while the Oracle writer binds it as text.
                If TemplateRet.SelectSingleNode(("./IsActive")) IsNot Nothing Then _
                .IsActive = TemplateRet.SelectSingleNode(("./IsActive")).InnerText
                If TemplateRet.SelectSingleNode(("./TemplateType")) IsNot Nothing Then _
                .TemplateType = TemplateRet.SelectSingleNode(("./TemplateType")).InnerText
            End With
            ' The record is added only after every field has been read, so an exception part-way
            ' through drops the whole record rather than adding a half-filled one.
            templateList.Add(qbTemplate)
        Catch ex As Exception
            ' Each parse failure is logged and recorded through NewError. Parsing then continues
            ' with the next TemplateRet, because the calling loop is outside this Try.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop")
            NewError(TableNameQB, "WalkTemplateRet", ex.Message)
        End Try
    End Sub

#End Region

End Class
