' Reads employee records from QuickBooks and, for populate and refresh, writes them to a database.
' The methods communicate through shared globals: gResponse, gStatusCode, gStatusMessage,
' gRetCount and gCancel. Each public method follows the same path: it resets employeeList, sends a
' request helper, parses the reply header with GetAttributes, and then fills employeeList with
' WalkEmployeeQueryRs. Populate runs a record count first, can recreate or clear the target table,
' and opens a connection before sending. RefreshFromQB handles records deleted in QuickBooks
' before its refresh query. GetEmployeeNamesFromQb uses the count-then-query path with only the
' Name element requested and returns the list without writing anything.
Imports System.Collections.Generic
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class Employees
    ''' <summary>
    ''' Replaced with a new list at the start of each public query method; WalkEmployeeQueryRs fills
    ''' it in place.
    ''' </summary>
    Public employeeList As New List(Of Employee)
    Public employeeListToUpd As New List(Of Employee)

    ''' <summary>
    ''' Passed to the count and request helpers so they build the Employee query.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Employee
    ''' <summary>
    ''' Fixed capability flags for this table; all five are True.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Of these events, the methods below raise only StatusEvent, for progress text, and
    ''' CancelEvent, whenever gCancel is seen set.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    ''' <summary>
    ''' Returns the list unchanged after a cancel, an empty reply, a zero count or an exception; a
    ''' -1 status returns a new empty list instead.
    ''' </summary>
    Public Function GetEmployeeNamesFromQb() As List(Of Employee)
        ' gets Fields Name of the employee table macth fields from DB and QB
        Dim fieldList As New List(Of String)()
        Try
            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' attempt to query QB first to see if there are
            'records
            If gCancel Then
                RaiseEvent CancelEvent()
                Return employeeList
            End If
            ' Sets gRetCount; "0" takes the empty branch, skipping the query and falling through
            ' to the status-message check at the end.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Employees name...")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return employeeList
                End If
                '(7.4) Query all from existing data
                ' this request will be used for all populates, refreshfromqb
                ' operations, one time request only to get all records from
                ' quickbooks and will be subsecuent handle by sdk_dll because
                ' there may be more than 1 response in the query

                fieldList.Add("Name")

                ' IncludeRetElement with fieldList holding only "Name" limits each returned
                ' employee record to that element.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", fieldList)
                RaiseEvent StatusEvent("QuickBooks Queried: Employees name retrieved")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return employeeList
                End If
                ' An empty gResponse means no reply came back; gStatusMessage carries the reason
                ' that is logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                    Return employeeList
                Else

                    ' Parses the reply header into gStatusCode and gStatusMessage; -1 is an error
                    ' and 0 is success, while any other code falls out to the message check below.
                    GetAttributes(TableNameQB)
                    ' indicates Error on the response
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                        Return New List(Of Employee)
                    ElseIf gStatusCode = "0" Then
                        ' Appends parsed Employee objects to employeeList, so the same instance is
                        ' returned to the caller.
                        WalkEmployeeQueryRs(employeeList, "", False, False)
                        Return employeeList
                    End If
                End If
            End If

            ' Reached on a zero count or an unhandled status code; the exact QuickBooks no-match
            ' text is treated as an empty or unsupported table and only logged as a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return employeeList
            Else
                glog.LogEntry(gError, "Error GetEmployeeNamesFromQb Employee  Table. " & gStatusMessage, gMyName, False)
                Return employeeList
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error GetEmployeeNamesFromQb Employee  Table. " & ex.Message, gMyName, False)
            ' Records the failure under the table and method name; whatever was already walked
            ' into employeeList is still returned.
            NewError(TableNameQB, "GetEmployeeNamesFromQb", ex.Message, "")
            Return employeeList
        End Try
    End Function
    ''' <summary>
    ''' Returns True when records were sent and also when there was nothing to import; returns False
    ''' on cancel, an empty or -1 reply, a failed connection or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Employee Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Employee Table.")
            gRecordSent = 0
            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' attempt to query QB first to see if there are
            'records
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                '(7.4) Query all from existing data
                ' this request will be used for all populates, refreshfromqb
                ' operations, one time request only to get all records from
                ' quickbooks and will be subsecuent handle by sdk_dll because
                ' there may be more than 1 response in the query
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If gResponse = "" Then
                    glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    GetAttributes(TableNameQB)
                    ' indicates Error on the response
                    If gStatusCode = "-1" Then
                        glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                        Return False
                    ElseIf gStatusCode = "0" Then
                        ' Trace call made before the response is walked, with an empty second
                        ' argument.
                        TracePopulateSave(TableNameQB, "")
                        WalkEmployeeQueryRs(employeeList, "", False, False)
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        gtotalRecord = employeeList.Count
                        gRecordSent = 0
                        ' Table preparation happens only in "del" mode when gTableHasRecords is
                        ' False. For example, gAppendData "del" with gCreateTablesFromScratch
                        ' False clears the rows with DeleteRecordFromDB(TableNameDB, True), while
                        ' the same case with True recreates the table through
                        ' gDatabaseDLL.CreateTable; any other mode keeps the existing rows.
                        If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                        End If
                        ' The connection is opened after the table is prepared and before records
                        ' are sent; if it fails, CancelEvent is raised so listeners treat the run
                        ' as stopped.
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating Employee Table. NO database connection.", gMyName, False)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        gtotalRecord = employeeList.Count
                        gRecordSent = 0
                        'Storage Information into SQL
                        SendResponseToDatabase(employeeList)
                        Return True
                    End If
                End If
            End If

            ' Both branches return True, so an empty table or a zero count does not fail the
            ' populate; only the logged wording differs.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Employee is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            Else
                glog.LogEntry(gWarning, "Could not populate Employee Table. " & gStatusMessage, gMyName, False)
                Return True
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Employee  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Unlike Populate, runs no count query and does no table preparation; returns True only when
    ''' records were sent to the database.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try
            '(10) RefreshTable
            glog.LogEntry(gInfo, "Refreshing Employee Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Employee Table.")
            gRecordSent = 0
            employeeList = New List(Of Employee)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '
            'Verify if there is a record on the table deleted on QB
            HandlesDeletedListFromQB()
            '(7.4) Query all from existing data
            ' this request will be used for all populates, refreshfromqb
            ' operations, one time request only to get all records from
            ' quickbooks and will be subsecuent handle by sdk_dll because
            ' there may be more than 1 response in the query
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                Return False
            Else
                GetAttributes(TableNameQB)
                ' indicates Error on the response
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Employee: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    ' Trace call made before the refreshed response is walked.
                    TraceRefreshSave(TableNameQB)
                    WalkEmployeeQueryRs(employeeList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    gtotalRecord = employeeList.Count
                    gRecordSent = 0

                    'envio de records a la db
                    SendResponseToDatabase(employeeList)
                    Return True
                End If
            End If

            ' A no-match reply is logged at info level as unchanged records since the last run;
            ' every path from here returns False, so False also covers nothing to refresh.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Employee table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Employee table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Employee table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Employee table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Queries the QuickBooks deleted-list for this table and parses it into gListDeletedRetList.
    ''' Depending on two independent flags, it then removes the matching database rows and/or
    ''' records the deletions in the database.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            ' Only status "0" is acted on; any other status skips both flag blocks silently.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim result As Boolean = True
                    For Each deletedRecord As ListDeletedRet In gListDeletedRetList
                        ' Child rows keyed by the deleted ListID are removed from the three child
                        ' tables before the parent row.
                        DeleteChildRecordFromDB("additionalcontactret", deletedRecord.ListID)
                        DeleteChildRecordFromDB("additionalnotesret", deletedRecord.ListID)
                        DeleteChildRecordFromDB("earningsret", deletedRecord.ListID)
                        ' result is passed in and read after the call, and only a True value logs
                        ' the deleted record's data.
                        DeleteListRecordFromDB(TableNameDB, deletedRecord.ListID, result)
                        If result Then
                            glog.LogEntry(gInfo, CStr(deletedRecord.PrintData()), "ListDeleted", False)
                        End If
                    Next
                End If
                ' Checked separately from the delete flag, so the same deleted records can be both
                ' removed and recorded.
                If gSendDeletedRecordsToDatabase Then
                    For Each deletedRecord As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(deletedRecord)
                    Next
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and recorded with NewError but not rethrown, so the caller
            ' carries on.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Employee table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

End Class
