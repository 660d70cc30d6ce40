''' <summary>
''' Moves QuickBooks Account records between QuickBooks and a relational database, in both
''' directions. The read paths send a query, check gResponse and gStatusCode, and parse AccountRet
''' nodes through WalkAccountQueryRs and WalkAccountRet into accountList. They then hand that list
''' to SendResponseToDatabase, which picks the writer for the configured database type. UpdateQB
''' reads rows marked for refresh, update, add or delete, puts parents before children, and sends
''' each row to RefreshRecords, DeleteRecords, AddRecords or ModRecords. All these steps share
''' module-level globals such as gResponse, gStatusCode, gCancel and the record counters, so each
''' send must be followed by its attribute call before the status is read.
''' </summary>
Public Class Accounts
    ''' <summary>
    ''' Working list shared by every read path. Each public read method, and each single-record
    ''' refresh, add or modify, replaces it with a new list before parsing. After a call it
    ''' therefore holds only the records that call parsed. Because it is a public field, a caller
    ''' that keeps a reference to an older list keeps the older contents.
    ''' </summary>
    Public accountList As New List(Of Account)
    ''' <summary>
    ''' Rows read from the database for UpdateQB. It is rebuilt on each UpdateQB call, then rebuilt
    ''' again in hierarchy order so that parent accounts are sent to QuickBooks before their
    ''' sub-accounts.
    ''' </summary>
    Public accountListToUpd As New List(Of Account)

    ''' <summary>
    ''' Name used in QuickBooks requests, log text and error records. TableNameDB is the name passed
    ''' to the database helpers (delete, operation field, readers and table creation), while the SQL
    ''' text in the four writers names the account table directly.
    ''' </summary>
    Public Const TableNameQB As String = "Account"
    Public Const TableNameDB As String = "account"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Account
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True
#Region "Delegate Events"
    ''' <summary>
    ''' Raised with a short progress text before and after each QuickBooks round trip and before
    ''' each database row is written.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised with a running count and a total. The database writers pass gRecordSent and
    ''' gtotalRecord. DeleteRecords and AddRecords pass their own success counters against the
    ''' expected counts that UpdateQB reads from the table list.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a gCancel check trips. The method that raises it then returns or exits
    ''' without doing the remaining steps.
    ''' </summary>
    Public Event CancelEvent()
#End Region

#Region "Refresh Data From Database to QuickBooks: By TimeModified or Filter"

    ''' <summary>
    ''' Queries QuickBooks for all accounts with the given active status and returns them with
    ''' ChildrenAccountList filled in, without touching the database. Every failure path returns a
    ''' new empty list. Except for a cancel and a status of -1, each failure also puts a description
    ''' in errorMsg. ActiveStatus defaults to All.
    ''' </summary>
    Public Function GetAllAccounts(Optional ByVal ActiveStatus As Enumerations.qbActiveStatus = Enumerations.qbActiveStatus.All, Optional ByRef errorMsg As String = "") As List(Of Account)
        Try
            ' Reset so that the list holds only this query's accounts. WalkAccountQueryRs fills it
            ' below, and the same list object is what gets returned.
            accountList = New List(Of Account)
            Dim requestData As New List(Of String)

            'Get Data from QuickBooks Step 1: This object generates the request to QuickBooks with the correct QueryXML based Filters, sends the request, and gets the QuickBooks' response
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' First cancel check, before any request is built or sent. Returning here leaves
            ' errorMsg untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'Get Data from QuickBooks

            gXmlBuilder = New XMLBLDR
            ' A new builder holds one AccountQueryRq whose only filter is ActiveStatus. The
            ' enumeration code is turned into its XML tag through the global enumeration table.
            ' NewSendRequest sends the request, and its result becomes gResponse for every check
            ' that follows.
            With gXmlBuilder
                'Start Request section
                .NewClear()
                ' Opens the AccountQueryRq element. EndAggregate closes the same element name
                ' before the send, so the filter element sits inside it.
                .OpenAggregateOnly("AccountQueryRq", "", "", "")

                'Create the filter elements
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(Enumerations.EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))

                'Close the Aggregate for the Request
                .EndAggregate("AccountQueryRq")
                'Send Request
                gResponse = .NewSendRequest()
            End With
            ' The builder is replaced right after the send, so later users of gXmlBuilder get a
            ' new object rather than this query's request.
            gXmlBuilder = New XMLBLDR 'reset this aggregate
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Second cancel check, after the round trip. A cancel here drops the response
            ' unparsed.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Account)
            End If

            'Check if gResponse is not empty, otherwise return the error message
            If gResponse = "" Then
                ' An empty gResponse means the send returned nothing. errorMsg is built from the
                ' shared globals gError and gStatusMessage, as they stand after the send.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                Return New List(Of Account)
            End If
            ' GetAttributes runs before the status checks, because those checks read gStatusCode
            ' and gStatusMessage rather than the response text.
            GetAttributes(TableNameQB)
            'Check the gStatusCode and write the status message into the log file 
            If gStatusCode = "-1" Then
                ' For status -1 the message only goes to the log, and errorMsg is left as it came
                ' in.
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                Return New List(Of Account)
            End If

            'Process data only if gStatusCode=0, which means the Status is Ok                                                                                             
            If gStatusCode = "0" Then
                ' No response text is passed, so the parser reads gResponse from the send above.
                WalkAccountQueryRs(accountList)

                Dim copyParentList As New List(Of Account)
                ' copyParentList is assigned the same list object as accountList. The
                ' ChildrenAccountList values set below therefore land on the same Account objects
                ' that accountList holds, and those are what the caller receives.
                copyParentList = accountList
                ' For each account i, every account whose ParentRef_FullName equals i's FullName
                ' becomes a child of i, which is an n-by-n scan. Example: with Expenses,
                ' Expenses:Rent and Expenses:Rent:Office, Expenses gets [Expenses:Rent] and
                ' Expenses:Rent gets [Expenses:Rent:Office]. Only direct children are linked,
                ' because a grandchild's ParentRef_FullName names its own parent.
                For i As Integer = 0 To accountList.Count - 1
                    Dim tempList As New List(Of Account)
                    For Each acct As Account In accountList
                        If copyParentList.Item(i).FullName = acct.ParentRef_FullName Then
                            tempList.Add(acct)
                        End If
                    Next
                    ' A new tempList is built for every account, so an account with no children
                    ' gets an empty list rather than Nothing.
                    copyParentList.Item(i).ChildrenAccountList = tempList
                Next
                Return copyParentList
            Else
                ' Any status code other than -1 and 0, such as a warning code, ends here with
                ' errorMsg set and no accounts returned.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                Return New List(Of Account)
            End If
        Catch ex As Exception
            ' An exception in any step above returns an empty list, with the exception text in
            ' errorMsg. Nothing is written to the log on this path.
            errorMsg = "Account table. ErrorExceptionMessage: " & ex.Message
            Return New List(Of Account)
        End Try
    End Function

#End Region

#Region "Refresh Data From Database to QuickBooks: Only Active Accounts"

    ''' <summary>
    ''' Returns the active accounts from QuickBooks without writing to the database. It first asks
    ''' for the record count, and sends the account query only when that count is not "0". Failure
    ''' paths log and return accountList, which is empty at that point, except for status -1, which
    ''' returns a new empty list. The caller gets no error text.
    ''' </summary>
    Public Function GetActiveAccounts() As List(Of Account)
        'This function is to query only Active Account from QuickBooks
        Try
            ' Reset first, so that an early return hands back an empty list rather than the
            ' records from a previous call.
            accountList = New List(Of Account)
            Dim requestData As New List(Of String)

            'Get the total number of records
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return accountList
            End If

            ' The record count request runs first. gRetCount, read on the next line, decides
            ' whether the account query is sent at all.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.Account)

            ' A count of "0" skips the query. Control falls through to the status message check
            ' below, which logs either the no-match warning or an error, depending on the current
            ' gStatusMessage.
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Active Accounts...")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return accountList
                End If
                ' The single value ActiveOnly is passed as the ActiveStatus filter, so QuickBooks
                ' is asked for active accounts only. The tag name and value list go to the helper
                ' that builds and sends the request.
                requestData.Add("ActiveOnly")
                SendRequestToQB_WithTag(TableNameQB, "ActiveStatus", requestData)
                RaiseEvent StatusEvent("QuickBooks Queried: Active Accounts retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return accountList
                End If

                ' Unlike GetAllAccounts, an empty response is only logged here. The caller
                ' receives the still-empty accountList.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                    Return accountList
                End If

                ' GetAttributes must run before the status checks, because they read gStatusCode
                ' and gStatusMessage rather than the response text.
                GetAttributes(TableNameQB)
                ' Check the gStatusCode if it's equal to -1 the request won't be processed 
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                    Return New List(Of Account)
                End If

                'Process data only if gStatusCode=0, this means the Status is Ok  
                If gStatusCode = "0" Then
                    ' Only status 0 parses and returns. Any other code leaves this If and reaches
                    ' the message check below.
                    WalkAccountQueryRs(accountList)
                    Return accountList
                End If
            End If

            ' The exact no-match text is logged as a warning and any other message as an error.
            ' Both branches return accountList, which is empty on every path that reaches this
            ' point.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Account is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return accountList
            Else
                glog.LogEntry(gError, "Error GetActiveAccounts Account Table. " & gStatusMessage, gMyName, False)
                Return accountList
            End If

        Catch ex As Exception
            ' Exceptions are logged and also recorded through NewError, and then whatever
            ' accountList holds is returned.
            glog.LogEntry(gError, "Error GetActiveAccounts Account  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetActiveAccounts", ex.Message, "")
            Return accountList
        End Try

    End Function


#End Region

#Region "Data Population: Populating from QuickBooks into the Database"
    ''' <summary>
    ''' Loads every account that QuickBooks returns into the database table, optionally clearing or
    ''' recreating the table first. It returns False on a cancel, an empty response, status -1, a
    ''' failed connection or an exception. It returns True otherwise, including when QuickBooks
    ''' reports another non-zero status such as no matching records.
    ''' </summary>
    Public Function Populate() As Boolean
        'This function doesn't check for Parent / Child Relations
        Try
            glog.LogEntry(gInfo, "Populating Account Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Account Table.")
            ' gRecordSent is reset here and again just before the write, so RecordEvent counts
            ' only this table's rows.
            gRecordSent = 0
            ' A new list, so that rows from an earlier call are not written again.
            accountList = New List(Of Account)

            'Get Data from QuickBooks Step 1: This object generates the request to QuickBooks with the correct QueryXML based Filters, sends the request, and gets the QuickBooks' response
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'QuickBooks Request
            SendRequestToQB(TableNameQB, Enumerations.qbTableName.Account)

            ' The request helper above leaves its answer in gResponse, which the checks below
            ' read.
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check if gResponse is not empty
            If gResponse = "" Then
                ' An empty response is logged with the current gStatusMessage, and the populate
                ' run reports failure.
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' GetAttributes fills the status globals that the next two checks read.
            GetAttributes(TableNameQB)
            ' Check the gStatusCode if it's equal to -1 the request won't be processed 
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'Process data only if gStatusCode=0, this means the Status is Ok  
            If gStatusCode = "0" Then
                'Add into the Trace file the Tablename that had at least one record
                TracePopulateSave(TableNameQB, "")

                ' Parsing comes after the trace call, so the table is traced even if no AccountRet
                ' parses.
                WalkAccountQueryRs(accountList)

                'Send the List to the database

                RaiseEvent StatusEvent("Sending records to database")
                ' Last cancel point before the table may be cleared. A cancel here leaves the
                ' existing rows untouched.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' gtotalRecord and gRecordSent are the total and running count that each writer
                ' passes to RecordEvent. For example, 40 parsed accounts produce events 1 of 40
                ' through 40 of 40.
                gtotalRecord = accountList.Count
                gRecordSent = 0

                'If the Append option is set as "del", we recreate the table if the option CreateTablesFromScratch = True
                'IF the Append option is set as "del", we delete data only if the option CreateTablesFromScratch = False
                If gAppendData = "del" And gCreateTablesFromScratch = True And gTableHasRecords = False Then
                    ' With append mode "del" and gTableHasRecords False, the table is recreated
                    ' when CreateTablesFromScratch is on, or emptied through DeleteRecordFromDB
                    ' when it is off. Any other append mode, or gTableHasRecords True, leaves the
                    ' existing rows in place.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If

                ' The connection is opened after clearing and before writing. A failure raises
                ' CancelEvent and returns False with no rows written, even if the table was
                ' already cleared.
                If OpenDatabaseConnection() = False Then
                    glog.LogEntry(gError, "Error Populating Account Table. NO database connection.", gMyName, False)
                    'Cancel requested
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Send Account Table information to the database
                SendResponseToDatabase(accountList)

                ' True here means the rows were handed to the writer. Per-row write failures are
                ' logged and recorded inside the writers and do not change this result.
                Return True
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Account is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    ' A no-match status still counts as success, so an empty Account list in
                    ' QuickBooks does not fail the populate run.
                    Return True
                Else
                    ' Any other non-zero status is logged as a warning, not an error, and also
                    ' returns True.
                    glog.LogEntry(gWarning, "Could not populate Account Table. " & gStatusMessage, gMyName, False)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and recorded under the "Populating" step and return False.
            glog.LogEntry(gError, "Error Populating Account  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try

    End Function

#End Region

#Region "Data Population: Refresh from QuickBooks to the Database"

    ''' <summary>
    ''' Brings the database up to date with accounts changed in QuickBooks. It first applies list
    ''' deletions, then sends the refresh query and writes the returned accounts through
    ''' SendResponseToDatabase. It returns True only when status 0 came back and the rows were
    ''' handed to the writer. Unlike Populate, it neither clears the table nor opens a connection
    ''' itself.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Account Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Account Table.")
            ' Resets the running count that the writers report through RecordEvent.
            gRecordSent = 0
            accountList = New List(Of Account)

            'Refresh From records into the Database

            'Get Data from QuickBooks Step 1: This object generates the request to QuickBooks with the correct QueryXML based Filters, sends the request, and gets the QuickBooks' response
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Checked before the deletions are handled, so a cancel here changes nothing in the
            ' database.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Handles the List Deleted Object
            HandlesDeletedListFromQB()

            'Request to QB: Make sure to not pass the last ListID
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.Account)

            ' Deletions are handled before the changed-record query. HandlesDeletedListFromQB
            ' catches its own errors, so a failure there still lets the refresh go ahead.
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check if gResponse is not empty
            If gResponse = "" Then
                ' An empty response is logged and reported as failure, the same as in Populate.
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Fills the status globals that the following checks read.
            GetAttributes(TableNameQB)
            ' Check the gStatusCode if it's equal to -1 the request won't be processed 
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Account: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'Process data only if gStatusCode=0, this means the Status is Ok  
            If gStatusCode = "0" Then
                'Add into the Trace file the Tablename that had at least one record
                TraceRefreshSave(TableNameQB)

                ' Parses gResponse from the refresh request into accountList.
                WalkAccountQueryRs(accountList)

                'Send the List to the database

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sets the total and running count used by the writer's RecordEvent.
                gtotalRecord = accountList.Count
                gRecordSent = 0

                'Send Refresh results to the database
                SendResponseToDatabase(accountList)

                ' Returns True once the rows were handed to the writer. Per-row failures are
                ' logged inside the writer.
                Return True
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    ' A no-match status is logged as information and returns False, the same value
                    ' as a failure.
                    glog.LogEntry(gInfo, "Account table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                ElseIf gStatusMessage = "Account table. A query request did not find a matching object in QuickBooks" Then
                    'No records to refresh
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    ' The form of the message with the table name in front is also logged as
                    ' information and returns False.
                    Return False
                Else
                    ' Any other non-zero status is logged as an error.
                    glog.LogEntry(gError, "Error Refreshing Account table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Account table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Asks QuickBooks for deleted Account list entries and applies the result in two optional
    ''' steps. When gDeleteDeletedRecordsFromDatabase is True, it deletes matching rows from the
    ''' database table. When gSendDeletedRecordsToDatabase is True, it writes each deleted entry to
    ''' the ListDeleted table. Results arrive in gListDeletedRetList, and only status 0 acts on
    ''' them. Exceptions are logged and recorded but not thrown to the caller.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.Account)

            GetAttributesListDeleted()

            ' Only status 0 acts on the results. A non-zero status makes this step do nothing,
            ' without any log entry.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' _Success is passed to each delete and read afterwards. A log entry with the
                    ' deleted record's details is written only when it is True after the call.
                    Dim _Success As Boolean = True
                    For Each listDeletedRet As ListDeletedRet In gListDeletedRetList
                        DeleteListRecordFromDB(TableNameDB, listDeletedRet.ListID, _Success)
                        If _Success = True Then
                            glog.LogEntry(gInfo, listDeletedRet.PrintData(), "ListDeleted", False)
                        End If
                    Next
                End If

                'Send Data to the database ListDeleted Table
                If gSendDeletedRecordsToDatabase = True Then
                    ' This runs independently of the database delete above, so a deleted entry can
                    ' be recorded even when the account row is kept.
                    For Each listDeletedRet As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(listDeletedRet)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Account table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Data Updating: Updating from Database to QuickBooks"

    ''' <summary>
    ''' Pushes pending database changes for the account table to QuickBooks. It gathers the rows
    ''' flagged for refresh, update, add and delete into accountListToUpd, reorders them by depth in
    ''' the hierarchy, and runs the matching operation for each row. Each row gets a request ID
    ''' counting up from 1. A failure in one row is logged and the loop goes on. A cancel returns
    ''' False; otherwise True is returned once every row has been tried, whatever each row's
    ''' outcome.
    ''' </summary>
    Function UpdateQB() As Boolean
        Dim requestID As Integer = Nothing
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Account table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Account table.")
            gRecordSent = 0
            ' Request IDs start at 1 and go up by one per row, even when a row fails or matches
            ' none of the four operations. Each request built in this run therefore carries a
            ' distinct ID.
            requestID = 1
            ' These lists pair each sent request XML, and its answer, with the row's ListID. They
            ' are rebuilt for every run and filled by the operation methods.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            accountListToUpd = New List(Of Account)
            'Getting the Rows to Refresh from QuickBooks 
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' Each of the four readers may be Nothing. Each row becomes an Account through
            ' SetDataFromDB, and its Operation value later decides the dispatch. The reader is
            ' closed before the next one is stored in the same shared field.
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempAccount As New Account
                    tempAccount.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(tempAccount)
                End While
                dataReaderObject.Close()
            End If

            'Getting the Rows to Update to QuickBooks 
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' Update rows are appended after the refresh rows. Their relative order is lost anyway
            ' when the list is regrouped by depth.
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempAccount As New Account
                    tempAccount.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(tempAccount)
                End While
                dataReaderObject.Close()
            End If

            'Getting the Rows to Add to QuickBooks 
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' This cancel check sits between fetching the add reader and reading it, so the reader
            ' is closed here before returning.
            If gCancel Then
                If dataReaderObject IsNot Nothing Then dataReaderObject.Close()
                RaiseEvent CancelEvent()
                Return False
            End If

            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempAccount As New Account
                    tempAccount.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(tempAccount)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Getting the Rows to Delete from QuickBooks 
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Delete rows are read last, but after regrouping they run in the same depth order as
            ' every other row.
            If dataReaderObject IsNot Nothing Then
                While (dataReaderObject.Read())
                    Dim tempAccount As New Account
                    tempAccount.SetDataFromDB(dataReaderObject)
                    accountListToUpd.Add(tempAccount)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get the number of records to be Added, Updated, Deleted, and Refreshed
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            'Updating the accountListToUpd to order the records update
            Dim AcctList1 As New List(Of Account)
            Dim AcctList2 As New List(Of Account)
            Dim AcctList3 As New List(Of Account)
            ' Rows go into three buckets by parent reference. No parent reference, or a
            ' ParentRef_ListID without a ParentRef_FullName, goes to AcctList1; a parent full name
            ' with no colon goes to AcctList2; one with a colon goes to AcctList3. Example:
            ' Utilities (no parent) goes to 1, Utilities:Water (parent Utilities) to 2,
            ' Utilities:Water:Meter (parent Utilities:Water) to 3, and any deeper account also to
            ' 3.
            For Each acct As Account In accountListToUpd
                If acct.ParentRef_FullName <> "" Or acct.ParentRef_ListID <> "" Then
                    If acct.ParentRef_FullName <> "" Then
                        If acct.ParentRef_FullName.Contains(":") Then
                            AcctList3.Add(acct) 'Sublevel 2 accounts
                        Else
                            AcctList2.Add(acct) 'Sublevel 1 accounts. Secondary child
                        End If
                    Else
                        AcctList1.Add(acct) 'Parent. Top Prio Record
                    End If
                Else
                    AcctList1.Add(acct) 'Parent. Top Prio Record
                End If
            Next
            ' The list is rebuilt in bucket order, keeping the order within each bucket. A new
            ' top-level account is therefore sent before a child that names it as parent.
            accountListToUpd = New List(Of Account)
            'AcctList1 first, then AcctList2, then AcctList3
            For Each acct As Account In AcctList1
                accountListToUpd.Add(acct)
            Next
            For Each acct As Account In AcctList2
                accountListToUpd.Add(acct)
            Next
            For Each acct As Account In AcctList3
                accountListToUpd.Add(acct)
            Next

            For Each acct As Account In accountListToUpd
                Try
                    'Print Fields Values
                    If gAddExtraLoggingToSDKCore = True Then
                        ' Extra logging prints the row's field values before anything is sent.
                        acct.PrintFieldsValues()
                    End If
                    ' gIDKEYUpdating and gUserData pass this row to the operation methods.
                    ' RefreshRecords queries by gIDKEYUpdating, error records are tagged with it,
                    ' and gUserData is copied onto any record written back so the database's
                    ' UserData value is kept.
                    gIDKEYUpdating = acct.ListID
                    gUserData = acct.UserData
                    'DELETING RECORD IN QUICKBOOKS
                    If acct.Operation = "delete" Then
                        ' The four checks are separate Ifs on exact values. A row whose Operation
                        ' matches none of them runs nothing, but still uses up a request ID.
                        DeleteRecords(acct)
                    End If

                    'ADDING RECORD TO QUICKBOOKS FROM DATABASE
                    If acct.Operation = "add" Then
                        AddRecords(acct, requestID)
                    End If

                    'MODIFYING RECORD IN QUICKBOOKS FROM DATABASE
                    If acct.Operation = "update" Then
                        ModRecords(acct, requestID)
                    End If

                    'REFRESHING RECORD FROM QUICKBOOKS TO LOCAL DATABASE (ONE RECORD BY ID)
                    If acct.Operation = "refresh" Then
                        RefreshRecords(acct)
                    End If

                    requestID = requestID + 1
                Catch ex As Exception
                    ' The ID also advances when the row throws, so the next row does not reuse it.
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Account table. ListID:" & acct.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, acct.ListID)
                    ' Continue For skips the cancel check below for this row. The next row's
                    ' operation method checks gCancel itself before sending anything.
                    Continue For
                End Try
                'Cancel requested
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Add to the Trace file the Tablename that had at least one record
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' The outer Catch closes a reader left open by a failure while rows were being read.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Account table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

#Region "Operation Add, Modify, and Delete Records"

    ''' <summary>
    ''' Re-reads one account from QuickBooks by gIDKEYUpdating, writes it to the database and sets
    ''' that row's Operation field to "Refreshed". The _tempAccount argument appears only in the
    ''' exception log text; the ListID queried is the global one. A response without an error
    ''' severity but with no AccountRet makes First throw, and the Catch logs that and records it
    ''' with NewError.
    ''' </summary>
    Private Sub RefreshRecords(_tempAccount As Account)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Builds and sends a query for the one ListID held in gIDKEYUpdating.
            SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Account, gIDKEYUpdating)
            ' Fills gStatusSeverity and gStatusMessage, which the next check reads.
            GetAttributes(TableNameQB)
            ' Process the response only if the Status is not an Error and the response is not empty
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' A new list keeps this single-record response from mixing with earlier results in
                ' the shared field.
                accountList = New List(Of Account)
                WalkAccountQueryRs(accountList, gResponse)
                ' WalkAccountRet sets no UserData, so the value read from the database row is
                ' copied onto the parsed record before it is written.
                accountList.First.UserData = gUserData

                'Send Account table information to the database
                SendResponseToDatabase(accountList)

                'Setting Operation Column in the Database to Result
                gOperationResult = "Refreshed"
                ' The Operation field is looked up by the ListID in the returned record, which is
                ' the ListID of the row just written.
                SetOperationFieldListID(TableNameDB, accountList.First.ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Account is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                End If
                ' The error log entry and NewError run for every failure, including the no-match
                ' case, which also gets the warning above.
                glog.LogEntry(gError, "Error Refreshing database Account Table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one account from QuickBooks by ListID and, when gRefreshDatabase is True, removes
    ''' the matching database row. In trial mode it only logs a warning and returns. Request and
    ''' response XML are stored per ListID. A success advances gRecordDeleted and raises
    ''' RecordEvent. A failure records an error and marks the row "Error" only when
    ''' gSetOperationFieldToResult is True.
    ''' </summary>
    Private Sub DeleteRecords(_tempAccount As Account)
        Try
            ' The trial check comes before any status event or request, so nothing reaches
            ' QuickBooks in trial mode.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' gStatusCode, gResponse and gResponseQBError, read below, are the shared globals as
            ' they stand after this call.
            DeleteListRecordFromQB(_tempAccount.ListID, TableNameQB)

            'To send to the VBs Response file with a Tuple list
            gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
            ' The response entry joins gResponse and gResponseQBError, so an error text from
            ' QuickBooks is kept even when the response body is empty.
            gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' RecordEvent reports the running count of successful deletes against
                ' gRecordDeleteCount from UpdateQB. For example, the third success of five raises
                ' 3 and 5.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                'Successfully Deleted on QuickBooks
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempAccount.ListID, gMyName, False)

                If gRefreshDatabase = True Then
                    'Running Delete Records From DB by ListID
                    DeleteListRecordFromDB(TableNameDB, _tempAccount.ListID, False)
                    ' The local row is removed only after QuickBooks confirmed the delete, so a
                    ' failed QuickBooks delete leaves the database row in place.
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempAccount.ListID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without gRefreshDatabase the database row stays as it was, and its Operation
                    ' field is not changed on success.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' The error is recorded under gIDKEYUpdating, which UpdateQB set to this row's
                ' ListID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Account. Record: " & _tempAccount.ListID & ". " & gStatusMessage, gMyName, False)

                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                End If

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one account in QuickBooks from a database row. It checks the required fields, builds
    ''' the AccountAddRq between a header and a footer, sends it and reads the AddRs status. On
    ''' success it either replaces the local row with the record QuickBooks returned (when
    ''' gRefreshDatabase is True) or only marks the row "Added". Every path that sends, or fails a
    ''' check, stores the request and response XML under the row's ListID.
    ''' </summary>
    Private Sub AddRecords(_tempAccount As Account, _requestID As Integer)
        Try
            Dim errorMsg As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            errorMsg = ""
            'Check only Required Fields before Sending the Payload, otherwise it will generate the AppError of 3100

            errorMsg = _tempAccount.CheckBeforeSend_AddRq()
            ' An empty result from CheckBeforeSend_AddRq means the required fields are present.
            ' Otherwise nothing is built or sent, and the Else branch records the message.
            If errorMsg = "" Then
                ' The header carries _requestID, which ties this request to the row's position in
                ' UpdateQB's loop.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'Do the Fields in the db have data? If so generate the xml
                errorMsg = _tempAccount.BuildXml_AddRq()
                If errorMsg <> "" Then
                    ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                    ' error) ends the add here. Nothing is sent, and the row is marked as a failed
                    ' add.
                    gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, errorMsg))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If

                'Add Footer to the Xml
                BuildXmlTableFooterAddRq(TableNameQB)

                'Send the Request
                gResponse = gXmlBuilder.NewSendRequest()

                'Trace AddRq Response Info
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult is first set from the response: "Error" when QuickBooks
                ' returned error text, the severity otherwise. The success and failure branches
                ' below set it again before storing it in the Operation field.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'To send to the VBs Response file with a Tuple list
                gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, gResponse & gResponseQBError))

                'Only for the Records that are successfuly created by QuickBooks
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded counts the adds QuickBooks accepted and is reported against
                    ' gRecordAddCount.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        'First, Deleting the record to be added to avoid inexistent Primary Key error in the next statment 
                        DeleteListRecordFromDB(TableNameDB, _tempAccount.ListID, False)
                        'Refreshing only the added record
                        accountList = New List(Of Account)
                        ' The add response is parsed with _AddRs True, which makes the parser look
                        ' for AccountAddRs. The returned record, holding the values QuickBooks
                        ' sent back, is what gets written.
                        WalkAccountQueryRs(accountList, gResponse, True)
                        ' As in RefreshRecords, the database UserData is copied onto the parsed
                        ' record, because the parser sets none.
                        accountList.First.UserData = gUserData

                        'Send Account table information to the database
                        SendResponseToDatabase(accountList)

                        'Setting Operation Column in the Database to Result
                        gOperationResult = "Added"
                        ' The Operation field is looked up by the ListID in the returned record,
                        ' which is the key of the row just inserted.
                        SetOperationFieldListID(TableNameDB, accountList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        'Setting Operation Column in the Database to Result
                        If gSetOperationFieldToResult = True Then
                            ' Without a database refresh, the row is marked "Added" only when
                            ' gSetOperationFieldToResult is True.
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                        End If
                    End If
                Else
                    ' A rejected add marks the row "Error" whatever gSetOperationFieldToResult
                    ' holds, unlike the failed-check branch below.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Account. " & gStatusMessage, gMyName, False)

                    'Setting Operation Column in the Database to Result
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                'To send to the VBs Response file with a Tuple list
                gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                ' The check message is stored as the response entry, so the stored pair shows why
                ' nothing was sent.
                gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, errorMsg))

                glog.LogEntry(gError, "Account table. ListID: " & _tempAccount.ListID & ". " & "Error . " & errorMsg, gMyName, False)

                NewError(TableNameQB, "AddRecords", errorMsg, gIDKEYUpdating)

                'Setting Operation Column in the Database to Result
                If gSetOperationFieldToResult = True Then
                    ' A failed check marks the row only when gSetOperationFieldToResult is True.
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                End If

                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            ' An exception is logged with the row's ListID and recorded under gIDKEYUpdating. The
            ' Operation field is not changed on this path.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies one account in QuickBooks from a database row. While QuickBooks answers status
    ''' 3200, it resends using the EditSequence taken from that answer. After the loop it stores the
    ''' request and response and counts accepted modifies in gRecordUpdated. It then either writes
    ''' the returned record back (when gRefreshDatabase is True) or marks the row "Updated";
    ''' rejected modifies are recorded and marked "Error".
    ''' </summary>
    Private Sub ModRecords(_tempAccount As Account, _requestID As Integer)
        Try
            Dim errorMsg As String
            Dim errorMsg2 As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Check only Required Fields before Sending the Payload, otherwise it will generate the AppError of 3100
            errorMsg = ""
            errorMsg2 = ""
            ' errorMsg2 holds the pre-send check result and errorMsg the XML build result, so the
            ' Else branch below reports only a failed check.
            errorMsg2 = _tempAccount.CheckBeforeSend_ModRq()

            If errorMsg2 = "" Then
                ' Each pass rebuilds the whole request, from header to footer, out of
                ' _tempAccount, so an EditSequence refreshed in the previous pass goes into the
                ' resend. The loop ends on any status other than 3200.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    errorMsg = _tempAccount.BuildXml_ModRq()
                    If errorMsg <> "" Then
                        ' BuildXml_ModRq has logged and recorded the error; the row is marked as
                        ' a failed modify and nothing is sent.
                        gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, errorMsg))
                        gOperationResult = "Error"
                        SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                        RaiseEvent StatusEvent("Error parsing record from database...")
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    ' The send replaces gResponse, and the status read next belongs to this pass.
                    gResponse = gXmlBuilder.NewSendRequest()

                    'Trace ModRq Response Info and Filling the Record Information with the Updated Record
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode <> "3200" Then 'This is the Error for the TimeModified not matching the TimeModified from QuickBooks
                        Exit Do
                    Else
                        'Refreshing the EditSequence to update
                        Dim _AccountListToAddEditSequence As New List(Of Account)
                        ' The 3200 answer is parsed as an AccountModRs, and its first AccountRet
                        ' supplies the current EditSequence. If the answer holds no AccountRet,
                        ' First throws and the outer Catch ends the modify.
                        WalkAccountQueryRs(_AccountListToAddEditSequence, gResponse, False, True)
                        _tempAccount.EditSequence = _AccountListToAddEditSequence.First.EditSequence
                    End If
                Loop

                ' gOperationResult is set from the final pass's response, and the branches below
                ' set it again before storing it.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                'To send to the VBs Response file with a Tuple list
                gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                ' The stored pair holds the final pass only. Requests answered with 3200 in
                ' earlier passes are not kept.
                gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, gResponse & gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Count the modify requests QuickBooks accepted
                    gRecordUpdated = gRecordUpdated + 1
                    ' gRecordUpdated counts accepted modifies. With gRefreshDatabase, the record
                    ' from the ModRs response replaces the row's values, including the
                    ' EditSequence QuickBooks returned, through the same writer the populate run
                    ' uses.
                    If gRefreshDatabase = True Then
                        'Running Modified Records From QuickBooks to Local Database
                        accountList = New List(Of Account)
                        ' _ModRs True makes the parser look for AccountModRs instead of
                        ' AccountQueryRs.
                        WalkAccountQueryRs(accountList, gResponse, False, True)
                        ' The parser sets no UserData, so the database value is copied onto the
                        ' parsed record before the write.
                        accountList.First.UserData = gUserData

                        'Send Account table information to the database
                        SendResponseToDatabase(accountList)

                        'Setting Operation Column in the Database to Result
                        gOperationResult = "Updated"
                        SetOperationFieldListID(TableNameDB, accountList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        'Setting Operation Column in the Database to Result
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Updated"
                            SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                        End If
                    End If
                Else
                    ' As in AddRecords, a rejected modify marks the row "Error" whatever
                    ' gSetOperationFieldToResult holds.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Account. " & gStatusMessage, gMyName, False)

                    'Setting Operation Column in the Database to Result
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'To send to the VBs Response file with a Tuple list
                gRequestXmlList.Add(Tuple.Create(_tempAccount.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempAccount.ListID, errorMsg2))

                glog.LogEntry(gError, "Account table. ListID: " & _tempAccount.ListID & ". " & "Error . " & errorMsg2, gMyName, False)

                ' A failed pre-send check marks the row only when gSetOperationFieldToResult is
                ' True.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempAccount.ListID)
                End If

                NewError(TableNameQB, "ModRecords", errorMsg2, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' An exception is logged with the row's ListID and recorded. The Operation field is
            ' not changed on this path.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Account table. ListID:" & _tempAccount.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#End Region

#Region "Send and Handles Responses Data To Database"

    ''' <summary>
    ''' Hands the list to the writer for gDatabaseSchema.DbType. Azure goes through the SQL
    ''' Server writer and oConnSQL. Any other type writes nothing and logs nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase(_accountList As List(Of Account))
        Try
            ' The type is read on every call, so each single-record write in AddRecords,
            ' ModRecords and RefreshRecords follows the current setting.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_accountList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_accountList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_accountList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_accountList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_accountList)
            End Select
        Catch ex As Exception
            ' Exceptions that escape a writer are logged here, without a NewError entry.
            glog.LogEntry(gError, "Error Sending Account Response to database. " & ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each account to an Access table through oConnAccess. It updates the row with the same
    ''' ListID when the lookup finds one, and inserts a new row otherwise. Statements are built
    ''' column by column from the non-empty fields. OleDb parameters are added in the same order as
    ''' their placeholders, because OleDb binds Access parameters by position, not by name. A
    ''' failure on one row is logged with the SQL text and recorded through NewError, and the loop
    ''' goes on.
    ''' </summary>
    Private Sub AccessPopulate(_accountList As List(Of Account))
        Dim SQL As String = ""
        Dim UpdateSQL As String = ""
        Dim FieldList As String = ""
        Dim ValueList As String = ""
        ' CountRecordsToDB holds ExecuteScalar's boxed count as an Object, and is compared with 0
        ' through late binding. It is declared once for the whole list.
        Dim CountRecordsToDB As Object = 0

        For Each acct As Account In _accountList
            Try
                ' Checked before each row, so a cancel stops between rows and leaves the earlier
                ' rows written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent continues the count set by the caller, so RecordEvent shows progress
                ' across the whole list.
                gRecordSent = gRecordSent + 1
                UpdateSQL = ""

                RaiseEvent StatusEvent("Sending to database: Account")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'For UserData Support we need to first count if the record is already into the database 
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup runs when UserData is supported, when the append mode is empty,
                    ' or when the table already had rows. Otherwise it is skipped;
                    ' CountRecordsToDB starts at 0, so without a lookup the first row takes the
                    ' insert branch.
                    SQL = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(SQL, oConnAccess)
                    ' If(acct.ListID, "") turns a Nothing ListID into an empty string, so the
                    ' parameter always has a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(acct.ListID, ""))
                    CountRecordsToDB = commandAccess.ExecuteScalar()
                End If

                ' A count above zero takes the UPDATE branch. Some fields are always written and
                ' set to DBNull when empty: the parent references, account type, account and bank
                ' numbers, Desc, cash flow classification, special account type and currency
                ' references. The others are written only when non-empty. So an empty Balance
                ' keeps the stored value, while an empty ParentRef_FullName clears the column, as
                ' when an account becomes top-level.
                If CountRecordsToDB > 0 Then
                    UpdateSQL = "UPDATE account Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If acct.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. That sends this
                            ' row to the Catch with nothing written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            ' TimeCreated is the first assignment in the SET list and has no
                            ' leading comma. Every later assignment starts with one; when
                            ' TimeCreated is empty, that comma is removed before the WHERE.
                            UpdateSQL = UpdateSQL & "TimeCreated =@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            UpdateSQL = UpdateSQL & ",Name=@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            UpdateSQL = UpdateSQL & ",FullName=@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" and "false" in any letter case.
                            ' Other text throws, and the Catch skips this row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            UpdateSQL = UpdateSQL & ",IsActive=@IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_ListID=@ParentRef_ListID"
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_FullName=@ParentRef_FullName"
                        If acct.Sublevel <> "" Then
                            ' Int32.Parse turns Sublevel into a number. Text that is not numeric
                            ' throws and ends this row.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            UpdateSQL = UpdateSQL & ",Sublevel=@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                        Else
                            .Parameters.AddWithValue("@AccountType", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountType=@AccountType"
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountNumber=@AccountNumber"
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                        Else
                            .Parameters.AddWithValue("@BankNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",BankNumber=@BankNumber"
                        If acct.Desc <> "" Then
                            ' The column is written [Desc] in brackets because DESC is an SQL
                            ' keyword. The parameter name @FooDesc only needs to be distinct,
                            ' since OleDb binds by position.
                            .Parameters.AddWithValue("@FooDesc", acct.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",[Desc]=@FooDesc"

                        If acct.Balance <> "" Then
                            ' Convert.ToDecimal parses with the current culture, so a Balance such
                            ' as 1234.56 is read with the machine's decimal separator.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            UpdateSQL = UpdateSQL & ",Balance=@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            UpdateSQL = UpdateSQL & ",TotalBalance=@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                        Else
                            .Parameters.AddWithValue("@CashFlowClassification", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CashFlowClassification=@CashFlowClassification"
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                        Else
                            .Parameters.AddWithValue("@SpecialAccountType", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",SpecialAccountType=@SpecialAccountType"
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            UpdateSQL = UpdateSQL & ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            UpdateSQL = UpdateSQL & ",TaxLineID=@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            UpdateSQL = UpdateSQL & ",TaxLineName=@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        UpdateSQL = UpdateSQL.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        ' @ListID is added last because its placeholder is the last one in the
                        ' statement, in the WHERE clause.
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            UpdateSQL = UpdateSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL

                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated counts each UPDATE that ran, whether or not it changed a row.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'This record is not in the Database, it is added
                    FieldList = ""
                    ValueList = ""
                    ' INSERT branch. ListID goes first with no leading comma, and every later
                    ' column adds one, so FieldList and ValueList stay aligned. Example: an
                    ' account with only ListID, Name and FullName gives INSERT INTO account (
                    ' ListID,Name,FullName ) VALUES ( @ListID,@Name,@FullName ).
                    UpdateSQL = "INSERT INTO account ( "

                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            FieldList = FieldList & "ListID"
                            ValueList = ValueList & "@ListID"
                        End If
                        If acct.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            FieldList = FieldList & ",TimeCreated"
                            ValueList = ValueList & ",@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            FieldList = FieldList & ",TimeModified"
                            ValueList = ValueList & ",@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            FieldList = FieldList & ",EditSequence"
                            ValueList = ValueList & ",@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            FieldList = FieldList & ",Name"
                            ValueList = ValueList & ",@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            FieldList = FieldList & ",FullName"
                            ValueList = ValueList & ",@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            FieldList = FieldList & ",IsActive"
                            ValueList = ValueList & ",@IsActive"
                        End If
                        ' Unlike the UPDATE branch, empty parent, type, number, description,
                        ' classification and currency fields are left out of the INSERT rather
                        ' than written as DBNull, so those columns take the table's defaults.
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                            FieldList = FieldList & ",ParentRef_ListID"
                            ValueList = ValueList & ",@ParentRef_ListID"
                        End If
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                            FieldList = FieldList & ",ParentRef_FullName"
                            ValueList = ValueList & ",@ParentRef_FullName"
                        End If
                        If acct.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            FieldList = FieldList & ",Sublevel"
                            ValueList = ValueList & ",@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                            FieldList = FieldList & ",AccountType"
                            ValueList = ValueList & ",@AccountType"
                        End If
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                            FieldList = FieldList & ",AccountNumber"
                            ValueList = ValueList & ",@AccountNumber"
                        End If
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                            FieldList = FieldList & ",BankNumber"
                            ValueList = ValueList & ",@BankNumber"
                        End If
                        ' The same bracketed [Desc] column and @FooDesc parameter as in the
                        ' UPDATE.
                        If acct.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", acct.Desc)
                            FieldList = FieldList & ",[Desc]"
                            ValueList = ValueList & ",@FooDesc"
                        End If
                        If acct.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            FieldList = FieldList & ",Balance"
                            ValueList = ValueList & ",@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            FieldList = FieldList & ",TotalBalance"
                            ValueList = ValueList & ",@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                            FieldList = FieldList & ",CashFlowClassification"
                            ValueList = ValueList & ",@CashFlowClassification"
                        End If
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                            FieldList = FieldList & ",SpecialAccountType"
                            ValueList = ValueList & ",@SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            FieldList = FieldList & ",SalesTaxCodeRef_ListID"
                            ValueList = ValueList & ",@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            FieldList = FieldList & ",SalesTaxCodeRef_FullName"
                            ValueList = ValueList & ",@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            FieldList = FieldList & ",IsTaxAccount"
                            ValueList = ValueList & ",@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            FieldList = FieldList & ",TaxLineID"
                            ValueList = ValueList & ",@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            FieldList = FieldList & ",TaxLineName"
                            ValueList = ValueList & ",@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                            FieldList = FieldList & ",CurrencyRef_ListID"
                            ValueList = ValueList & ",@CurrencyRef_ListID"
                        End If
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                            FieldList = FieldList & ",CurrencyRef_FullName"
                            ValueList = ValueList & ",@CurrencyRef_FullName"
                        End If
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            FieldList = FieldList & ",UserData"
                            ValueList = ValueList & ",@UserData"
                        End If

                        ' The statement is put together only after every field has been checked,
                        ' so the column list and the value list name the same columns in the same
                        ' order.
                        UpdateSQL = UpdateSQL & FieldList & " ) VALUES ( " & ValueList & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1

                End If

            Catch ex As Exception
                ' The log line includes the SQL text, which holds only placeholders, so the shape
                ' of the failing statement is visible without its values.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & acct.ListID & ". " & UpdateSQL & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, acct.ListID)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same update-or-insert routine as AccessPopulate, run through SqlClient on oConnSQL for
    ''' both SQL Server and Azure. SqlClient binds parameters by name, so their order does not
    ''' affect the result here. The UPDATE differs from Access in one field: SpecialAccountType is
    ''' written only when non-empty, so an empty value keeps the stored one instead of clearing it.
    ''' </summary>
    Private Sub SQLServerPopulate(_accountList As List(Of Account))
        Dim SQL As String = ""
        Dim UpdateSQL As String = ""
        Dim FieldList As String = ""
        Dim ValueList As String = ""
        Dim CountRecordsToDB As Object = 0

        For Each acct As Account In _accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                RaiseEvent StatusEvent("Sending to database: Account")
                ' gRecordSent advances after the status event here rather than before it.
                ' RecordEvent receives the same count either way.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'For UserData Support we need to first count if the record is already into the database 
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQL = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    ' commandSQL is a shared field. It is replaced for the lookup and again for
                    ' the write.
                    commandSQL = New SqlClient.SqlCommand(SQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(acct.ListID, ""))
                    CountRecordsToDB = commandSQL.ExecuteScalar()
                End If

                ' The same split as in the Access writer: fields written as DBNull when empty are
                ' cleared, and the rest keep their stored values when empty.
                If CountRecordsToDB > 0 Then
                    'Update the Account

                    UpdateSQL = "UPDATE account Set "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' A value that Convert.ToDateTime cannot parse throws here, and the row's
                        ' Catch logs it with the partial SQL built so far.
                        If acct.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            UpdateSQL = UpdateSQL & "TimeCreated =@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            UpdateSQL = UpdateSQL & ",Name=@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            UpdateSQL = UpdateSQL & ",FullName=@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            UpdateSQL = UpdateSQL & ",IsActive=@IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_ListID=@ParentRef_ListID"
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_FullName=@ParentRef_FullName"
                        If acct.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            UpdateSQL = UpdateSQL & ",Sublevel=@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                        Else
                            .Parameters.AddWithValue("@AccountType", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountType=@AccountType"
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountNumber=@AccountNumber"
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                        Else
                            .Parameters.AddWithValue("@BankNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",BankNumber=@BankNumber"
                        If acct.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", acct.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", Convert.DBNull)
                        End If
                        ' Desc is bracketed as in Access, because DESC is also reserved in T-SQL.
                        UpdateSQL = UpdateSQL & ",[Desc]=@FooDesc"
                        If acct.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            UpdateSQL = UpdateSQL & ",Balance=@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            UpdateSQL = UpdateSQL & ",TotalBalance=@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                        Else
                            .Parameters.AddWithValue("@CashFlowClassification", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CashFlowClassification=@CashFlowClassification"
                        ' Written only when non-empty, unlike the Access UPDATE, which clears the
                        ' column when this field is empty.
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                            UpdateSQL = UpdateSQL & ",SpecialAccountType=@SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            UpdateSQL = UpdateSQL & ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            UpdateSQL = UpdateSQL & ",TaxLineID=@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            UpdateSQL = UpdateSQL & ",TaxLineName=@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        UpdateSQL = UpdateSQL.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            UpdateSQL = UpdateSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL

                    End With

                    ' The UPDATE runs against oConnSQL, which must already be open.
                    ' OpenDatabaseConnection in Populate opens it before any row is written.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'Does Insert
                    FieldList = ""
                    ValueList = ""

                    ' The INSERT follows the Access pattern, with ListID first and no leading
                    ' comma.
                    UpdateSQL = "INSERT INTO account ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            FieldList = FieldList & "ListID"
                            ValueList = ValueList & "@ListID"
                        End If
                        If acct.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            FieldList = FieldList & ",TimeCreated"
                            ValueList = ValueList & ",@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            FieldList = FieldList & ",TimeModified"
                            ValueList = ValueList & ",@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            FieldList = FieldList & ",EditSequence"
                            ValueList = ValueList & ",@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            FieldList = FieldList & ",Name"
                            ValueList = ValueList & ",@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            FieldList = FieldList & ",FullName"
                            ValueList = ValueList & ",@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            FieldList = FieldList & ",IsActive"
                            ValueList = ValueList & ",@IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                            FieldList = FieldList & ",ParentRef_ListID"
                            ValueList = ValueList & ",@ParentRef_ListID"
                        End If
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                            FieldList = FieldList & ",ParentRef_FullName"
                            ValueList = ValueList & ",@ParentRef_FullName"
                        End If
                        If acct.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            FieldList = FieldList & ",Sublevel"
                            ValueList = ValueList & ",@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                            FieldList = FieldList & ",AccountType"
                            ValueList = ValueList & ",@AccountType"
                        End If
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                            FieldList = FieldList & ",AccountNumber"
                            ValueList = ValueList & ",@AccountNumber"
                        End If
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                            FieldList = FieldList & ",BankNumber"
                            ValueList = ValueList & ",@BankNumber"
                        End If
                        If acct.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", acct.Desc)
                            FieldList = FieldList & ",[Desc]"
                            ValueList = ValueList & ",@FooDesc"
                        End If
                        If acct.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            FieldList = FieldList & ",Balance"
                            ValueList = ValueList & ",@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            FieldList = FieldList & ",TotalBalance"
                            ValueList = ValueList & ",@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                            FieldList = FieldList & ",CashFlowClassification"
                            ValueList = ValueList & ",@CashFlowClassification"
                        End If
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                            FieldList = FieldList & ",SpecialAccountType"
                            ValueList = ValueList & ",@SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            FieldList = FieldList & ",SalesTaxCodeRef_ListID"
                            ValueList = ValueList & ",@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            FieldList = FieldList & ",SalesTaxCodeRef_FullName"
                            ValueList = ValueList & ",@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            FieldList = FieldList & ",IsTaxAccount"
                            ValueList = ValueList & ",@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            FieldList = FieldList & ",TaxLineID"
                            ValueList = ValueList & ",@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            FieldList = FieldList & ",TaxLineName"
                            ValueList = ValueList & ",@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                            FieldList = FieldList & ",CurrencyRef_ListID"
                            ValueList = ValueList & ",@CurrencyRef_ListID"
                        End If
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                            FieldList = FieldList & ",CurrencyRef_FullName"
                            ValueList = ValueList & ",@CurrencyRef_FullName"
                        End If
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            FieldList = FieldList & ",UserData"
                            ValueList = ValueList & ",@UserData"
                        End If
                        ' The column and value lists are joined in one statement, with the same
                        ' columns in the same order.
                        UpdateSQL = UpdateSQL & FieldList & " ) VALUES ( " & ValueList & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1

                End If

            Catch ex As Exception
                ' The failure is logged with the SQL text and recorded through NewError, and the
                ' loop goes on to the next row.
                glog.LogEntry(gError, "Error Populating SQL Server db. ListID:" & acct.ListID & ". " & UpdateSQL & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating SQL Server", ex.Message, acct.ListID)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same update-or-insert routine on oConnMySQL, through the MySQL connector. The
    ''' description goes to a column named Description, with a parameter of the same name, because
    ''' MySQL does not accept square-bracketed identifiers. SpecialAccountType follows the SQL
    ''' Server rule and is written only when non-empty.
    ''' </summary>
    Private Sub MySQLServerPopulate(_accountList As List(Of Account))
        Dim SQL As String = ""
        Dim UpdateSQL As String = ""
        Dim FieldList As String = ""
        Dim ValueList As String = ""
        Dim CountRecordsToDB As Object = 0

        For Each acct As Account In _accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                RaiseEvent StatusEvent("Sending to database: Account")
                ' The running count and RecordEvent follow the same order as the SQL Server
                ' writer.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'For UserData Support we need to first count if the record is already into the database 
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    SQL = "SELECT COUNT(*) FROM account WHERE ListID = @ListID"
                    ' The lookup uses the same @ListID placeholder as SqlClient. The MySQL
                    ' connector accepts @-prefixed parameters.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(acct.ListID, ""))
                    CountRecordsToDB = commandMySQL.ExecuteScalar()
                End If

                ' A count above zero takes the UPDATE branch, with the same always-written and
                ' written-when-non-empty fields as the SQL Server writer.
                If CountRecordsToDB > 0 Then
                    'Update the Account
                    UpdateSQL = "UPDATE account Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If acct.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            UpdateSQL = UpdateSQL & "TimeCreated =@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            UpdateSQL = UpdateSQL & ",Name=@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            UpdateSQL = UpdateSQL & ",FullName=@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            UpdateSQL = UpdateSQL & ",IsActive=@IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_ListID=@ParentRef_ListID"
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",ParentRef_FullName=@ParentRef_FullName"
                        If acct.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            UpdateSQL = UpdateSQL & ",Sublevel=@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                        Else
                            .Parameters.AddWithValue("@AccountType", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountType=@AccountType"
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",AccountNumber=@AccountNumber"
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                        Else
                            .Parameters.AddWithValue("@BankNumber", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",BankNumber=@BankNumber"
                        If acct.Desc <> "" Then
                            ' The MySQL table's column is Description, so the Desc property is
                            ' written there, or set to DBNull when empty.
                            .Parameters.AddWithValue("@Description", acct.Desc)
                        Else
                            .Parameters.AddWithValue("@Description", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",Description=@Description"

                        If acct.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            UpdateSQL = UpdateSQL & ",Balance=@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            UpdateSQL = UpdateSQL & ",TotalBalance=@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                        Else
                            .Parameters.AddWithValue("@CashFlowClassification", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CashFlowClassification=@CashFlowClassification"
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                            UpdateSQL = UpdateSQL & ",SpecialAccountType=@SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            UpdateSQL = UpdateSQL & ",IsTaxAccount=@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            UpdateSQL = UpdateSQL & ",TaxLineID=@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            UpdateSQL = UpdateSQL & ",TaxLineName=@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        UpdateSQL = UpdateSQL.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            UpdateSQL = UpdateSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With

                    commandMySQL.ExecuteNonQuery()
                    ' gRowsUpdated counts the UPDATE whether or not a row changed.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'Does Insert
                    FieldList = ""
                    ValueList = ""

                    ' The INSERT follows the same pattern, with ListID first and Description in
                    ' place of [Desc].
                    UpdateSQL = "INSERT INTO account ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If acct.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", acct.ListID)
                            FieldList = FieldList & "ListID"
                            ValueList = ValueList & "@ListID"
                        End If
                        If acct.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(acct.TimeCreated))
                            FieldList = FieldList & ",TimeCreated"
                            ValueList = ValueList & ",@TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(acct.TimeModified))
                            FieldList = FieldList & ",TimeModified"
                            ValueList = ValueList & ",@TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", acct.EditSequence)
                            FieldList = FieldList & ",EditSequence"
                            ValueList = ValueList & ",@EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.AddWithValue("@Name", acct.Name)
                            FieldList = FieldList & ",Name"
                            ValueList = ValueList & ",@Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", acct.FullName)
                            FieldList = FieldList & ",FullName"
                            ValueList = ValueList & ",@FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(acct.IsActive))
                            FieldList = FieldList & ",IsActive"
                            ValueList = ValueList & ",@IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", acct.ParentRef_ListID)
                            FieldList = FieldList & ",ParentRef_ListID"
                            ValueList = ValueList & ",@ParentRef_ListID"
                        End If
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", acct.ParentRef_FullName)
                            FieldList = FieldList & ",ParentRef_FullName"
                            ValueList = ValueList & ",@ParentRef_FullName"
                        End If
                        If acct.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(acct.Sublevel))
                            FieldList = FieldList & ",Sublevel"
                            ValueList = ValueList & ",@Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.AddWithValue("@AccountType", acct.AccountType)
                            FieldList = FieldList & ",AccountType"
                            ValueList = ValueList & ",@AccountType"
                        End If
                        If acct.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", acct.AccountNumber)
                            FieldList = FieldList & ",AccountNumber"
                            ValueList = ValueList & ",@AccountNumber"
                        End If
                        If acct.BankNumber <> "" Then
                            .Parameters.AddWithValue("@BankNumber", acct.BankNumber)
                            FieldList = FieldList & ",BankNumber"
                            ValueList = ValueList & ",@BankNumber"
                        End If
                        ' Description is used here as well, matching the UPDATE branch.
                        If acct.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", acct.Desc)
                            FieldList = FieldList & ",Description"
                            ValueList = ValueList & ",@Description"
                        End If
                        If acct.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(acct.Balance))
                            FieldList = FieldList & ",Balance"
                            ValueList = ValueList & ",@Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(acct.TotalBalance))
                            FieldList = FieldList & ",TotalBalance"
                            ValueList = ValueList & ",@TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.AddWithValue("@CashFlowClassification", acct.CashFlowClassification)
                            FieldList = FieldList & ",CashFlowClassification"
                            ValueList = ValueList & ",@CashFlowClassification"
                        End If
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.AddWithValue("@SpecialAccountType", acct.SpecialAccountType)
                            FieldList = FieldList & ",SpecialAccountType"
                            ValueList = ValueList & ",@SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID)
                            FieldList = FieldList & ",SalesTaxCodeRef_ListID"
                            ValueList = ValueList & ",@SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName)
                            FieldList = FieldList & ",SalesTaxCodeRef_FullName"
                            ValueList = ValueList & ",@SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.AddWithValue("@IsTaxAccount", Convert.ToBoolean(acct.IsTaxAccount))
                            FieldList = FieldList & ",IsTaxAccount"
                            ValueList = ValueList & ",@IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.AddWithValue("@TaxLineID", Int32.Parse(acct.TaxLineID))
                            FieldList = FieldList & ",TaxLineID"
                            ValueList = ValueList & ",@TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.AddWithValue("@TaxLineName", acct.TaxLineName)
                            FieldList = FieldList & ",TaxLineName"
                            ValueList = ValueList & ",@TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", acct.CurrencyRef_ListID)
                            FieldList = FieldList & ",CurrencyRef_ListID"
                            ValueList = ValueList & ",@CurrencyRef_ListID"
                        End If
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", acct.CurrencyRef_FullName)
                            FieldList = FieldList & ",CurrencyRef_FullName"
                            ValueList = ValueList & ",@CurrencyRef_FullName"
                        End If
                        If acct.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", acct.UserData)
                            FieldList = FieldList & ",UserData"
                            ValueList = ValueList & ",@UserData"
                        End If
                        UpdateSQL = UpdateSQL & FieldList & " ) VALUES ( " & ValueList & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With

                    commandMySQL.ExecuteNonQuery()
                    ' gRowsAdded counts each INSERT that ran without throwing.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failure is logged with the SQL text and recorded, and the next row is tried.
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & acct.ListID & ". " & UpdateSQL & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL Server", ex.Message, acct.ListID)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The same update-or-insert routine on oConnOracle, using Oracle's colon-prefixed
    ''' placeholders. Every UPDATE column here depends on a non-empty field, so no column is cleared
    ''' to NULL. IsActive, Sublevel, IsTaxAccount and TaxLineID are passed as the text QuickBooks
    ''' returned, not converted to Boolean or Integer as in the other writers.
    ''' </summary>
    Private Sub OraclePopulate(_accountList As List(Of Account))
        Dim SQL As String = ""
        Dim UpdateSQL As String = ""
        Dim FieldList As String = ""
        Dim ValueList As String = ""
        Dim CountRecordsToDB As Object = 0

        For Each acct As Account In _accountList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                RaiseEvent StatusEvent("Sending to database: Account")
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'For UserData Support we need to first count if the record is already into the database 
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup has a single placeholder, so binding by position and binding by
                    ' name give the same result.
                    SQL = "SELECT COUNT(*) FROM account WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(SQL, oConnOracle)
                    ' OracleParameter names carry no colon. The colon appears only in the SQL
                    ' text.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(acct.ListID, "")))
                    CountRecordsToDB = commandOracle.ExecuteScalar()
                End If

                ' A count above zero takes the UPDATE branch. Each parameter is added right before
                ' its placeholder is appended, which keeps the two in the same order.
                If CountRecordsToDB > 0 Then
                    'Update the Account

                    UpdateSQL = "UPDATE account Set "

                    ' OracleCommand binds by position unless BindByName is set, and it is not set
                    ' here. Parameters are therefore added in exactly the order their placeholders
                    ' appear in UpdateSQL, including the closing ListID.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If acct.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(acct.TimeCreated)))
                            UpdateSQL = UpdateSQL & "TimeCreated =:TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(acct.TimeModified)))
                            UpdateSQL = UpdateSQL & ",TimeModified=:TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", acct.EditSequence))
                            UpdateSQL = UpdateSQL & ",EditSequence=:EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", acct.Name))
                            UpdateSQL = UpdateSQL & ",Name=:Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", acct.FullName))
                            UpdateSQL = UpdateSQL & ",FullName=:FullName"
                        End If
                        If acct.IsActive <> "" Then
                            ' IsActive is bound as text such as "true", not as a Boolean.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", acct.IsActive))
                            UpdateSQL = UpdateSQL & ",IsActive=:IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", acct.ParentRef_ListID))
                            UpdateSQL = UpdateSQL & ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", acct.ParentRef_FullName))
                            UpdateSQL = UpdateSQL & ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If acct.Sublevel <> "" Then
                            ' Sublevel is bound as its text, where the other writers parse it to
                            ' an integer first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", acct.Sublevel))
                            UpdateSQL = UpdateSQL & ",Sublevel=:Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountType", acct.AccountType))
                            UpdateSQL = UpdateSQL & ",AccountType=:AccountType"
                        End If
                        If acct.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", acct.AccountNumber))
                            UpdateSQL = UpdateSQL & ",AccountNumber=:AccountNumber"
                        End If
                        If acct.BankNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankNumber", acct.BankNumber))
                            UpdateSQL = UpdateSQL & ",BankNumber=:BankNumber"
                        End If
                        ' As in MySQL, the description goes to the Description column.
                        If acct.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", acct.Desc))
                            UpdateSQL = UpdateSQL & ",Description=:Description"
                        End If
                        If acct.Balance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(acct.Balance)))
                            UpdateSQL = UpdateSQL & ",Balance=:Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalBalance", Convert.ToDecimal(acct.TotalBalance)))
                            UpdateSQL = UpdateSQL & ",TotalBalance=:TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CashFlowClassification", acct.CashFlowClassification))
                            UpdateSQL = UpdateSQL & ",CashFlowClassification=:CashFlowClassification"
                        End If
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialAccountType", acct.SpecialAccountType))
                            UpdateSQL = UpdateSQL & ",SpecialAccountType=:SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID))
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName))
                            UpdateSQL = UpdateSQL & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAccount", acct.IsTaxAccount))
                            UpdateSQL = UpdateSQL & ",IsTaxAccount=:IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            ' TaxLineID is bound as text, not parsed to an integer.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineID", acct.TaxLineID))
                            UpdateSQL = UpdateSQL & ",TaxLineID=:TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineName", acct.TaxLineName))
                            UpdateSQL = UpdateSQL & ",TaxLineName=:TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", acct.CurrencyRef_ListID))
                            UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", acct.CurrencyRef_FullName))
                            UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If acct.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", acct.UserData))
                            UpdateSQL = UpdateSQL & ",UserData=:UserData"
                        End If
                        UpdateSQL = UpdateSQL.Replace("UPDATE account Set ,", "UPDATE account Set ")
                        If acct.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", acct.ListID))
                            UpdateSQL = UpdateSQL & " WHERE ListID=:ListID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    ' gRowsUpdated counts the UPDATE whether or not a row changed.
                    commandOracle.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    FieldList = ""
                    ValueList = ""
                    UpdateSQL = "INSERT INTO account ( "

                    ' As in the UPDATE, parameters are added in the order their placeholders
                    ' appear in ValueList, which binding by position requires.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        If acct.ListID <> "" Then
                            ' ListID is the first placeholder in ValueList, so its parameter is
                            ' added first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", acct.ListID))
                            FieldList = FieldList & "ListID"
                            ValueList = ValueList & ":ListID"
                        End If
                        If acct.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(acct.TimeCreated)))
                            FieldList = FieldList & ",TimeCreated"
                            ValueList = ValueList & ",:TimeCreated"
                        End If
                        If acct.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(acct.TimeModified)))
                            FieldList = FieldList & ",TimeModified"
                            ValueList = ValueList & ",:TimeModified"
                        End If
                        If acct.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", acct.EditSequence))
                            FieldList = FieldList & ",EditSequence"
                            ValueList = ValueList & ",:EditSequence"
                        End If
                        If acct.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", acct.Name))
                            FieldList = FieldList & ",Name"
                            ValueList = ValueList & ",:Name"
                        End If
                        If acct.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", acct.FullName))
                            FieldList = FieldList & ",FullName"
                            ValueList = ValueList & ",:FullName"
                        End If
                        If acct.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", acct.IsActive))
                            FieldList = FieldList & ",IsActive"
                            ValueList = ValueList & ",:IsActive"
                        End If
                        If acct.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", acct.ParentRef_ListID))
                            FieldList = FieldList & ",ParentRef_ListID"
                            ValueList = ValueList & ",:ParentRef_ListID"
                        End If
                        If acct.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", acct.ParentRef_FullName))
                            FieldList = FieldList & ",ParentRef_FullName"
                            ValueList = ValueList & ",:ParentRef_FullName"
                        End If
                        If acct.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", acct.Sublevel))
                            FieldList = FieldList & ",Sublevel"
                            ValueList = ValueList & ",:Sublevel"
                        End If
                        If acct.AccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountType", acct.AccountType))
                            FieldList = FieldList & ",AccountType"
                            ValueList = ValueList & ",:AccountType"
                        End If
                        If acct.AccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", acct.AccountNumber))
                            FieldList = FieldList & ",AccountNumber"
                            ValueList = ValueList & ",:AccountNumber"
                        End If
                        If acct.BankNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BankNumber", acct.BankNumber))
                            FieldList = FieldList & ",BankNumber"
                            ValueList = ValueList & ",:BankNumber"
                        End If
                        If acct.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", acct.Desc))
                            FieldList = FieldList & ",Description"
                            ValueList = ValueList & ",:Description"
                        End If
                        If acct.Balance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(acct.Balance)))
                            FieldList = FieldList & ",Balance"
                            ValueList = ValueList & ",:Balance"
                        End If
                        If acct.TotalBalance <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalBalance", Convert.ToDecimal(acct.TotalBalance)))
                            FieldList = FieldList & ",TotalBalance"
                            ValueList = ValueList & ",:TotalBalance"
                        End If
                        If acct.CashFlowClassification <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CashFlowClassification", acct.CashFlowClassification))
                            FieldList = FieldList & ",CashFlowClassification"
                            ValueList = ValueList & ",:CashFlowClassification"
                        End If
                        If acct.SpecialAccountType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SpecialAccountType", acct.SpecialAccountType))
                            FieldList = FieldList & ",SpecialAccountType"
                            ValueList = ValueList & ",:SpecialAccountType"
                        End If
                        If acct.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", acct.SalesTaxCodeRef_ListID))
                            FieldList = FieldList & ",SalesTaxCodeRef_ListID"
                            ValueList = ValueList & ",:SalesTaxCodeRef_ListID"
                        End If
                        If acct.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", acct.SalesTaxCodeRef_FullName))
                            FieldList = FieldList & ",SalesTaxCodeRef_FullName"
                            ValueList = ValueList & ",:SalesTaxCodeRef_FullName"
                        End If
                        If acct.IsTaxAccount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAccount", acct.IsTaxAccount))
                            FieldList = FieldList & ",IsTaxAccount"
                            ValueList = ValueList & ",:IsTaxAccount"
                        End If
                        If acct.TaxLineID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineID", acct.TaxLineID))
                            FieldList = FieldList & ",TaxLineID"
                            ValueList = ValueList & ",:TaxLineID"
                        End If
                        If acct.TaxLineName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxLineName", acct.TaxLineName))
                            FieldList = FieldList & ",TaxLineName"
                            ValueList = ValueList & ",:TaxLineName"
                        End If
                        If acct.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", acct.CurrencyRef_ListID))
                            FieldList = FieldList & ",CurrencyRef_ListID"
                            ValueList = ValueList & ",:CurrencyRef_ListID"
                        End If
                        If acct.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", acct.CurrencyRef_FullName))
                            FieldList = FieldList & ",CurrencyRef_FullName"
                            ValueList = ValueList & ",:CurrencyRef_FullName"
                        End If
                        If acct.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", acct.UserData))
                            FieldList = FieldList & ",UserData"
                            ValueList = ValueList & ",:UserData"
                        End If
                        ' The column and value lists are joined in one statement, with the same
                        ' columns in the same order.
                        UpdateSQL = UpdateSQL & FieldList & " ) VALUES ( " & ValueList & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failure is logged with the SQL text and recorded, and the next row is tried.
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & acct.ListID & ". " & UpdateSQL & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, acct.ListID)
            End Try
        Next
    End Sub

#End Region

#Region "Parse QuickBooks Response: Walk Query Response"

    ''' <summary>
    ''' Parses an Account response into AccountRet records appended to _accountList. It reads
    ''' _Response when one is given, otherwise gResponse. The response element is chosen by flag:
    ''' AccountAddRs when _AddRs is True, else AccountModRs when _ModRs is True, else
    ''' AccountQueryRs. Records are parsed only when that element exists and gStatusCode is zero or
    ''' above. A malformed document or a non-numeric gStatusCode is logged and recorded, and nothing
    ''' is appended.
    ''' </summary>
    Private Sub WalkAccountQueryRs(ByVal _accountList As List(Of Account), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            Dim responseXmlDoc As New System.Xml.XmlDocument
            ' An empty _Response means the caller wants the global response. RefreshRecords,
            ' AddRecords and ModRecords pass gResponse explicitly, which is the same text.
            If _Response <> "" Then
                responseXmlDoc.LoadXml(_Response)
            Else
                responseXmlDoc.LoadXml(gResponse)
            End If

            Dim responseList As System.Xml.XmlNodeList
            ' _AddRs is tested first, so passing both flags as True parses an add response.
            If _AddRs = True Then
                responseList = responseXmlDoc.GetElementsByTagName("AccountAddRs")
            ElseIf _ModRs = True Then
                responseList = responseXmlDoc.GetElementsByTagName("AccountModRs")
            Else
                responseList = responseXmlDoc.GetElementsByTagName("AccountQueryRs")
            End If

            'Parse the Response only if responseList.Count > 0
            If responseList.Count > 0 Then
                ' Only the first matching response element is kept, in the shared gResponseNode.
                gResponseNode = responseList.Item(0)


                'Parse the Response of the QB only if the StatusCode is >= 0
                If Integer.Parse(gStatusCode) >= 0 Then
                    ' Parsing is reached only for a status code of 0 or above, so the 3200 answer
                    ' handled in ModRecords is parsed, while -1 is not.
                    Dim returnNodeList As System.Xml.XmlNodeList
                    ' Because the XPath starts with //, SelectNodes searches from the document
                    ' root. It returns every AccountRet in the response, not only those under
                    ' gResponseNode.
                    returnNodeList = gResponseNode.SelectNodes("//AccountRet")
                    For count As Integer = 0 To returnNodeList.Count - 1
                        Dim returnNode As System.Xml.XmlNode = returnNodeList.Item(count)
                        ' Each node becomes a new Account appended to the caller's list, so
                        ' records are added after whatever the list already held.
                        WalkAccountRet(returnNode, _accountList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' A parse failure is logged and recorded under WalkAccountQueryRs, and the list keeps
            ' what it held before.
            glog.LogEntry(gError, "Error Parsing Account Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkAccountQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the child elements of one AccountRet node into a new Account and appends it to
    ''' _accountList. Each element is optional: a missing one leaves that property at its default.
    ''' The nested ParentRef, SalesTaxCodeRef, TaxLineInfoRet and CurrencyRef values are read only
    ''' when their enclosing element is present. Values are kept as InnerText strings until a
    ''' database writer converts them.
    ''' </summary>
    Private Sub WalkAccountRet(ByVal AccountRet As System.Xml.XmlNode, ByVal _accountList As List(Of Account))
        Try
            ' A Nothing node returns without adding anything.
            If AccountRet Is Nothing Then
                Return
            End If
            Dim acct As New Account
            With acct
                ' Each path is relative, starting with ./, so only direct children of this
                ' AccountRet are read.
                If (AccountRet.SelectSingleNode("./ListID") IsNot Nothing) Then .ListID = AccountRet.SelectSingleNode("./ListID").InnerText
                ' TimeCreated and TimeModified are stored as DateTimeFromQBToDB returns them. The writers
                ' later pass them to Convert.ToDateTime, so a result that method cannot parse
                ' makes that row's write fail.
                If (AccountRet.SelectSingleNode("./TimeCreated") IsNot Nothing) Then .TimeCreated = DateTimeFromQBToDB(AccountRet.SelectSingleNode("./TimeCreated").InnerText)
                ' TimeModified goes through the same conversion as TimeCreated. Its result is what
                ' the writers later store, and what ModRecords sends back as part of the modify.
                If (AccountRet.SelectSingleNode("./TimeModified") IsNot Nothing) Then .TimeModified = DateTimeFromQBToDB(AccountRet.SelectSingleNode("./TimeModified").InnerText)
                If (AccountRet.SelectSingleNode("./EditSequence") IsNot Nothing) Then .EditSequence = AccountRet.SelectSingleNode("./EditSequence").InnerText
                If (AccountRet.SelectSingleNode("./Name") IsNot Nothing) Then .Name = AccountRet.SelectSingleNode("./Name").InnerText
                If (AccountRet.SelectSingleNode("./FullName") IsNot Nothing) Then .FullName = AccountRet.SelectSingleNode("./FullName").InnerText
                If (AccountRet.SelectSingleNode("./IsActive") IsNot Nothing) Then .IsActive = AccountRet.SelectSingleNode("./IsActive").InnerText
                ' ParentRef yields two fields. The full name, such as Expenses:Utilities, is what
                ' UpdateQB uses for ordering and GetAllAccounts uses for linking children.
                If (AccountRet.SelectSingleNode("./ParentRef") IsNot Nothing) Then
                    If (AccountRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing) Then .ParentRef_ListID = AccountRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If (AccountRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing) Then .ParentRef_FullName = AccountRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If
                ' Sublevel is kept as text. The Access, SQL Server and MySQL writers parse it with
                ' Int32.Parse, while Oracle binds the text.
                If (AccountRet.SelectSingleNode("./Sublevel") IsNot Nothing) Then .Sublevel = AccountRet.SelectSingleNode("./Sublevel").InnerText
                If (AccountRet.SelectSingleNode("./AccountType") IsNot Nothing) Then .AccountType = AccountRet.SelectSingleNode("./AccountType").InnerText
                If (AccountRet.SelectSingleNode("./AccountNumber") IsNot Nothing) Then .AccountNumber = AccountRet.SelectSingleNode("./AccountNumber").InnerText
                If (AccountRet.SelectSingleNode("./BankNumber") IsNot Nothing) Then .BankNumber = AccountRet.SelectSingleNode("./BankNumber").InnerText
                ' Desc becomes the Desc property. The writers store it in a column named [Desc] or
                ' Description, depending on the database.
                If (AccountRet.SelectSingleNode("./Desc") IsNot Nothing) Then .Desc = AccountRet.SelectSingleNode("./Desc").InnerText
                If (AccountRet.SelectSingleNode("./Balance") IsNot Nothing) Then .Balance = AccountRet.SelectSingleNode("./Balance").InnerText
                If (AccountRet.SelectSingleNode("./TotalBalance") IsNot Nothing) Then .TotalBalance = AccountRet.SelectSingleNode("./TotalBalance").InnerText
                If (AccountRet.SelectSingleNode("./CashFlowClassification") IsNot Nothing) Then .CashFlowClassification = AccountRet.SelectSingleNode("./CashFlowClassification").InnerText
                If (AccountRet.SelectSingleNode("./SpecialAccountType") IsNot Nothing) Then .SpecialAccountType = AccountRet.SelectSingleNode("./SpecialAccountType").InnerText
                If (AccountRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing) Then
                    If (AccountRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing) Then .SalesTaxCodeRef_ListID = AccountRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If (AccountRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing) Then .SalesTaxCodeRef_FullName = AccountRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If (AccountRet.SelectSingleNode("./IsTaxAccount") IsNot Nothing) Then .IsTaxAccount = AccountRet.SelectSingleNode("./IsTaxAccount").InnerText
                ' TaxLineInfoRet is flattened into TaxLineID and TaxLineName, the column names the
                ' writers use.
                If (AccountRet.SelectSingleNode("./TaxLineInfoRet") IsNot Nothing) Then
                    If (AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineID") IsNot Nothing) Then .TaxLineID = AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineID").InnerText
                    If (AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineName") IsNot Nothing) Then .TaxLineName = AccountRet.SelectSingleNode("./TaxLineInfoRet/TaxLineName").InnerText
                End If
                ' CurrencyRef yields the two currency columns, which the SQL Server, Access and
                ' MySQL UPDATEs clear when they are empty.
                If (AccountRet.SelectSingleNode("./CurrencyRef") IsNot Nothing) Then
                    If (AccountRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing) Then .CurrencyRef_ListID = AccountRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If (AccountRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing) Then .CurrencyRef_FullName = AccountRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
            End With
            ' The account is appended only after every field has been read, so a failure part-way
            ' never adds a half-filled record.
            _accountList.Add(acct)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkAccountRet", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
