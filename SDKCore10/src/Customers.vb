' Pulls customer records from QuickBooks and writes them into the database customer table,
' sometimes also recreating or clearing the ship-to address table. Every step works through shared
' global state: a request fills gResponse, GetAttributes then sets gStatusCode and gStatusMessage,
' and gCancel is checked between steps, with CancelEvent raised on the way out. Populate picks a
' strategy: date chunks when NumberOfDayInChunk is above zero, block loading when the record count
' exceeds AmountRecordsPerQuery, a single request otherwise, and the ListID path when QuickBooks
' reports an internal error. RefreshByListID and PopulateByListID first fetch ListIDs and then
' hand off to threaded routines. In those routines a thread runs GetRecordsFromQbByListID while
' the caller drains mCustomerParsedQueue into the database.
Imports System.Threading
Imports Enumerations

''' <summary>
''' the collection class for the Customers class.
''' </summary>
Partial Public Class Customers
    ''' <summary>
    ''' Each operation replaces this with a new list rather than clearing it, so a caller still
    ''' holding a list returned earlier keeps its old contents.
    ''' </summary>
    Public customerList As New List(Of Customer)
    Public customerListToUpd As New List(Of Customer)
    ''' <summary>
    ''' The QuickBooks name is used for requests, errors and traces, while the lowercase database
    ''' name is used for table creation and row deletion.
    ''' </summary>
    Public Const TableNameQB As String = "Customer"
    Public Const TableNameDB As String = "customer"
    Public Const EnumTableName As qbTableName = qbTableName.Customer
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    Public Const RefreshAllows As Boolean = True

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Both queues are replaced at the start of RefreshByListIDMultiThreat, and mRecordCount is
    ''' reset to zero there.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' This queue is shared between the reader thread and the draining loop; the loop takes each
    ''' list out under a SyncLock on this same object.
    ''' </summary>
    Private mCustomerParsedQueue As New Queue(Of List(Of Customer))

    ''' <summary>
    ''' Return the list of the customer name from the quick book file
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCustomersNamesFromQB() As List(Of Customer)
        ' These three elements go out as IncludeRetElement tags, so each returned customer carries
        ' only its name, sublevel and full name rather than the full record.
        Dim XMLCustomerFields As New List(Of String)
        Try
            ' Every exit below, including cancellation, failure and exceptions, returns this fresh
            ' list, so callers get an empty list and never Nothing.
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return customerList
            End If
            RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Customers name...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return customerList
            End If
            XMLCustomerFields.Add("Name")
            XMLCustomerFields.Add("Sublevel")
            XMLCustomerFields.Add("FullName")
            SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", XMLCustomerFields)
            RaiseEvent StatusEvent("QuickBooks Queried: Customers name retrieved")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return customerList
            End If
            ' An empty response means the request produced nothing to parse; the message comes
            ' from gStatusMessage as left by the request call.
            If gResponse = "" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                Return customerList
            End If
            ' GetAttributes must run before gStatusCode and gStatusMessage are read, because it
            ' sets them from this response.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                WalkCustomerQueryRs(customerList, "", False, False, False)
                Return customerList
            Else
                ' The "no matching object" message is only logged as a warning with no NewError
                ' entry, and the caller gets an empty list as in the error branch.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gError, "Error GetCustomersNamesFromQB  Customer   Table. " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, "GetCustomersNamesFromQB", gStatusMessage, "")
                End If
                Return customerList
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetCustomersNamesFromQB Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetCustomersNamesFromQB", ex.Message, "")
            Return customerList
        End Try
    End Function

#Region " Populate "
    ''' <summary>
    ''' Populate the Customer table with all the Customers from quick book
    ''' </summary>
    ''' <returns></returns>
    Public Function Populate() As Boolean
        Try
            Dim ret As Boolean = False
            glog.LogEntry(gInfo, "Populating Customer Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Customer Table.")
            ' The sent counter is reset here and again just before sending, because the branches
            ' that return early never reach the second reset.
            gRecordSent = 0
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Date chunking takes precedence over the record count check. If it fails because
            ' QuickBooks raised an internal error, control jumps to the ListID path; otherwise its
            ' result is returned as is.
            If gTask.NumberOfDayInChunk > 0 Then
                ret = PopulateBlockDateInChunk()
                If Not ret And gInternalQuickBooksError Then GoTo SwitchToListID
                Return ret
            End If
            ' ---------- First Case :  nothing exist in the table
            ' -----------  get the total record count expected
            GetRecordCount(TableNameQB, EnumTableName)
            ' A count of "0" skips every query and goes straight to the final label, which returns
            ' True.
            If gRetCount = "0" Then GoTo ProceedWithNoFieldDowloaded
            ' ------------ check if the recordcount is not too big
            If Int32.TryParse(gRetCount, gtotalRecord) Then
                If gtotalRecord > gTask.AmountRecordsPerQuery Then
                    ' gPopulateMultiThreading selects the threaded block loader; both loaders
                    ' share the same internal-error fallback.
                    If gPopulateMultiThreading Then
                        ret = PopulateBlockMultiThreat()
                    Else
                        ret = PopulateBlock()
                    End If
                    If Not ret And gInternalQuickBooksError Then GoTo SwitchToListID
                    Return ret
                End If
            End If
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            SendRequestToQB(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The SwitchToListID label sits inside this block, so the GoTo statements from the
            ' chunk and block paths reach PopulateByListID without the log and status messages
            ' written here.
            If gInternalQuickBooksError Then
                glog.LogEntry(gInfo, "QuickBooks cannot handle a standard request on the table: Customer IxlaTra is switching to populate by ListID.", gMyName, False)
                RaiseEvent StatusEvent("IxlaTra is switching to populate by ListID on the tableCustomer")
SwitchToListID:
                Return PopulateByListID()
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                Return False
            End If
            GetAttributes(TableNameQB)
            ' A status of "-1" is logged but, unlike an empty response, not recorded with
            ' NewError.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                Return False
            End If
            If gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")
                WalkCustomerQueryRs(customerList, "", False, False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' With gAppendData "del" and an empty table, the customer and shiptoaddressret
                ' tables are either recreated or have their rows deleted, depending on
                ' gCreateTablesFromScratch. Every other combination leaves existing rows in place
                ' and appends.
                If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)
                ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                    DeleteRecordFromDB(TableNameDB, True)
                    DeleteRecordFromDB("shiptoaddressret", True)
                End If
                ' The connection is opened only after the response has been parsed, so a failed
                ' connection discards the parsed list.
                If Not OpenDatabaseConnection() Then
                    glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' gtotalRecord is overwritten with the parsed count, replacing the count
                ' QuickBooks reported, before sending starts.
                gtotalRecord = customerList.Count
                gRecordSent = 0
                SendResponseToDatabase(customerList)
                Return True
            End If
            ' ---------- Go there is no record to update.
ProceedWithNoFieldDowloaded:
            ' This label is reached both when gRetCount is "0" and when the status is anything
            ' other than "0" or "-1". Both message branches return True, so Populate reports
            ' success in those cases.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If
            glog.LogEntry(gWarning, "Could not populate Customer Table. " & gStatusMessage, gMyName, False)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Refreshes the table by first fetching ListIDs with
    ''' SendRequestToQB_RefreshOperation_GetListID, then passing the records to
    ''' RefreshByListIDMultiThreat. It has the same shape as PopulateByListID, and a "no matching
    ''' object" reply returns False here where Populate returns True.
    ''' </summary>
    Public Function RefreshByListID() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing By ListID Customer Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing By ListID Customer Table.")
            gRecordSent = 0
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying ListID from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            SendRequestToQB_RefreshOperation_GetListID(TableNameQB, EnumTableName)
            If gResponse = "" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "RefreshByListID", gStatusMessage, gIDKEYUpdating)
                Return False
            End If
            ' gStatusCode is read only after GetAttributes has set it from the ListID response.
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                Return False
            End If
            If gStatusCode = "0" Then
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' RefreshByListIDMultiThreat is declared As Object, so the Boolean it carries is
                ' converted back on return.
                Return RefreshByListIDMultiThreat()
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gError, "Error RefreshByListID  Customer   Table. " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, "RefreshByListID", gStatusMessage, gIDKEYUpdating)
                End If
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error RefreshByListID Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshByListID", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Populate the Customer table record by record using the ListID
    ''' </summary>
    ''' <returns></returns>
    Public Function PopulateByListID() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating By ListID Customer Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating By ListID Customer Table.")
            gRecordSent = 0
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying ListID from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The ListID response is checked by the same steps as in RefreshByListID, with
            ' "Populating" as the error context for an empty response.
            SendRequestToQB_GetListID(TableNameQB, EnumTableName)
            If gResponse = "" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                Return False
            End If
            If gStatusCode = "0" Then
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The ListIDs stay in the shared response state read by the threaded routine, so
                ' the order of the calls above matters.
                Return PopulateByListIDMultiThreat()
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gError, "Error PopulateByListID  Customer   Table. " & gStatusMessage, gMyName, False)
                    NewError(TableNameQB, "PopulateByListID", gStatusMessage, gIDKEYUpdating)
                End If
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error PopulateByListID Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateByListID", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refresh the Customer table: records are read from quick book on a thread and sent to the database
    ''' </summary>
    ''' <returns></returns>
    Private Function RefreshByListIDMultiThreat() As Object
        ' The loop below ends once the reader thread has finished and the queue is empty, or on
        ' cancellation or an exception.
        mCustomerParsedQueue = New Queue(Of List(Of Customer))
        Try
            ' Both queues are replaced before the reader thread starts, so lists left over from an
            ' earlier run are never sent.
            mResponseQueue = New Queue(Of String)
            mRecordCount = 0
            customerList = New List(Of Customer)
            Dim threadQB As Thread
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reader thread starts before the database connection is opened; if the connection
            ' fails, the thread is aborted and the method returns False.
            threadQB = New Thread(AddressOf GetRecordsFromQbByListID)
            threadQB.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error RefreshByListIDMultiThreat Customer Table. NO database connection.", gMyName, False)
                threadQB.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            Do
                ' IsAlive is read at the top of each pass, before the queue is checked. A list
                ' queued just before the thread ends is therefore still seen, and the loop exits
                ' only when the queue is empty and the reader had already finished when the pass
                ' began.
                Dim readerDone As Boolean = Not threadQB.IsAlive
                If gCancel Then
                    threadQB.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' When the queue is empty and the reader is still running, the loop goes straight
                ' round again with no wait.
                If mCustomerParsedQueue.Count > 0 Then
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        threadQB.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Only the Dequeue runs under the lock; the Count check above is made without
                    ' it.
                    SyncLock mCustomerParsedQueue
                        customerList = mCustomerParsedQueue.Dequeue()
                    End SyncLock
                    SendResponseToDatabase(customerList)
                    ' Each dequeued list is replaced after sending, so the next pass never resends
                    ' it.
                    customerList = New List(Of Customer)
                ElseIf readerDone Then
                    Exit Do
                End If
            Loop
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block RefreshByListIDMultiThreat Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshByListIDMultiThreat", ex.Message, "")
            ' On an exception the error is logged, recorded with NewError and then traced, and the
            ' method returns False.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

End Class ''' <summary>
         ''' end of the partial class
         ''' </summary>
