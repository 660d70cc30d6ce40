' Sends pending list-merge requests from the local database to QuickBooks and writes the results
' back. MergeToQB loads every row from GetDataRecordsToMergeToQB into ListMergeList, then hands
' each row whose Operation is "merge" to MergeRecords. MergeRecords builds a ListMergeRq on the
' shared gXmlBuilder, sends it, logs the request and response, and on success parses the
' ListMergeRs back into the same ListMerge object. SendResponseToDatabase then stores the outcome,
' though only the SQL Server and Azure branches write anything. Progress and cancellation go out
' through the three events, and gCancel is polled between stages, so a cancel stops the run
' without undoing records already written.
Option Strict Off
Option Explicit On

Imports SDKCore10.Module_SDKCore
Imports Enumerations
Imports System.Xml

Public Class ListMerges

    ''' <summary>
    ''' Replaced with a new list at the start of every MergeToQB run, so it only ever holds the rows
    ''' read in the latest run.
    ''' </summary>
    Public ListMergeList As List(Of ListMerge) = New List(Of ListMerge)

    Public Const TableNameQB As String = "ListMerge"
    Public Const TableNameDB As String = "ListMerge"
    Public Const EnumTableName As qbTableName = qbTableName.ListMerge

    ''' <summary>
    ''' StatusEvent carries progress text, RecordEvent a count done against the total in
    ''' gRecordAddCount, and CancelEvent fires whenever a gCancel check stops the work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Returns False for trial mode, cancellation or a failure outside the per-record loop. A
    ''' failure on a single record is logged and the loop moves on to the next record.
    ''' </summary>
    Public Function MergeToQB() As Boolean
        Try

            ' Trial mode blocks the whole run before any counters or request/response lists are
            ' reset.
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To Merge records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Return False
            End If

            glog.LogEntry(gInfo, "Merging to QuickBooks. ListMerge table.", gMyName, False)

            RaiseEvent StatusEvent("Merging to QuickBooks. ListMerge table.")
            ' Resets the shared request and response logs and the send counter, so they describe
            ' only this run. MergeRecords and SQLServerPopulate append to and increment them.
            gRecordSent = 0
            ' Running request ID for ListMergeRq, starting at 1 and tied to each row's position in
            ' ListMergeList.
            Dim i As Integer = 1
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ListMergeList = New List(Of ListMerge)

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' All rows are read into memory and the reader is closed before any request is sent,
            ' so the send loop never runs while the reader is open.
            dataReaderObject = GetDataRecordsToMergeToQB()

            Dim _RecCount As Integer = 0

            If dataReaderObject IsNot Nothing Then

                Do While dataReaderObject.Read

                    Dim tempMerge As New ListMerge
                    ' _RecCount is handed to SetDataFromDB for each row. Whatever value it holds
                    ' after the loop becomes gRecordAddCount, the total reported in RecordEvent.
                    tempMerge.SetDataFromDB(dataReaderObject, _RecCount)
                    ListMergeList.Add(tempMerge)

                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Both progress counters are measured against this total: gRecordAdded in MergeRecords
            ' and gRecordSent in SQLServerPopulate.
            gRecordAddCount = _RecCount

            For Each _ListMerge As ListMerge In ListMergeList
                Try

                    ' Stored globally so that errors raised deeper down, in MergeRecords and
                    ' SQLServerPopulate, are reported against this row's key.
                    gIDKEYUpdating = _ListMerge.MergeFrom_ListID

                    'send normal update
                    If _ListMerge.Operation = "merge" Then
                        ' Only rows whose Operation is exactly lower-case "merge" are sent. Other
                        ' rows are skipped but still advance i, so for rows A (merge), B (other)
                        ' and C (merge) the requests carry IDs 1 and 3.
                        MergeRecords(_ListMerge, i)
                    End If

                    i += 1
                Catch ex As Exception
                    ' The counter is advanced here too, so request IDs stay aligned with list
                    ' positions after a failure.
                    i += 1
                    glog.LogEntry(gError, "Error Merging to QuickBooks ListMerge table. MergeFrom_ListID:" & _ListMerge.MergeFrom_ListID & ". " & ex.Message, gMyName, False)
                    NewError("ListMerge", "MergeToQB", ex.Message, _ListMerge.MergeFrom_ListID)
                End Try
            Next
            ' Runs once after every row has been tried, including rows that failed.
            TraceUpdateSave("ListMerge")

            ' True only means the run completed. Per-record failures show up in the logs, in
            ' NewError and in each row's Operation value.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Merging to QuickBooks ListMerge table. " & ex.Message, gMyName, False)
            NewError("ListMerge", "MergeToQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds, sends and records one merge request, then marks the row "Merged" or "Error" and
    ''' writes it back. Exceptions are logged here and not rethrown, so MergeToQB's per-record catch
    ''' does not see them.
    ''' </summary>
    Private Sub MergeRecords(ByRef _tempMergeRecord As ListMerge, ByVal _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Merging records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' A new builder is made per record, and the aggregate is opened before
            ' BuildXml_MergeRq runs, because that method works while this aggregate is open.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregate("ListMergeRq", "requestID", _requestID.ToString)
            End With

            Dim _xml As String = _tempMergeRecord.BuildXml_MergeRq()

            ' The request is closed and sent only when BuildXml_MergeRq returns an empty string.
            ' Any other result skips sending and leaves the row's Operation unchanged.
            If _xml = "" Then

                'close the request parameters
                With gXmlBuilder
                    .EndAggregate("ListMergeRq")
                End With

                'send request and get response
                gResponse = gXmlBuilder.NewSendRequest

                'get the status code
                GetAttributesFromMergeRs("ListMerge")

                ' Any QuickBooks error text overrides the reported severity, so gOperationResult
                ' becomes "Error" even if the severity reads otherwise.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Both logs are keyed by MergeFrom_ListID, and the error text is appended to the
                ' response so the log holds both.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempMergeRecord.MergeFrom_ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempMergeRecord.MergeFrom_ListID, gResponse & gResponseQBError))

                ' Success needs both a severity other than "Error" and a non-empty response. If
                ' either fails, the row is marked "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded += 1

                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    'populate the response to Qb back into the record
                    WalkListMergeQueryRs(_tempMergeRecord, gResponse)

                    ' A cancel here leaves the row's Operation untouched in the database, even
                    ' though the merge was sent and already counted.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'Set Operation to Merged when the record has been merged
                    _tempMergeRecord.Operation = "Merged"
                    ' The parsed MergedFrom/MergedTo fields and the new Operation are written
                    ' together in one UPDATE.
                    SendResponseToDatabase(_tempMergeRecord)
                Else
                    'Set Operation to Error when the record when updating failed.
                    _tempMergeRecord.Operation = "Error"
                    ' On failure no response fields are parsed, so the UPDATE writes back whatever
                    ' values the row was loaded with, plus "Error".
                    SendResponseToDatabase(_tempMergeRecord)
                End If
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error merging record to QuickBooks from database. ListMerge table. MergeFrom_ListID:" & _tempMergeRecord.MergeFrom_ListID & ". " & ex.Message, gMyName, False)
            ' Reported with gIDKEYUpdating, which MergeToQB set to this row's MergeFrom_ListID.
            NewError("ListMerge", "MergeRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Routes the write-back by database type. Only SQL Server and Azure have a working branch, and
    ''' any exception is only logged, not passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByRef _tempMergeRecord As ListMerge)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access

                    AccessPopulate(_tempMergeRecord)

                ' Azure shares the SQL Server path because both use the same SqlClient connection
                ' and command.
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SQLServerPopulate(_tempMergeRecord)

                Case DatabaseType.MySQL
                    MySQLServerPopulate(_tempMergeRecord)

                Case DatabaseType.Oracle
                    OraclePopulate(_tempMergeRecord)

            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ListMerge Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    Private Sub AccessPopulate(ByRef _tempMergeRecord As ListMerge)

        'not supported in access db

    End Sub

    ''' <summary>
    ''' Updates the existing ListMerge row matched on MergeFrom_ListID. It never inserts, so a row
    ''' missing from the table is reported as an error.
    ''' </summary>
    Private Sub SQLServerPopulate(ByRef _tempMergeRecord As ListMerge)

        Dim sql As String = ""
        Dim sqlString As String = ""
        Dim sqlString2 As String = ""
        Dim sqlString3 As String = ""

        Dim count As Object = 0

        If gCancel Then
            RaiseEvent CancelEvent()
            Exit Sub
        End If

        RaiseEvent StatusEvent("Sending to database: ListMerge")

        'count records
        gRecordSent += 1
        ' gRecordSent is counted before the lookup, so rows that turn out to be missing still
        ' advance the progress count.
        RaiseEvent RecordEvent(gRecordSent, gRecordAddCount)

        sql = "SELECT COUNT(*) FROM ListMerge" &
            " WHERE " _
                   & "MergeFrom_ListID" & " = @MergeFrom_ListID"


        commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
        ' A Nothing key is sent as an empty string, because AddWithValue cannot take Nothing as a
        ' value.
        commandSQL.Parameters.AddWithValue("@MergeFrom_ListID", If(_tempMergeRecord.MergeFrom_ListID, ""))
        count = commandSQL.ExecuteScalar

        ' Under Option Strict Off, the Object returned by ExecuteScalar is compared late-bound, so
        ' a count of 0 takes the not-found branch.
        If count > 0 Then 'update

            sqlString = "UPDATE ListMerge Set "

            commandSQL = New SqlClient.SqlCommand
            With commandSQL

                .Parameters.Clear()


                ' Every column is always in the SET list, and an empty field becomes NULL, so the
                ' UPDATE clears any column the object holds no value for.
                If _tempMergeRecord.ListMergeType <> "" Then
                    .Parameters.AddWithValue("@ListMergeType", _tempMergeRecord.ListMergeType)
                Else
                    .Parameters.AddWithValue("@ListMergeType", Convert.DBNull)
                End If
                sqlString += "ListMergeType=@ListMergeType"

                If _tempMergeRecord.MergeFrom_EditSequence <> "" Then
                    .Parameters.AddWithValue("@MergeFrom_EditSequence", _tempMergeRecord.MergeFrom_EditSequence)
                Else
                    .Parameters.AddWithValue("@MergeFrom_EditSequence", Convert.DBNull)
                End If
                sqlString += ",MergeFrom_EditSequence=@MergeFrom_EditSequence"

                If _tempMergeRecord.MergeTo_ListID <> "" Then
                    .Parameters.AddWithValue("@MergeTo_ListID", _tempMergeRecord.MergeTo_ListID)
                Else
                    .Parameters.AddWithValue("@MergeTo_ListID", Convert.DBNull)
                End If
                sqlString += ",MergeTo_ListID=@MergeTo_ListID"

                If _tempMergeRecord.MergeTo_EditSequence <> "" Then
                    .Parameters.AddWithValue("@MergeTo_EditSequence", _tempMergeRecord.MergeTo_EditSequence)
                Else
                    .Parameters.AddWithValue("@MergeTo_EditSequence", Convert.DBNull)
                End If
                sqlString += ",MergeTo_EditSequence=@MergeTo_EditSequence"

                If _tempMergeRecord.SameShipAddrOk <> "" Then
                    ' Convert.ToBoolean accepts "true" or "false" in any case. Other text throws,
                    ' and SendResponseToDatabase's catch logs it, so the row is not updated.
                    .Parameters.AddWithValue("@SameShipAddrOk", Convert.ToBoolean(_tempMergeRecord.SameShipAddrOk))
                Else
                    .Parameters.AddWithValue("@SameShipAddrOk", Convert.DBNull)
                End If
                sqlString += ",SameShipAddrOk=@SameShipAddrOk"

                If _tempMergeRecord.MergedFrom_ListID <> "" Then
                    .Parameters.AddWithValue("@MergedFrom_ListID", _tempMergeRecord.MergedFrom_ListID)
                Else
                    .Parameters.AddWithValue("@MergedFrom_ListID", Convert.DBNull)
                End If
                sqlString += ",MergedFrom_ListID=@MergedFrom_ListID"

                If _tempMergeRecord.MergedFrom_TimeDeleted <> "" Then
                    ' Converted to a real DateTime for the parameter. A string that cannot be
                    ' parsed throws and cancels this row's update.
                    .Parameters.AddWithValue("@MergedFrom_TimeDeleted", Convert.ToDateTime(_tempMergeRecord.MergedFrom_TimeDeleted))
                Else
                    .Parameters.AddWithValue("@MergedFrom_TimeDeleted", Convert.DBNull)
                End If
                sqlString += ",MergedFrom_TimeDeleted=@MergedFrom_TimeDeleted"

                If _tempMergeRecord.MergedFrom_FullName <> "" Then
                    .Parameters.AddWithValue("@MergedFrom_FullName", _tempMergeRecord.MergedFrom_FullName)
                Else
                    .Parameters.AddWithValue("@MergedFrom_FullName", Convert.DBNull)
                End If
                sqlString += ",MergedFrom_FullName=@MergedFrom_FullName"

                If _tempMergeRecord.MergedTo_ListID <> "" Then
                    .Parameters.AddWithValue("@MergedTo_ListID", _tempMergeRecord.MergedTo_ListID)
                Else
                    .Parameters.AddWithValue("@MergedTo_ListID", Convert.DBNull)
                End If
                sqlString += ",MergedTo_ListID=@MergedTo_ListID"

                If _tempMergeRecord.MergedTo_TimeCreated <> "" Then
                    .Parameters.AddWithValue("@MergedTo_TimeCreated", Convert.ToDateTime(_tempMergeRecord.MergedTo_TimeCreated))
                Else
                    .Parameters.AddWithValue("@MergedTo_TimeCreated", Convert.DBNull)
                End If
                sqlString += ",MergedTo_TimeCreated=@MergedTo_TimeCreated"

                If _tempMergeRecord.MergedTo_TimeModified <> "" Then
                    .Parameters.AddWithValue("@MergedTo_TimeModified", Convert.ToDateTime(_tempMergeRecord.MergedTo_TimeModified))
                Else
                    .Parameters.AddWithValue("@MergedTo_TimeModified", Convert.DBNull)
                End If
                sqlString += ",MergedTo_TimeModified=@MergedTo_TimeModified"

                If _tempMergeRecord.MergedTo_EditSequence <> "" Then
                    .Parameters.AddWithValue("@MergedTo_EditSequence", _tempMergeRecord.MergedTo_EditSequence)
                Else
                    .Parameters.AddWithValue("@MergedTo_EditSequence", Convert.DBNull)
                End If
                sqlString += ",MergedTo_EditSequence=@MergedTo_EditSequence"

                If _tempMergeRecord.MergedTo_FullName <> "" Then
                    .Parameters.AddWithValue("@MergedTo_FullName", _tempMergeRecord.MergedTo_FullName)
                Else
                    .Parameters.AddWithValue("@MergedTo_FullName", Convert.DBNull)
                End If
                sqlString += ",MergedTo_FullName=@MergedTo_FullName"

                If _tempMergeRecord.Operation <> "" Then
                    .Parameters.AddWithValue("@Operation", _tempMergeRecord.Operation)
                Else
                    .Parameters.AddWithValue("@Operation", Convert.DBNull)
                End If
                sqlString += ",Operation=@Operation"

                'finish sql
                If _tempMergeRecord.MergeFrom_ListID <> "" Then
                    .Parameters.AddWithValue("@MergeFrom_ListID", _tempMergeRecord.MergeFrom_ListID)
                    sqlString += " WHERE MergeFrom_ListID=@MergeFrom_ListID"
                End If

                ' Uses the shared connection oConnSQL and the shared commandSQL, so the connection
                ' must already be open.
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sqlString
            End With
            commandSQL.ExecuteNonQuery()

        Else
            ' Logs and reports the missing row; nothing is written to the database for it.
            glog.LogEntry(gError, "ListMerge record not found. table. MergeFrom_ListID:" & _tempMergeRecord.MergeFrom_ListID, gMyName, False)
            NewError("ListMerge", "SQLServerPopulate", "ListMerge record not found. table. MergeFrom_ListID:" & _tempMergeRecord.MergeFrom_ListID, gIDKEYUpdating)
        End If

    End Sub

    Private Sub MySQLServerPopulate(ByRef _tempMergeRecord As ListMerge)

        'not supported in MySql db

    End Sub

    Private Sub OraclePopulate(ByRef _tempMergeRecord As ListMerge)

        'not supported in Oracle db

    End Sub

    ''' <summary>
    ''' Parses a ListMerge response into the record. An empty _Response falls back to gResponse, and
    ''' any parse error is logged without being rethrown.
    ''' </summary>
    Private Sub WalkListMergeQueryRs(ByRef _ListMerge As ListMerge, Optional _Response As String = "")
        Try
            Dim QBListMerge As XmlDocument = New XmlDocument
            If _Response <> "" Then
                QBListMerge.LoadXml(_Response)
            Else
                QBListMerge.LoadXml(gResponse)
            End If
            ' Matching is by element name anywhere in the document. When there is no ListMergeRs,
            ' the record is left unchanged.
            Dim MergeRsNodeList As XmlNodeList = QBListMerge.GetElementsByTagName("ListMergeRs")
            If MergeRsNodeList.Count > 0 Then
                gResponseNode = MergeRsNodeList.Item(0)
                ' A negative gStatusCode stops parsing before any field is copied. A non-numeric
                ' code makes Integer.Parse throw, which the catch below logs.
                If Integer.Parse(gStatusCode) < 0 Then
                    Exit Sub
                End If

                ' An XPath starting with // searches the whole response document, not just
                ' gResponseNode. Every ListMergeRs match is walked in turn, so a later match
                ' overwrites fields set by an earlier one.
                Dim MergeList As XmlNodeList = gResponseNode.SelectNodes("//ListMergeRs")
                For i As Integer = 0 To MergeList.Count - 1
                    Dim MergeRet As XmlNode = MergeList.Item(i)
                    WalkListMergeRet(MergeRet, _ListMerge)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ListMerge Table." & ex.Message, gMyName, False)
            NewError("ListMerge", "WalkListMergeQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' The parameter named ListMergeType is a ListMergeRs node, not a type value. Fields are copied
    ''' only when their element exists, so an absent element keeps the record's earlier value.
    ''' </summary>
    Private Sub WalkListMergeRet(ByVal ListMergeType As XmlNode, ByRef _ListMerge As ListMerge)
        Try
            If ListMergeType Is Nothing Then Exit Sub
            With _ListMerge
                ' Neither Operation nor any MergeFrom_ fields are changed here; only the returned
                ' MergedFrom and MergedTo values are filled in.
                If ListMergeType.SelectSingleNode("./ListMergeType") IsNot Nothing Then .ListMergeType = ListMergeType.SelectSingleNode("./ListMergeType").InnerText
                If ListMergeType.SelectSingleNode("./MergedFrom") IsNot Nothing Then
                    If ListMergeType.SelectSingleNode("./MergedFrom/ListID") IsNot Nothing Then .MergedFrom_ListID = ListMergeType.SelectSingleNode("./MergedFrom/ListID").InnerText
                    ' Response timestamps go through DateTimeFromQBToDB before being stored as
                    ' strings; SQLServerPopulate later parses them with Convert.ToDateTime.
                    If ListMergeType.SelectSingleNode("./MergedFrom/TimeDeleted") IsNot Nothing Then .MergedFrom_TimeDeleted = DateTimeFromQBToDB(ListMergeType.SelectSingleNode("./MergedFrom/TimeDeleted").InnerText)
                    If ListMergeType.SelectSingleNode("./MergedFrom/FullName") IsNot Nothing Then .MergedFrom_FullName = ListMergeType.SelectSingleNode("./MergedFrom/FullName").InnerText
                End If
                If ListMergeType.SelectSingleNode("./MergedTo") IsNot Nothing Then
                    If ListMergeType.SelectSingleNode("./MergedTo/ListID") IsNot Nothing Then .MergedTo_ListID = ListMergeType.SelectSingleNode("./MergedTo/ListID").InnerText
                    If ListMergeType.SelectSingleNode("./MergedTo/TimeCreated") IsNot Nothing Then .MergedTo_TimeCreated = DateTimeFromQBToDB(ListMergeType.SelectSingleNode("./MergedTo/TimeCreated").InnerText)
                    If ListMergeType.SelectSingleNode("./MergedTo/TimeModified") IsNot Nothing Then .MergedTo_TimeModified = DateTimeFromQBToDB(ListMergeType.SelectSingleNode("./MergedTo/TimeModified").InnerText)
                    If ListMergeType.SelectSingleNode("./MergedTo/EditSequence") IsNot Nothing Then .MergedTo_EditSequence = ListMergeType.SelectSingleNode("./MergedTo/EditSequence").InnerText
                    If ListMergeType.SelectSingleNode("./MergedTo/FullName") IsNot Nothing Then .MergedTo_FullName = ListMergeType.SelectSingleNode("./MergedTo/FullName").InnerText
                End If

            End With
        Catch ex As Exception
            ' Errors are logged under a fixed source name instead of gMyName, unlike the other
            ' handlers in this class.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError("ListMerge", "WalkListMergeRet", ex.Message, "")
        End Try

    End Sub

End Class
