Imports System.IO.Stream
Imports System.Xml
Imports EDI.Constant
Imports Enumerations
Imports System.IO
Imports System.Security.Cryptography
Imports DataTransfer
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports OnTime_Common_dll
Imports LSData

''' <summary>
''' Moves payment terms between QuickBooks and the database in both directions, covering full load,
''' incremental refresh with deleted records, and sending database rows to QuickBooks. Each term is
''' stored as a parent row in terms plus a child row in datedriventerms or standardterms.
''' </summary>
Public Class Termss
    ''' <summary>
    ''' Replaced with a new Terms object at the start of every load, refresh and re-parse, so it
    ''' only ever holds the most recently parsed reply.
    ''' </summary>
    Public termsObj As New Terms
    ''' <summary>
    ''' These fields are reassigned by the walk routines for every record parsed; code run after a
    ''' walk reads the last record from them.
    ''' </summary>
    Dim mTempDateDrivenTerms As New DateDrivenTerms
    ''' <summary>
    ''' Created with each Termss instance, so it is never Nothing when a refresh or add routine
    ''' reads its ListID before any walk has assigned it. WalkStandardTermsRet puts a new object
    ''' here for each record rather than clearing this one, so objects already added to a list are
    ''' not changed by the next parse.
    ''' </summary>
    Dim mTempStandardTerms As New StandardTerms

#Region "Constants"
    'Quickbooks constants 
    Public Const TableNameQB As String = "Terms"

    'Database constants
    Public Const TableNameDB As String = "terms"
    ''' <summary>
    ''' Passed with TableNameQB to every QuickBooks request helper in this class. The per-ListID
    ''' refreshes name DateDrivenTerms or StandardTerms as the table but still pass this Terms
    ''' enumeration value.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Terms

    'Process constants
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' InsertAllows is True while UpdateAllows and DeleteAllows are False. UpdateQB likewise sends
    ''' only add requests and per-ListID reads to QuickBooks, and no modify or delete request is
    ''' built anywhere in this class.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    ''' <summary>
    ''' FullPopulate and RefreshAllows are True, in line with the public Populate and RefreshFromQB
    ''' entry points below.
    ''' </summary>
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    ''' <summary>
    ''' Raised at each checkpoint where gCancel is found set, and also by Populate when the database
    ''' connection cannot be opened. A handler therefore cannot tell a user cancel from a connection
    ''' failure by this event alone.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Carries short stage text. The database writers raise it once per term before that term's
    ''' statements run, so a handler sees one message per record during writes.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Reports progress as records sent so far against the total for the current operation.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)

#End Region

    ''' <summary>
    ''' Full load of all terms: counts, queries everything, optionally clears or recreates the three
    ''' tables, then writes every term. Returns False on cancel, an empty reply, status "-1", no
    ''' database connection or an exception. Every other outcome returns True, including zero terms
    ''' and unexpected status codes that are only logged as warnings.
    ''' </summary>
    Public Function Populate() As Boolean

        ' Exceptions that escape any called step end here with False. The database writers and the
        ' parser catch their own errors, so failures inside them do not reach this handler.
        Try
            Call glog.LogEntry(gInfo, "Populating " & "Terms" & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & "Terms" & " Table.")

            ' The counter is reset so progress for this table starts at zero. It is reset again
            ' after parsing, just before the writes begin.
            gRecordSent = 0

            ' A fresh Terms object ensures lists from an earlier operation are not written again.
            termsObj = New Terms

            ' The status is raised before the cancel check, so after a cancel the last message
            ' shown is this one even though no count was taken.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is checked between stages; it raises CancelEvent and returns False but
            ' undoes nothing already done.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get record count from QB

            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            ' gRetCount is compared as text. "0" skips the query entirely, and the method falls
            ' through to the status message check below, which returns True.
            If gRetCount = "0" Then
                'do nothing
            Else
                ' This branch runs for any count other than the exact text "0", including an empty
                ' gRetCount, so an unset count still leads to a full query.
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The reply is not returned. The code after this call reads it from the shared
                ' gResponse, and the status globals come from the GetAttributes call further down.
                Call SendRequestToQB(TableNameQB, EnumTableName)

                ' As with the other stage messages, this is raised before the cancel check, so it
                ' appears even when the run stops here.
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty gResponse means there is no reply text to parse; gStatusMessage carries
                ' the reason into the log.
                If gResponse = "" Then
                    Call glog.LogEntry(gError, "Terms: " + gStatusMessage, gMyName, False)
                    Return False
                End If

                ' GetAttributes sets gStatusCode and gStatusMessage from the reply. The checks
                ' below read those globals, so this call must come first.
                Call GetAttributes(TableNameQB)

                ' Status "-1" is the only code that ends the method as a failure after a reply was
                ' received. The text in gStatusMessage goes to the log only, with no NewError
                ' entry.
                If gStatusCode = "-1" Then
                    Call glog.LogEntry(gError, "Terms: " + gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Only status "0" writes anything. Other codes besides "-1" fall through to the
                ' warning below and still return True.
                If gStatusCode = "0" Then

                    ' The trace call runs only on the status "0" path and before any parsing, so
                    ' the saved reply is the one about to be written.
                    Call TracePopulateSave(TableNameQB, "")

                    ' No response text is passed, so the parser reads gResponse and looks for the
                    ' TermsQueryRs element.
                    Call WalkTermsQueryRs(termsObj)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is taken after parsing and feeds RecordEvent as the denominator; 3
                    ' standard plus 2 date-driven terms gives 5.
                    gtotalRecord = termsObj.standardTermsList.Count + termsObj.dateDrivenTermsList.Count
                    gRecordSent = 0

                    ' Tables are prepared only when gAppendData is "del" and gTableHasRecords is
                    ' False. Either all three tables are recreated or all their rows are deleted.
                    ' With any other setting, existing rows are kept.
                    If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                        ' The parent table is recreated first and the two child tables after it,
                        ' and the delete branch below keeps the same order. These names are the
                        ' table names the writers use, so renaming a table here needs the same
                        ' change in every writer.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "terms", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "datedriventerms", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "standardterms", gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                        ' TableNameDB is the parent table terms, so all three tables are emptied
                        ' under the same conditions that would otherwise recreate them.
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("datedriventerms", True)
                        DeleteRecordFromDB("standardterms", True)
                    End If

                    ' The connection is opened after table preparation and only on the path that
                    ' writes rows. A failure raises CancelEvent as well as returning False.
                    If OpenDatabaseConnection() = False Then
                        ' When this fails nothing has been written, but the tables may already
                        ' have been recreated or emptied above, and they stay that way.
                        Call glog.LogEntry(gError, "Error Populating Terms Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' SendResponseToDatabase catches and logs its own errors and returns nothing.
                    ' The True below is therefore returned even when every term failed to write,
                    ' and only the log and NewError entries show per-term failures.
                    Call SendResponseToDatabase(termsObj)

                    Return True
                End If

            End If

            ' This message means QuickBooks returned no terms. It is logged as a warning and still
            ' treated as success.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gWarning, "Terms is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return True
            Else
                ' Any other message ends here, including status codes other than "0" and "-1" and
                ' a "0" count that came with a different message. Each is logged as a warning and
                ' still counts as success.
                Call glog.LogEntry(gWarning, "Could not populate Terms Table. " + gStatusMessage, gMyName, False)
                Return True
            End If
        Catch Ex As Exception
            ' This handler only logs. RefreshFromQB's handler also records the failure through
            ' NewError.
            Call glog.LogEntry(gError, "Error Populating Terms  Table. " + Ex.Message, gMyName, False)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental update: applies terms deleted in QuickBooks, then writes terms changed since the
    ''' last run. Unlike Populate, it has no count step, no table preparation and no connection
    ''' opening, so the writers rely on a connection already open.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' The deleted-record pass catches its own errors, so exceptions reaching this handler come
        ' from the refresh request, the status checks or the write dispatch.
        Try
            Call glog.LogEntry(gInfo, "Refreshing " & "Terms" & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing " & "Terms" & " Table.")

            ' The counter is reset here and again after parsing, as in Populate. The
            ' deleted-record pass in between raises no RecordEvent.
            gRecordSent = 0

            ' Only the changed records from this refresh end up in termsObj. Deleted records go
            ' through gListDeletedRetList and never enter it.
            termsObj = New Terms

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted records are handled before changed records are fetched. Errors inside are
            ' logged and swallowed, so the refresh carries on regardless.
            Call HandlesDeletedListFromQB()

            ' The status globals checked below come from the GetAttributes call that follows this
            ' request. They therefore describe the changed-records query, not the deleted-list
            ' query that ran just before.
            Call SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A False return here does not undo deletions already applied by the deleted-record
            ' pass above.
            If gResponse = "" Then
                Call glog.LogEntry(gError, "Terms: " + gStatusMessage, gMyName, False)
                Return False
            End If

            Call GetAttributes(TableNameQB)

            If gStatusCode = "-1" Then
                Call glog.LogEntry(gError, "Terms: " + gStatusMessage, gMyName, False)
                Return False
            End If


            ' Only status "0" writes changed records. Every other code falls to the message checks
            ' below, and all of them return False.
            If gStatusCode = "0" Then
                Call TraceRefreshSave(TableNameQB)

                Call WalkTermsQueryRs(termsObj)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Computed as in Populate, after parsing, so RecordEvent during the writes counts
                ' only the changed records. With 1 standard and 1 date-driven change, the writers
                ' report 1/2 and then 2/2.
                gtotalRecord = termsObj.standardTermsList.Count + termsObj.dateDrivenTermsList.Count
                gRecordSent = 0
                ' No connection is opened here. The writers use the provider connection objects
                ' (oConnAccess, oConnSQL, oConnMySQL or oConnOracle) in whatever state they
                ' already are.
                Call SendResponseToDatabase(termsObj)

                ' True is returned once the writers have run, whatever their per-term outcomes.
                Return True
            End If

            ' Returns False when nothing has changed, whereas Populate returns True for the same
            ' message. A False from this method therefore does not by itself mean failure; only
            ' the log level tells the cases apart.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gInfo, "Terms table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Terms table. A query request did not find a matching object in QuickBooks" Then
                Call glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                Call glog.LogEntry(gError, "Error Refreshing Terms table. " + gStatusMessage, gMyName, False)
                Return False
            End If

        Catch Ex As Exception
            Call glog.LogEntry(gError, "Error Refreshing Terms table. " + Ex.Message, gMyName, False)
            ' Recorded through NewError under the QuickBooks table name with an empty key, because
            ' the failure is not tied to one record.
            Call NewError(TableNameQB, "Error Refreshing ", Ex.Message, "")

            Return False
        End Try
    End Function

#Region "ListDeleted functionalities"
    ''' <summary>
    ''' Reads the list of deleted terms from QuickBooks, then applies one or both user options:
    ''' deleting the rows from the database and passing each deleted entry on to
    ''' SendListDeletedRecordsToDatabase. Both options may be on together.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        ' A single Try covers the request, the attribute read and both loops. An exception from
        ' any per-entry delete or send stops processing of the remaining deleted entries, because
        ' the catch does not resume the loop.
        Try
            ' The deleted-list request is separate from the refresh request and uses the same
            ' table name and enumeration pair.
            Call SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            ' GetAttributesListDeleted sets the gStatusCode that is read just below, so it must
            ' follow the request. It is a separate reader from the GetAttributes used for query
            ' replies.
            Call GetAttributesListDeleted()

            ' Only status "0" acts on the list. Any other code does nothing and logs nothing here.
            If gStatusCode = "0" Then

                ' The loops below iterate the shared gListDeletedRetList after this walk, so they
                ' act on whatever entries the walk leaves there.
                Call WalkListDeletedRetQueryRs()
                '**********************************************
                ' User requested the records be deleted from the database
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim DeletedRecordSuccessful As Boolean = True
                    ' Entries are processed in list order, and each entry's ListID is the key for
                    ' all three deletes. A delete that fails without throwing does not stop the
                    ' loop.
                    For Each obj In gListDeletedRetList
                        ' Both child tables are cleared for every ListID, whichever subtype it
                        ' belonged to. Child rows are removed before the parent row in terms.
                        DeleteChildRecordFromDB("datedriventerms", obj.ListID)
                        DeleteChildRecordFromDB("standardterms", obj.ListID)
                        ' The success flag is declared once before the loop and passed on each
                        ' call; the log entry is written only when it is True after the call.
                        DeleteListRecordFromDB(TableNameDB, obj.ListID, DeletedRecordSuccessful)
                        If DeletedRecordSuccessful Then
                            ' The log entry uses "ListDeleted" as its source rather than gMyName,
                            ' and PrintData supplies the entry text.
                            Call glog.LogEntry(gInfo, obj.PrintData(), "ListDeleted", False)
                        End If

                    Next
                End If
                '*********************************************
                'User requested the records be sent to the database by calling an external DLL
                If gSendDeletedRecordsToDatabase Then
                    For Each obj In gListDeletedRetList
                        ' Sending runs after deletion over the same list, so both options can act
                        ' on one record in the same pass.
                        Call SendListDeletedRecordsToDatabase(obj)
                    Next
                End If
            End If

        Catch Ex As Exception
            Call glog.LogEntry(gError, "Error HandlesDeletedListFromQB Terms table. " + Ex.Message, gMyName, False)
            ' NewError receives "HandlesDeletedListFromQB" as the operation and no record key,
            ' even when the failure happened inside a per-entry delete.
            Call NewError(TableNameQB, "HandlesDeletedListFromQB", Ex.Message, "")
        End Try
    End Sub

#End Region

#Region "UpdateOperations AddRq"
    ''' <summary>
    ''' Sends database rows marked "add" or "refresh" to QuickBooks, date-driven terms before
    ''' standard terms. It returns True once both loops finish, even if individual records failed.
    ''' Per-record failures are only logged and passed to NewError.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' Per-record failures are caught inside each loop. Only exceptions from loading rows or
        ' from reading the table counts reach the outer handler and make the method return False.
        Try
            Dim RecNum As Integer

            Call glog.LogEntry(gInfo, "Updating to QuickBooks. Terms table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Terms table.")

            'initialize counter
            gRecordSent = 0

            ' RecNum starts at 1 and rises once per loaded record: on success, on failure, and for
            ' a row with an unrecognised Operation. It continues from the date-driven list into
            ' the standard list. With 2 date-driven and 3 standard rows, the request IDs are 1 and
            ' 2, then 3, 4 and 5, so they stay unique within one run.
            RecNum = 1
            ' The request and response lists are recreated for each run and receive one
            ' ListID-keyed entry per add attempt.
            GlobalVariable.gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both lists are shared globals. The add routines append a pair of ListID and text to
            ' each list on every add attempt, including failed validations, while the refresh
            ' routines add nothing.
            GlobalVariable.gRequestXmlList = New List(Of Tuple(Of String, String))

            ' All rows are gathered into these local lists before any QuickBooks call, so each
            ' reader is closed before the first request is sent.
            Dim DateDrivenTermsAddList As New List(Of DateDrivenTerms)
            Dim StandardTermsAddList As New List(Of StandardTerms)


            '****************************************************
            'Load for add DateDrivenTerms
            '****************************************************
            RaiseEvent StatusEvent("Querying database...")
            ' Cancel is checked before loading and again before processing, and each per-record
            ' routine checks it once more.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'User wants to Refresh records.
            dataReaderObject = GetRecordToRefreshByTableName("datedriventerms")
            ' Nothing means there are no rows to load for this query.
            If dataReaderObject Is Nothing Then
                'do nothing
            Else
                ' Each row becomes a fresh DateDrivenTerms through SetDataFromDB. A ListID
                ' returned by both the refresh and the add query appears twice in the list and is
                ' processed once for each occurrence.
                While dataReaderObject.Read
                    Dim tempDateDrivenTerms As New DateDrivenTerms

                    tempDateDrivenTerms.SetDataFromDB(dataReaderObject)
                    DateDrivenTermsAddList.Add(tempDateDrivenTerms)
                End While
                ' Each reader is closed before dataReaderObject is reassigned by the next query.
                dataReaderObject.Close()
            End If

            ' The add query for the same child table runs after the refresh query, and its rows
            ' are appended after the refresh rows in the same list.
            dataReaderObject = GetDataRecordsToAddByTableName("datedriventerms")

            If dataReaderObject Is Nothing Then
                'nothing to do
            Else
                While dataReaderObject.Read
                    Dim tempDateDrivenTerms As New DateDrivenTerms

                    tempDateDrivenTerms.SetDataFromDB(dataReaderObject)
                    DateDrivenTermsAddList.Add(tempDateDrivenTerms)
                End While
                dataReaderObject.Close()
            End If

            '****************************************************
            'Load for add StandardTerms
            '****************************************************
            dataReaderObject = GetRecordToRefreshByTableName("standardterms")
            ' The standard subtype is loaded with the same two queries in the same order, refresh
            ' rows first.
            If dataReaderObject Is Nothing Then
                'do nothing
            Else
                While dataReaderObject.Read
                    Dim tempStandardTerms As New StandardTerms

                    tempStandardTerms.SetDataFromDB(dataReaderObject)
                    StandardTermsAddList.Add(tempStandardTerms)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName("standardterms")

            If dataReaderObject Is Nothing Then
                'nothing to do
            Else
                While dataReaderObject.Read
                    Dim tempStandardTerms As New StandardTerms

                    tempStandardTerms.SetDataFromDB(dataReaderObject)
                    StandardTermsAddList.Add(tempStandardTerms)
                End While
                dataReaderObject.Close()
            End If

            '****************************************************
            'Process for add DateDrivenTerms
            '****************************************************
            If gCancel Then
                ' A cancel here returns False after all four readers have been closed and before
                ' anything has been sent.
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Progress totals are set per subtype. RecordEvent during the date-driven loop reports
            ' against the date-driven insert count, and the globals are switched to the standard
            ' counts before the next loop.
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB("datedriventerms").InsertCount
            ' The counts come from the table list entry for the child table, not from the number
            ' of rows loaded above. gRecordAddCount is the total the add routines pass to
            ' RecordEvent.
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB("datedriventerms").RefreshCount

            ' Rows are processed in load order: date-driven refresh rows, date-driven add rows,
            ' then standard refresh rows and standard add rows. Refresh rows therefore reach
            ' QuickBooks before add rows of the same subtype.
            For Each tempDateDrivenTerms In DateDrivenTermsAddList
                Try
                    ' gIDKEYUpdating and gUserData must be set before either routine runs. The
                    ' refresh routines query QuickBooks by gIDKEYUpdating rather than by their
                    ' parameter, and both routines report errors against it.
                    gIDKEYUpdating = tempDateDrivenTerms.ListID
                    gUserData = tempDateDrivenTerms.UserData
                    ' The two checks are independent. A row whose Operation is neither "add" nor
                    ' "refresh" does nothing but still consumes a request number below.
                    If tempDateDrivenTerms.Operation = "add" Then
                        ' Only add rows place RecNum in a request header. A refresh row advances
                        ' it without sending it.
                        AddRecordsDateDrivenTerms(tempDateDrivenTerms, RecNum)
                    End If
                    If tempDateDrivenTerms.Operation = "refresh" Then
                        RefreshRecordsDateDrivenTerms(tempDateDrivenTerms)
                    End If

                    RecNum = RecNum + 1
                Catch Ex As Exception
                    ' The request number also advances when a record throws, so later IDs do not
                    ' depend on earlier outcomes.
                    RecNum = RecNum + 1
                    ' The logged ListID is read from the row itself, while NewError uses
                    ' gIDKEYUpdating. The two differ only if the exception came before
                    ' gIDKEYUpdating was assigned, in which case it still holds the previous row's
                    ' key.
                    Call glog.LogEntry(gError, "Error Updating QuickBooks DateDrivenTerms table. ListID:" + tempDateDrivenTerms.ListID + ". " + Ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", Ex.Message, gIDKEYUpdating)
                End Try
            Next

            '****************************************************
            'Process for add StandardTerms
            '****************************************************
            GlobalVariable.gRecordAddCount = gTableList.GetTableByTableNameDB("standardterms").InsertCount
            ' The standard counts replace the date-driven ones only here, after the date-driven
            ' loop has finished with every row.
            GlobalVariable.gRecordRefreshCount = gTableList.GetTableByTableNameDB("standardterms").RefreshCount

            ' The standard loop mirrors the date-driven one, with the same global setup, the same
            ' two independent Operation checks and the same per-row catch.
            For Each tempStandardTerms In StandardTermsAddList
                Try
                    gIDKEYUpdating = tempStandardTerms.ListID
                    gUserData = tempStandardTerms.UserData
                    If tempStandardTerms.Operation = "add" Then
                        AddRecordsStandardTerms(tempStandardTerms, RecNum)
                    End If
                    If tempStandardTerms.Operation = "refresh" Then
                        RefreshRecordsStandardTerms(tempStandardTerms)
                    End If

                    RecNum = RecNum + 1
                Catch Ex As Exception
                    RecNum = RecNum + 1
                    Call glog.LogEntry(gError, "Error Updating QuickBooks StandardTerms table. ListID:" + tempStandardTerms.ListID + ". " + Ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", Ex.Message, gIDKEYUpdating)
                End Try
            Next

            Return True

        Catch Ex As Exception
            Call glog.LogEntry(gError, "Error Updating QuickBooks Terms table. " + Ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", Ex.Message, "")
            Return False
        End Try
    End Function

    '    '***************************************************************************************
    '    'DateDrivenTerms Business Rule
    '    '***************************************************************************************
    Private Sub RefreshRecordsDateDrivenTerms(_tempDateDrivenTerms As DateDrivenTerms)
        ' Re-reads one date-driven term from QuickBooks by gIDKEYUpdating, writes the reply to the
        ' database and marks the operation field as "Refreshed". Failures are logged and reported,
        ' and the caller continues with the next row.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            ' A cancel leaves this row untouched, but UpdateQB still advances RecNum and moves on.
            ' Each remaining add or refresh row then reaches its own cancel check and raises
            ' CancelEvent again.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Query QuickBooks for update.

            Call SendRequestToQB_ListID("DateDrivenTerms", EnumTableName, gIDKEYUpdating)

            ' Attributes are read under the subtype name. The success test below depends on the
            ' gStatusSeverity and gResponse values this leaves.
            Call GetAttributes("DateDrivenTerms")

            ' Any severity other than "Error" counts as success, provided a reply came back.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' termsObj is replaced here, so after a refresh it holds only this one reply's
                ' records and none from an earlier Populate or refresh.
                termsObj = New Terms
                ' With no response text and no flags, the parser reads gResponse and looks for the
                ' query wrappers, so this relies on the per-ListID request having left its reply
                ' there.
                Call WalkTermsQueryRs(termsObj)

                ' This is the same writer that Populate uses, so the reply's record goes to the
                ' parent terms row and the datedriventerms row by update or insert, under the
                ' writers' lookup conditions.
                Call SendResponseToDatabase(termsObj)
                ' SetOperationFieldListID takes only a table and a ListID, so the outcome text
                ' travels through gOperationResult, which is assigned just before each such call
                ' in this class.
                gOperationResult = "Refreshed"
                mTempDateDrivenTerms.UserData = gUserData
                ' mTempDateDrivenTerms is the field last set by WalkDateDrivenTermsRet, so the
                ' ListID marked here is the one read back from this response. When the response
                ' yielded no date-driven record, it still refers to whatever an earlier parse
                ' left.
                Call SetOperationFieldListID("datedriventerms", mTempDateDrivenTerms.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message is logged as a warning in addition to the error entry that
                ' follows.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    Call glog.LogEntry(gWarning, "DateDrivenTerms is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                End If
                Call glog.LogEntry(gError, "Error Refreshing database DateDrivenTerms Table. " + gStatusMessage, gMyName, False)
                ' NewError gets the subtype name as the table and gIDKEYUpdating as the key, which
                ' ties the failure to the database row being refreshed.
                Call NewError("DateDrivenTerms", "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch Ex As Exception
            'Push the error.
            Call glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. DateDrivenTerms table. ListID:" + _tempDateDrivenTerms.ListID + ". " + Ex.Message, gMyName, False)
            ' The key is gIDKEYUpdating, which UpdateQB set from this row's ListID before calling.
            Call NewError("DateDrivenTerms", "RefreshRecords", Ex.Message, gIDKEYUpdating)
            'Proceed to the next row.
        End Try
    End Sub

    ''' <summary>
    ''' Validates one database row, builds and sends an add request numbered by _requestID, records
    ''' the request and reply, and then either rewrites the database copy from the reply or just
    ''' records the outcome. Errors are logged and reported, and the caller moves to the next row.
    ''' </summary>
    Private Sub AddRecordsDateDrivenTerms(_tempDateDrivenTerms As DateDrivenTerms, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' A cancel here returns before validation, so no request or response pair is recorded
            ' for this row.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ResponseXML As String

            _ResponseXML = ""

            ' CheckBeforeSend_AddRq returns "" when the record may be sent. Any other text is the
            ' validation message, stored as the response, logged and reported.
            _ResponseXML = _tempDateDrivenTerms.CheckBeforeSend_AddRq

            If _ResponseXML = "" Then
                ' Header, body and footer are built into gXmlBuilder in this order before
                ' NewSendRequest. The header carries _requestID so requests and replies can be
                ' matched by number.
                Call BuildXmlTableHeaderAddRq("DateDrivenTerms", _requestID)

                ' A non-empty result from BuildXml_AddRq (which has logged and recorded the
                ' error) ends the add for this record. Nothing is sent, and the row is marked as a
                ' failed add.
                _ResponseXML = _tempDateDrivenTerms.BuildXml_AddRq
                If _ResponseXML <> "" Then
                    ' The request recorded on this path has no footer, since the footer is added
                    ' only after the body builds without error.
                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, gXmlBuilder.GetXmlRequest))
                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, _ResponseXML))
                    ' This path marks the row as an error unconditionally. A validation failure,
                    ' by contrast, marks it only when gSetOperationFieldToResult is on.
                    gOperationResult = "Error"
                    Call SetOperationFieldListID("datedriventerms", _tempDateDrivenTerms.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                ' The footer closes the request only after the body built cleanly, and
                ' NewSendRequest then takes the complete text held in gXmlBuilder.
                Call BuildXmlTableFooterAddRq("DateDrivenTerms")
                ' The reply is kept in gResponse because GetAttributesFromAddRs and the re-parse
                ' below both read it there.
                gResponse = gXmlBuilder.NewSendRequest()

                ' GetAttributesFromAddRs sets gResponseQBError and gStatusSeverity, and these two
                ' values decide the outcome and the success test below.
                Call GetAttributesFromAddRs("DateDrivenTerms")

                ' QuickBooks error text takes precedence over the reported severity.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    ' Without QuickBooks error text, the reported severity is used unchanged as
                    ' the outcome text.
                    gOperationResult = gStatusSeverity
                End If

                ' The request is recorded after sending, so the stored text is what was sent,
                ' keyed by the database ListID.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, gXmlBuilder.GetXmlRequest))

                ' The QuickBooks error text is appended to the reply, so when there is no error
                ' the stored response equals gResponse.
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, gResponse + gResponseQBError))
                ' gRecordAdded counts only successful adds, just before RecordEvent is raised.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordAdded = GlobalVariable.gRecordAdded + 1
                    ' RecordEvent here uses the add counters, not the gRecordSent and gtotalRecord
                    ' pair used by the database writers.
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)

                    ' With gRefreshDatabase, the database copy is replaced by what the add reply
                    ' returned. The child row and then the parent row are removed under the
                    ' database ListID, and the reply is parsed and written back.
                    If GlobalVariable.gRefreshDatabase = True Then

                        ' The child row is deleted before the parent row, the same order the
                        ' deleted-record pass uses. Both deletes use the ListID read from the
                        ' database, which is the key the row was stored under before the add.
                        DeleteListRecordFromDB("datedriventerms", _tempDateDrivenTerms.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, _tempDateDrivenTerms.ListID, False)

                        RaiseEvent StatusEvent("Record deleted on the database...")
                        ' A fresh Terms object ensures that only the reply to this add is written
                        ' back.
                        termsObj = New Terms
                        ' Passing True as the fourth argument makes the parser look for
                        ' DateDrivenTermsAddRs in this reply.
                        Call WalkTermsQueryRs(termsObj, gResponse, False, True)

                        ' If the deletes above removed both rows, the writer's lookups find no
                        ' match and the reply is written as new parent and child rows.
                        Call SendResponseToDatabase(termsObj)

                        gOperationResult = "Added"
                        ' The row was deleted under its database ListID and rewritten under the
                        ' ListID read from the reply, so marking through mTempDateDrivenTerms
                        ' targets the newly written row.
                        Call SetOperationFieldListID("datedriventerms", mTempDateDrivenTerms.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' Without gRefreshDatabase, the result is written only when
                        ' gSetOperationFieldToResult is on, and it is marked on the datedriventerms table.
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Added"
                            Call SetOperationFieldListID("datedriventerms", _tempDateDrivenTerms.ListID)
                        End If
                    End If
                Else
                    ' A reply marked as an error, or an empty reply, lands here. gStatusMessage
                    ' carries the QuickBooks text to both NewError and the log.
                    Call NewError("DateDrivenTerms", "AddRecordsDateDrivenTerms", gStatusMessage, gIDKEYUpdating)
                    Call glog.LogEntry(gError, "Error adding record. Table: DateDrivenTerms. " + gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    ' On a QuickBooks error, the operation field is marked regardless of
                    ' gSetOperationFieldToResult.
                    Call SetOperationFieldListID("datedriventerms", _tempDateDrivenTerms.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempDateDrivenTerms.ListID, _ResponseXML))
                ' The validation text is logged with the database ListID. The same text was stored
                ' as this row's response just above.
                Call glog.LogEntry(gError, "DateDrivenTerms table. ListID: " + _tempDateDrivenTerms.ListID + ". Error . " + _ResponseXML, gMyName, False)
                ' On a validation failure, the operation field is marked only when
                ' gSetOperationFieldToResult is on.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    Call SetOperationFieldListID("datedriventerms", _tempDateDrivenTerms.ListID)
                End If

                ' On this path NewError receives the validation message itself rather than
                ' gStatusMessage.
                Call NewError("DateDrivenTerms", "AddRecordsDateDrivenTerms", _ResponseXML, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch Ex As Exception
            'Push the error.
            Call glog.LogEntry(gError, "Error adding record to QuickBooks from database. DateDrivenTerms table. ListID:" + _tempDateDrivenTerms.ListID + ". " + Ex.Message, gMyName, False)
            Call NewError("DateDrivenTerms", "AddRecordsDateDrivenTerms", Ex.Message, gIDKEYUpdating)
            'Proceed to the next row.
        End Try
    End Sub
    '    '***************************************************************************************
    '    'StandardTerms Business Rule
    '    '***************************************************************************************
    Private Sub RefreshRecordsStandardTerms(_tempStandardTerms As StandardTerms)
        ' Standard counterpart of the date-driven refresh: the same sequence of query by
        ' gIDKEYUpdating, parse, write and mark, with the standardterms table marked.
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            ' A cancel returns before the query and leaves this row as it is. UpdateQB still
            ' advances RecNum for it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Query QuickBooks for update.

            Call SendRequestToQB_ListID("StandardTerms", EnumTableName, gIDKEYUpdating)

            ' Attributes are read under the StandardTerms name, the same name the request was sent
            ' under.
            Call GetAttributes("StandardTerms")

            If gStatusSeverity <> "Error" And gResponse <> "" Then
                ' termsObj is replaced so the writer below sees only this reply.
                termsObj = New Terms
                Call WalkTermsQueryRs(termsObj)

                Call SendResponseToDatabase(termsObj)
                gOperationResult = "Refreshed"
                mTempStandardTerms.UserData = gUserData
                ' As on the date-driven side, mTempStandardTerms holds the last standard record
                ' parsed, so the ListID marked is the one read back from the response rather than
                ' _tempStandardTerms.
                Call SetOperationFieldListID("standardterms", mTempStandardTerms.ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    Call glog.LogEntry(gWarning, "StandardTerms is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                End If
                Call glog.LogEntry(gError, "Error Refreshing database StandardTerms Table. " + gStatusMessage, gMyName, False)
                Call NewError("StandardTerms", "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch Ex As Exception
            'Push the error.
            Call glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. StandardTerms table. ListID:" + _tempStandardTerms.ListID + ". " + Ex.Message, gMyName, False)
            Call NewError("StandardTerms", "RefreshRecords", Ex.Message, gIDKEYUpdating)
            'Proceed to the next row.
        End Try
    End Sub

    ''' <summary>
    ''' Standard counterpart of AddRecordsDateDrivenTerms: the same validate, build, send and record
    ''' sequence under the StandardTerms name, marking the standardterms table. It differs only when
    ''' gRefreshDatabase is off, where it logs a warning instead of marking the row.
    ''' </summary>
    Private Sub AddRecordsStandardTerms(_tempStandardTerms As StandardTerms, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ResponseXML As String
            _ResponseXML = ""

            ' Validation runs on the database row before any XML is built. A non-empty result
            ' skips the header, the body and the send.
            _ResponseXML = _tempStandardTerms.CheckBeforeSend_AddRq

            If _ResponseXML = "" Then
                Call BuildXmlTableHeaderAddRq("StandardTerms", _requestID)

                _ResponseXML = _tempStandardTerms.BuildXml_AddRq
                If _ResponseXML <> "" Then
                    GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, gXmlBuilder.GetXmlRequest))
                    GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, _ResponseXML))
                    gOperationResult = "Error"
                    Call SetOperationFieldListID("standardterms", _tempStandardTerms.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If

                Call BuildXmlTableFooterAddRq("StandardTerms")
                gResponse = gXmlBuilder.NewSendRequest()

                Call GetAttributesFromAddRs("StandardTerms")

                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, gXmlBuilder.GetXmlRequest))

                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, gResponse + gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordAdded = GlobalVariable.gRecordAdded + 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)

                    If GlobalVariable.gRefreshDatabase = True Then

                        ' The child row is deleted first and then the parent, the same order as on
                        ' the date-driven path and in the deleted-record pass.
                        DeleteListRecordFromDB("standardterms", _tempStandardTerms.ListID, False)
                        DeleteListRecordFromDB(TableNameDB, _tempStandardTerms.ListID, False)

                        RaiseEvent StatusEvent("Record deleted on the database...")
                        termsObj = New Terms
                        ' Passing True as the third argument makes the parser look for
                        ' StandardTermsAddRs in this reply.
                        Call WalkTermsQueryRs(termsObj, gResponse, True)

                        Call SendResponseToDatabase(termsObj)

                        gOperationResult = "Added"
                        ' As on the date-driven side, the mark uses the ListID parsed from the
                        ' reply, which is the key the row was just rewritten under.
                        Call SetOperationFieldListID("standardterms", mTempStandardTerms.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' On the standard path without gRefreshDatabase, only this warning is
                        ' logged and the operation field is left as it was.
                        Call glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    Call NewError("StandardTerms", "AddRecordsStandardTerms", gStatusMessage, gIDKEYUpdating)
                    Call glog.LogEntry(gError, "Error adding record. Table: StandardTerms. " + gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    Call SetOperationFieldListID("standardterms", _tempStandardTerms.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(_tempStandardTerms.ListID, _ResponseXML))
                Call glog.LogEntry(gError, "StandardTerms table. ListID: " + _tempStandardTerms.ListID + ". Error . " + _ResponseXML, gMyName, False)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    Call SetOperationFieldListID("standardterms", _tempStandardTerms.ListID)
                End If

                Call NewError("StandardTerms", "AddRecordsStandardTerms", _ResponseXML, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch Ex As Exception
            'Push the error.
            Call glog.LogEntry(gError, "Error adding record to QuickBooks from database. StandardTerms table. ListID:" + _tempStandardTerms.ListID + ". " + Ex.Message, gMyName, False)
            Call NewError("StandardTerms", "AddRecordsStandardTerms", Ex.Message, gIDKEYUpdating)
            'Proceed to the next row.
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Hands the parsed lists to the writer for the configured database type. Each writer uses that
    ''' provider's connection object and writes date-driven terms before standard terms.
    ''' </summary>
    Private Sub SendResponseToDatabase(_termsObj As Terms)
        Try
            ' Any DbType not listed here writes nothing and logs nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_termsObj)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_termsObj)
                ' Azure goes through the SQL Server writer and therefore through oConnSQL and
                ' SqlClient commands.
                Case DatabaseType.Azure
                    SQLServerPopulate(_termsObj)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_termsObj)
                Case DatabaseType.Oracle
                    OraclePopulate(_termsObj)
            End Select
        Catch Ex As Exception
            ' Each writer catches per-term errors itself, so this catch only sees exceptions that
            ' escape those loops.
            Call glog.LogEntry(gError, "Error Sending Terms Response to database. " + Ex.Message, gMyName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes both subtype lists to Access through OLE DB, running one parent and one child
    ''' statement per term. Update or insert is chosen from COUNT lookups on ListID.
    ''' </summary>
    Private Sub AccessPopulate(_termsObj As Terms)
        ' These variables are shared by both loops and by all four statements of a term. Each is
        ' reassigned before use, so no statement reuses text from an earlier one.
        Dim strSQLCount As String = ""
        Dim strSQL As String = ""
        Dim strFields As String = ""
        Dim strValues As String = ""
        ' nCount is Object because the type of the COUNT value from ExecuteScalar depends on the
        ' provider. The later "nCount > 0" is a late-bound numeric comparison that works for all
        ' of them. It is not reset per record and changes only where a count query runs.
        Dim nCount As Object = 0

        ' Each term is written as two rows. The parent row goes in terms, which both subtypes
        ' share and tell apart by TableName; the child row goes in datedriventerms and carries the
        ' subtype fields. The parent is always written first. An exception on the parent skips the
        ' child for that term, while an exception on the child leaves the parent already written.
        ' Either way the catch logs and the loop moves on.
        For Each tempDateDrivenTerms In _termsObj.dateDrivenTermsList
            Try
                ' Cancelling leaves the routine at once. Terms already written stay written, and
                ' the standard terms loop below is skipped entirely.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent rises before the write, so it counts attempted terms rather than
                ' successful ones. Date-driven terms go first: with 2 date-driven and 3 standard
                ' terms, RecordEvent reports 1/5 and 2/5 here, then 3/5 to 5/5 in the standard
                ' loop.
                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: DateDrivenTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when one of these three conditions holds.
                ' Otherwise nCount is never assigned in this routine and stays at its initial 0.
                ' Every row then takes the insert branch with no lookup, which matches the
                ' Populate path that clears or recreates the tables when gAppendData is "del" and
                ' gTableHasRecords is False.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' This lookup counts rows in the parent table only. The child table gets its
                    ' own lookup after the parent statement has run.
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    ' The lookup command gets its connection through the constructor, while the
                    ' update and insert commands below set .Connection after construction. All of
                    ' them use oConnAccess.
                    commandAccess = New System.Data.OleDb.OleDbCommand(strSQLCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    ' ExecuteScalar returns the first column of the first row, which is the COUNT
                    ' value. A ListID stored twice gives 2, takes the update branch, and the
                    ' update then changes both rows.
                    nCount = commandAccess.ExecuteScalar()
                End If
                ' A count of zero, or no lookup at all, leads to an insert. Any positive count
                ' leads to an update.
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    ' The SET list starts with Name and every later field adds a leading comma.
                    ' For a term named Net 30 with no UserData, the text becomes: UPDATE terms Set
                    ' Name=@Name,TableName=@TableName WHERE ListID=@ListID.
                    commandAccess = New OleDbCommand
                    ' OLE DB command text binds parameters by position, not by name. The
                    ' AddWithValue calls must follow the order of the placeholders in strSQL:
                    ' Name, TableName, UserData, then ListID for the WHERE clause. Reordering the
                    ' blocks puts values into the wrong columns without raising an error.
                    With commandAccess
                        .Parameters.Clear()

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        ' TableName is written on every update and insert, so the parent row
                        ' always records which child table holds the term's detail fields.
                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strSQL = strSQL & ",TableName=@TableName"

                        ' An empty UserData is not written, so an update keeps whatever UserData
                        ' the row already has rather than clearing it.
                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count statements, not terms. A new term adds 2
                    ' to gRowsAdded (parent and child), and an existing one adds 2 to
                    ' gRowsUpdated. A term whose parent exists but whose child does not adds 1 to
                    ' each.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    ' The insert text is assembled from three parts: the fixed opening, the field
                    ' list and the matching placeholder list.
                    strSQL = "INSERT INTO terms ( "
                    commandAccess = New OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        ' ListID opens both lists without a leading comma, and every later field
                        ' adds its own comma.
                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' Fields and placeholders grow in step. For a term with a ListID and a
                        ' Name but no UserData, this yields: INSERT INTO terms (
                        ' ListID,Name,TableName ) VALUES ( @ListID,@Name,@TableName ).
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' This second lookup overwrites the parent's count in nCount, so the child row
                ' chooses update or insert by its own count. A term whose parent existed but whose
                ' child did not gets a parent update and a child insert.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(strSQLCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    nCount = commandAccess.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE datedriventerms Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated opens the SET list without a comma. When it is empty, the
                        ' next field's leading comma is removed by the Replace further down.
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text produced by DateTimeFromQBToDB using the
                            ' current culture. Text it cannot read throws, and the whole term goes
                            ' to the catch with this statement unexecuted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        If tempDateDrivenTerms.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                            ' Integer.Parse and Convert.ToDecimal below throw on text they cannot
                            ' read, which also sends the term to the catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        ' Integer.Parse reads day values such as "15" using the current culture.
                        ' Surrounding spaces and a sign are accepted, but text such as "15.0"
                        ' throws.
                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strSQL = strSQL & ",DayOfMonthDue=@DayOfMonthDue"
                        End If

                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strSQL = strSQL & ",DueNextMonthDays=@DueNextMonthDays"
                        End If

                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strSQL = strSQL & ",DiscountDayOfMonth=@DiscountDayOfMonth"
                        End If

                        ' Convert.ToDecimal also uses the current culture, so the decimal
                        ' separator in the stored text must match that culture.
                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        ' With no TimeCreated but a TimeModified, the text reads UPDATE
                        ' datedriventerms Set ,TimeModified=@TimeModified, and this Replace turns
                        ' it into UPDATE datedriventerms Set TimeModified=@TimeModified. It
                        ' matches only when the comma directly follows Set.
                        strSQL = strSQL.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")
                        ' ListID is bound last, after every SET parameter, which matches its
                        ' position in the text for positional OLE DB binding.
                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO datedriventerms ( "
                    commandAccess = New OleDbCommand

                    ' Positional binding applies here as well. The field list, the value list and
                    ' the parameter collection are all built in the same order (ListID,
                    ' TimeCreated, TimeModified, EditSequence, Name, IsActive, DayOfMonthDue,
                    ' DueNextMonthDays, DiscountDayOfMonth, DiscountPct). All three must stay
                    ' aligned when a column is added or moved.
                    With commandAccess
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strFields = strFields & ",DayOfMonthDue"
                            strValues = strValues & ",@DayOfMonthDue"
                        End If
                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strFields = strFields & ",DueNextMonthDays"
                            strValues = strValues & ",@DueNextMonthDays"
                        End If
                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strFields = strFields & ",DiscountDayOfMonth"
                            strValues = strValues & ",@DiscountDayOfMonth"
                        End If
                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        ' A term with only ListID, Name, IsActive and DiscountPct gives INSERT
                        ' INTO datedriventerms ( ListID,Name,IsActive,DiscountPct ) VALUES (
                        ' @ListID,@Name,@IsActive,@DiscountPct ), with four parameters in that
                        ' order.
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating Access db. ListID:" + tempDateDrivenTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                ' strSQL is cleared at the start of each term. The logged text is therefore the
                ' statement of the failing term, only partly built if a conversion threw. NewError
                ' receives an empty key here, so only the log line carries the ListID.
                Call NewError(TableNameQB, "Populating Access", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

        ' Standard terms follow the same parent-then-child pattern, with standardterms as the
        ' child table and "standardterms" as the TableName value. Their progress numbers continue
        ' from where the date-driven loop stopped.
        For Each tempStandardTerms In _termsObj.standardTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: " & "StandardTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup condition is the same global test as in the date-driven loop, so
                ' either both subtypes look up every term or both insert directly.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(strSQLCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandAccess.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        ' The value differs from the date-driven loop. If a parent row already
                        ' exists with the other value, an update overwrites its TableName.
                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strSQL = strSQL & ",TableName=@TableName"

                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandAccess = New OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The child lookup targets standardterms only. A ListID that already has a
                    ' datedriventerms row keeps that row, because only the standard child table is
                    ' checked and written here.
                    strSQLCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(strSQLCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandAccess.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE standardterms Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        ' StdDueDays and StdDiscountDays are parsed as integers like the
                        ' date-driven day fields. Non-numeric text sends the term to the catch
                        ' after its parent row has already been written.
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strSQL = strSQL & ",StdDueDays=@StdDueDays"
                        End If

                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strSQL = strSQL & ",StdDiscountDays=@StdDiscountDays"
                        End If

                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        ' This is the same leading-comma repair as for the date-driven child
                        ' table, applied to the standardterms text.
                        strSQL = strSQL.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")
                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    ' The standard child insert uses the order ListID, TimeCreated, TimeModified,
                    ' EditSequence, Name, IsActive, StdDueDays, StdDiscountDays, DiscountPct. The
                    ' parameter additions follow the same order for positional binding.
                    strSQL = "INSERT INTO standardterms ( "
                    commandAccess = New OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strFields = strFields & ",StdDueDays"
                            strValues = strValues & ",@StdDueDays"
                        End If
                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strFields = strFields & ",StdDiscountDays"
                            strValues = strValues & ",@StdDiscountDays"
                        End If
                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating Access db. ListID:" + tempStandardTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Access", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Writer for SQL Server and Azure. It follows AccessPopulate statement for statement on
    ''' oConnSQL with SqlCommand, but SqlClient matches @ placeholders by name, so the order of the
    ''' AddWithValue calls does not decide which column gets which value.
    ''' </summary>
    Private Sub SQLServerPopulate(_termsObj As Terms)
        Dim strSQLCount As String = ""
        Dim strSQL As String = ""
        Dim strFields As String = ""
        Dim strValues As String = ""
        Dim nCount As Object = 0

        ' Date-driven terms are again written before standard terms, and each term's parent
        ' statement runs before its child statement.
        For Each tempDateDrivenTerms In _termsObj.dateDrivenTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: DateDrivenTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup is skipped under the same conditions as in the Access writer. nCount
                ' then stays at its initial 0 and every statement is an insert.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    ' COUNT(*) comes back as an integer from SqlClient; it is held in the Object
                    ' nCount like the other providers' results.
                    commandSQL = New System.Data.SqlClient.SqlCommand(strSQLCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    nCount = commandSQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strSQL = strSQL & ",TableName=@TableName"

                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    ' A failing statement, such as a constraint violation, surfaces as an
                    ' exception here. The term goes to the catch and the next term is tried.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' The child lookup replaces the parent count in nCount, as in the Access writer.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandSQL = New System.Data.SqlClient.SqlCommand(strSQLCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    nCount = commandSQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE datedriventerms Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' Convert.ToDateTime yields a DateTime, which AddWithValue sends as a
                        ' date-time parameter rather than as text.
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        ' Convert.ToBoolean yields a Boolean, which AddWithValue sends as a bit
                        ' parameter.
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strSQL = strSQL & ",DayOfMonthDue=@DayOfMonthDue"
                        End If

                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strSQL = strSQL & ",DueNextMonthDays=@DueNextMonthDays"
                        End If

                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strSQL = strSQL & ",DiscountDayOfMonth=@DiscountDayOfMonth"
                        End If

                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        ' Removes the comma left when TimeCreated was empty, as in the Access
                        ' writer.
                        strSQL = strSQL.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")
                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO datedriventerms ( "
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strFields = strFields & ",DayOfMonthDue"
                            strValues = strValues & ",@DayOfMonthDue"
                        End If
                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strFields = strFields & ",DueNextMonthDays"
                            strValues = strValues & ",@DueNextMonthDays"
                        End If
                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strFields = strFields & ",DiscountDayOfMonth"
                            strValues = strValues & ",@DiscountDayOfMonth"
                        End If
                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        ' A term with only ListID, TimeModified and DayOfMonthDue gives INSERT
                        ' INTO datedriventerms ( ListID,TimeModified,DayOfMonthDue ) VALUES (
                        ' @ListID,@TimeModified,@DayOfMonthDue ).
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating SQL db. ListID:" + tempDateDrivenTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                ' The operation text names SQL, so the log and error entries tell this writer
                ' apart from the Access one, including for Azure.
                Call NewError(TableNameQB, "Populating SQL", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

        ' Standard terms continue the same gRecordSent count and use the same per-term Try, so one
        ' failing term does not stop the rest.
        For Each tempStandardTerms In _termsObj.standardTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: " & "StandardTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    commandSQL = New System.Data.SqlClient.SqlCommand(strSQLCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandSQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strSQL = strSQL & ",TableName=@TableName"

                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandSQL = New System.Data.SqlClient.SqlCommand(strSQLCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandSQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE standardterms Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        ' The standard day fields follow the same parsing rules as the date-driven
                        ' ones: "30" becomes 30, while "30 days" throws.
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strSQL = strSQL & ",StdDueDays=@StdDueDays"
                        End If

                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strSQL = strSQL & ",StdDiscountDays=@StdDiscountDays"
                        End If

                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        strSQL = strSQL.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")
                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO standardterms ( "
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strFields = strFields & ",StdDueDays"
                            strValues = strValues & ",@StdDueDays"
                        End If
                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strFields = strFields & ",StdDiscountDays"
                            strValues = strValues & ",@StdDiscountDays"
                        End If
                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        ' A standard term with ListID, Name and StdDueDays gives INSERT INTO
                        ' standardterms ( ListID,Name,StdDueDays ) VALUES (
                        ' @ListID,@Name,@StdDueDays ).
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating SQL db. ListID:" + tempStandardTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating SQL", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

    End Sub

    ''' <summary>
    ''' MySQL writer with the same statements and flow as the SQL Server writer, on oConnMySQL with
    ''' MySqlCommand. MySql.Data matches @ placeholders to parameters by name, so parameter order
    ''' does not pair values with columns.
    ''' </summary>
    Private Sub MySQLServerPopulate(_termsObj As Terms)
        Dim strSQLCount As String = ""
        Dim strSQL As String = ""
        Dim strFields As String = ""
        Dim strValues As String = ""
        Dim nCount As Object = 0

        For Each tempDateDrivenTerms In _termsObj.dateDrivenTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: DateDrivenTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup conditions as the other writers. When none of them holds, every term
                ' is inserted without a lookup.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(strSQLCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    ' MySQL returns COUNT(*) as a 64-bit integer. The late-bound comparison with 0
                    ' treats it the same as the other providers' counts.
                    nCount = commandMySQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strSQL = strSQL & ",TableName=@TableName"

                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "datedriventerms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDateDrivenTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(strSQLCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                    nCount = commandMySQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE datedriventerms Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        ' The text is converted while the command is being built, so an IsActive
                        ' value other than true or false, in any letter case, throws before the
                        ' child statement runs. The parent row has already been written by then.
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strSQL = strSQL & ",DayOfMonthDue=@DayOfMonthDue"
                        End If

                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strSQL = strSQL & ",DueNextMonthDays=@DueNextMonthDays"
                        End If

                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strSQL = strSQL & ",DiscountDayOfMonth=@DiscountDayOfMonth"
                        End If

                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        strSQL = strSQL.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")
                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO datedriventerms ( "
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempDateDrivenTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDateDrivenTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempDateDrivenTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.AddWithValue("@DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue))
                            strFields = strFields & ",DayOfMonthDue"
                            strValues = strValues & ",@DayOfMonthDue"
                        End If
                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.AddWithValue("@DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays))
                            strFields = strFields & ",DueNextMonthDays"
                            strValues = strValues & ",@DueNextMonthDays"
                        End If
                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.AddWithValue("@DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth))
                            strFields = strFields & ",DiscountDayOfMonth"
                            strValues = strValues & ",@DiscountDayOfMonth"
                        End If
                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating MySQL db. ListID:" + tempDateDrivenTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating MySQL", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

        ' Standard terms are written after all date-driven terms and continue the progress count
        ' from there.
        For Each tempStandardTerms In _termsObj.standardTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: " & "StandardTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(strSQLCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandMySQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & "Name=@Name"
                        End If

                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strSQL = strSQL & ",TableName=@TableName"

                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        .Parameters.AddWithValue("@TableName", "standardterms")
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",@TableName"
                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempStandardTerms.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(strSQLCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                    nCount = commandMySQL.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE standardterms Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strSQL = strSQL & ",Name=@Name"
                        End If

                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If

                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strSQL = strSQL & ",StdDueDays=@StdDueDays"
                        End If

                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strSQL = strSQL & ",StdDiscountDays=@StdDiscountDays"
                        End If

                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strSQL = strSQL & ",DiscountPct=@DiscountPct"
                        End If

                        strSQL = strSQL.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")
                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strSQL = strSQL & " WHERE ListID=@ListID"
                        End If


                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO standardterms ( "
                    commandMySQL = New MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempStandardTerms.ListID)
                            strFields = strFields & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempStandardTerms.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempStandardTerms.Name)
                            strFields = strFields & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempStandardTerms.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.AddWithValue("@StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays))
                            strFields = strFields & ",StdDueDays"
                            strValues = strValues & ",@StdDueDays"
                        End If
                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.AddWithValue("@StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays))
                            strFields = strFields & ",StdDiscountDays"
                            strValues = strValues & ",@StdDiscountDays"
                        End If
                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",@DiscountPct"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating MySQL db. ListID:" + tempStandardTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating MySQL", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same flow as the other writers, but with :name placeholders and parameter names given
    ''' without the colon. Binding here is positional.
    ''' </summary>
    Private Sub OraclePopulate(_termsObj As Terms)
        Dim strSQLCount As String = ""
        Dim strSQL As String = ""
        Dim strFields As String = ""
        Dim strValues As String = ""
        Dim nCount As Object = 0

        ' As in the other writers, date-driven terms come first, and each Try covers one term's
        ' parent and child statements.
        For Each tempDateDrivenTerms In _termsObj.dateDrivenTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: DateDrivenTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup has a single parameter, so positional binding cannot misplace it.
                    ' The statements below depend on strict ordering.
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(strSQLCount, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                    ' ODP.NET returns the Oracle COUNT(*) as a decimal number, which the
                    ' late-bound comparison with 0 also handles.
                    nCount = commandOracle.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandOracle = New OracleCommand
                    ' ODP.NET binds parameters by position unless BindByName is set, and it is not
                    ' set here. Each OracleParameter must therefore be added in the same order its
                    ' :placeholder appears in strSQL: Name, TableName, UserData, then
                    ' ListID for the WHERE clause. Moving one block changes which value lands in
                    ' which column.
                    With commandOracle
                        .Parameters.Clear()

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempDateDrivenTerms.Name))
                            strSQL = strSQL & "Name=:Name"
                        End If

                        ' The parameter is named TableName without the colon while the text uses
                        ' :TableName. With positional binding, only its place in the collection
                        ' matters.
                        .Parameters.Add(New OracleParameter("TableName", "datedriventerms"))
                        strSQL = strSQL & ",TableName=:TableName"

                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempDateDrivenTerms.UserData))
                            strSQL = strSQL & ",UserData=:UserData"
                        End If

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                            strSQL = strSQL & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' The parent insert order is ListID, Name, TableName, UserData, in the
                        ' field list, the placeholders and the parameters alike. A skipped
                        ' optional field is left out of all three at once.
                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                            strFields = strFields & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempDateDrivenTerms.Name))
                            strFields = strFields & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        .Parameters.Add(New OracleParameter("TableName", "datedriventerms"))
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",:TableName"
                        If tempDateDrivenTerms.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempDateDrivenTerms.UserData))
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If

                        ' A term with ListID, Name and UserData gives INSERT INTO terms (
                        ' ListID,Name,TableName,UserData ) VALUES (
                        ' :ListID,:Name,:TableName,:UserData ).
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' The child lookup again overwrites nCount. Its single :ListID parameter binds
                ' correctly by position.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(strSQLCount, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                    nCount = commandOracle.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE datedriventerms Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' Child update parameters are added in text order: TimeCreated,
                        ' TimeModified, EditSequence, Name, IsActive, DayOfMonthDue,
                        ' DueNextMonthDays, DiscountDayOfMonth, DiscountPct, and then ListID after
                        ' the Replace. Reordering them changes which value lands in which column.
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated)))
                            strSQL = strSQL & "TimeCreated=:TimeCreated"
                        End If

                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified)))
                            strSQL = strSQL & ",TimeModified=:TimeModified"
                        End If

                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempDateDrivenTerms.EditSequence))
                            strSQL = strSQL & ",EditSequence=:EditSequence"
                        End If

                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempDateDrivenTerms.Name))
                            strSQL = strSQL & ",Name=:Name"
                        End If

                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive)))
                            strSQL = strSQL & ",IsActive=:IsActive"
                        End If

                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.Add(New OracleParameter("DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue)))
                            strSQL = strSQL & ",DayOfMonthDue=:DayOfMonthDue"
                        End If

                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.Add(New OracleParameter("DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays)))
                            strSQL = strSQL & ",DueNextMonthDays=:DueNextMonthDays"
                        End If

                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth)))
                            strSQL = strSQL & ",DiscountDayOfMonth=:DiscountDayOfMonth"
                        End If

                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct)))
                            strSQL = strSQL & ",DiscountPct=:DiscountPct"
                        End If


                        ' The Replace edits only the text. Removing the comma leaves the parameter
                        ' order unchanged, so positional binding still lines up.
                        strSQL = strSQL.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")
                        If tempDateDrivenTerms.ListID <> "" Then
                            ' ListID is added last because its placeholder comes last in the text,
                            ' after every SET item.
                            .Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                            strSQL = strSQL & " WHERE ListID=:ListID"
                        End If


                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO datedriventerms ( "
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        If tempDateDrivenTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempDateDrivenTerms.ListID))
                            strFields = strFields & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        If tempDateDrivenTerms.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempDateDrivenTerms.TimeCreated)))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If
                        If tempDateDrivenTerms.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempDateDrivenTerms.TimeModified)))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If
                        If tempDateDrivenTerms.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempDateDrivenTerms.EditSequence))
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If
                        If tempDateDrivenTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempDateDrivenTerms.Name))
                            strFields = strFields & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        If tempDateDrivenTerms.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(tempDateDrivenTerms.IsActive)))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",:IsActive"
                        End If
                        If tempDateDrivenTerms.DayOfMonthDue <> "" Then
                            .Parameters.Add(New OracleParameter("DayOfMonthDue", Integer.Parse(tempDateDrivenTerms.DayOfMonthDue)))
                            strFields = strFields & ",DayOfMonthDue"
                            strValues = strValues & ",:DayOfMonthDue"
                        End If
                        If tempDateDrivenTerms.DueNextMonthDays <> "" Then
                            .Parameters.Add(New OracleParameter("DueNextMonthDays", Integer.Parse(tempDateDrivenTerms.DueNextMonthDays)))
                            strFields = strFields & ",DueNextMonthDays"
                            strValues = strValues & ",:DueNextMonthDays"
                        End If
                        If tempDateDrivenTerms.DiscountDayOfMonth <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountDayOfMonth", Integer.Parse(tempDateDrivenTerms.DiscountDayOfMonth)))
                            strFields = strFields & ",DiscountDayOfMonth"
                            strValues = strValues & ",:DiscountDayOfMonth"
                        End If
                        If tempDateDrivenTerms.DiscountPct <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountPct", Convert.ToDecimal(tempDateDrivenTerms.DiscountPct)))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",:DiscountPct"
                        End If

                        ' A term with only ListID, Name and DayOfMonthDue gives INSERT INTO
                        ' datedriventerms ( ListID,Name,DayOfMonthDue ) VALUES (
                        ' :ListID,:Name,:DayOfMonthDue ).
                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating Oracle db. ListID:" + tempDateDrivenTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Oracle", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next

        ' Standard terms follow with the same per-term structure, writing TableName as
        ' standardterms and the standard child fields.
        For Each tempStandardTerms In _termsObj.standardTermsList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent = gRecordSent + 1
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: " & "StandardTerms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM terms WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(strSQLCount, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                    nCount = commandOracle.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE terms Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempStandardTerms.Name))
                            strSQL = strSQL & "Name=:Name"
                        End If

                        .Parameters.Add(New OracleParameter("TableName", "standardterms"))
                        strSQL = strSQL & ",TableName=:TableName"

                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempStandardTerms.UserData))
                            strSQL = strSQL & ",UserData=:UserData"
                        End If

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                            strSQL = strSQL & " WHERE ListID=:ListID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO terms ( "
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                            strFields = strFields & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempStandardTerms.Name))
                            strFields = strFields & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        .Parameters.Add(New OracleParameter("TableName", "standardterms"))
                        strFields = strFields & ",TableName"
                        strValues = strValues & ",:TableName"
                        If tempStandardTerms.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempStandardTerms.UserData))
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    strSQLCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(strSQLCount, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                    nCount = commandOracle.ExecuteScalar()
                End If
                If nCount > 0 Then
                    'Perform an update
                    strSQL = "UPDATE standardterms Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' The standard child update binds in this order: TimeCreated,
                        ' TimeModified, EditSequence, Name, IsActive, StdDueDays, StdDiscountDays,
                        ' DiscountPct, then ListID.
                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated)))
                            strSQL = strSQL & "TimeCreated=:TimeCreated"
                        End If

                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified)))
                            strSQL = strSQL & ",TimeModified=:TimeModified"
                        End If

                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempStandardTerms.EditSequence))
                            strSQL = strSQL & ",EditSequence=:EditSequence"
                        End If

                        If tempStandardTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempStandardTerms.Name))
                            strSQL = strSQL & ",Name=:Name"
                        End If

                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(tempStandardTerms.IsActive)))
                            strSQL = strSQL & ",IsActive=:IsActive"
                        End If

                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.Add(New OracleParameter("StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays)))
                            strSQL = strSQL & ",StdDueDays=:StdDueDays"
                        End If

                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.Add(New OracleParameter("StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays)))
                            strSQL = strSQL & ",StdDiscountDays=:StdDiscountDays"
                        End If

                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct)))
                            strSQL = strSQL & ",DiscountPct=:DiscountPct"
                        End If

                        strSQL = strSQL.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")
                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                            strSQL = strSQL & " WHERE ListID=:ListID"
                        End If


                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'Perform an insert
                    strFields = ""
                    strValues = ""

                    strSQL = "INSERT INTO standardterms ( "
                    commandOracle = New OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        ' The standard child insert keeps the order ListID, TimeCreated,
                        ' TimeModified, EditSequence, Name, IsActive, StdDueDays, StdDiscountDays,
                        ' DiscountPct in the fields, the placeholders and the parameters.
                        If tempStandardTerms.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempStandardTerms.ListID))
                            strFields = strFields & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        If tempStandardTerms.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempStandardTerms.TimeCreated)))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If
                        If tempStandardTerms.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempStandardTerms.TimeModified)))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If
                        If tempStandardTerms.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempStandardTerms.EditSequence))
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If
                        If tempStandardTerms.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempStandardTerms.Name))
                            strFields = strFields & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        If tempStandardTerms.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", Convert.ToBoolean(tempStandardTerms.IsActive)))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",:IsActive"
                        End If
                        If tempStandardTerms.StdDueDays <> "" Then
                            .Parameters.Add(New OracleParameter("StdDueDays", Integer.Parse(tempStandardTerms.StdDueDays)))
                            strFields = strFields & ",StdDueDays"
                            strValues = strValues & ",:StdDueDays"
                        End If
                        If tempStandardTerms.StdDiscountDays <> "" Then
                            .Parameters.Add(New OracleParameter("StdDiscountDays", Integer.Parse(tempStandardTerms.StdDiscountDays)))
                            strFields = strFields & ",StdDiscountDays"
                            strValues = strValues & ",:StdDiscountDays"
                        End If
                        If tempStandardTerms.DiscountPct <> "" Then
                            .Parameters.Add(New OracleParameter("DiscountPct", Convert.ToDecimal(tempStandardTerms.DiscountPct)))
                            strFields = strFields & ",DiscountPct"
                            strValues = strValues & ",:DiscountPct"
                        End If

                        strSQL = strSQL & strFields & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch Ex As Exception
                'Push the error.
                Call glog.LogEntry(gError, "Error Populating Oracle db. ListID:" + tempStandardTerms.ListID + ". " + strSQL + " " + Ex.Message, gMyName, False)
                Call NewError(TableNameQB, "Populating Oracle", Ex.Message, "")
                'Proceed to the next row.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a reply into _termsObj. An empty _Response means gResponse is read instead. The flags
    ''' choose the wrapper element: StandardTermsAddRs, DateDrivenTermsAddRs, or a TermsQueryRs,
    ''' StandardTermsQueryRs or DateDrivenTermsQueryRs when both are False. If both are True, the
    ''' standard flag wins.
    ''' </summary>
    Private Sub WalkTermsQueryRs(_termsObj As Terms, Optional ByVal _Response As String = "", Optional _AddStandardTermsRs As Boolean = False, Optional _AddDateDrivenTermsRs As Boolean = False)
        ' An exception from loading, from the status conversion or from a node lookup ends the
        ' whole walk, and records added before it stay in the lists. Errors inside a single Ret
        ' walker are caught there instead.
        Try
            ' A new document is built on each call, so nodes from an earlier reply are never mixed
            ' in.
            Dim ResponseXMLDoc As New XmlDocument
            Dim nodes As XmlNodeList

            If _Response <> "" Then
                ' LoadXml throws on empty or malformed text; the catch logs it and the lists stay
                ' unchanged.
                ResponseXMLDoc.LoadXml(_Response)
            Else
                ResponseXMLDoc.LoadXml(gResponse)
            End If

            ' The standard add flag is tested first, which is why it wins when both flags are
            ' True.
            If _AddStandardTermsRs = True Then
                nodes = ResponseXMLDoc.GetElementsByTagName("StandardTermsAddRs")
            ElseIf _AddDateDrivenTermsRs = True Then
                nodes = ResponseXMLDoc.GetElementsByTagName("DateDrivenTermsAddRs")
            Else
                ' The XPath union matches any of the three query wrappers anywhere in the document
                ' and returns them in document order, so the first one found becomes
                ' gResponseNode.
                nodes = ResponseXMLDoc.SelectNodes("//TermsQueryRs | //StandardTermsQueryRs | //DateDrivenTermsQueryRs")
            End If


            ' If no wrapper element matches, nothing is parsed and no error is raised.
            If nodes.Count > 0 Then
                ' gResponseNode is a shared global and is left pointing at the first wrapper
                ' found.
                gResponseNode = nodes.Item(0)

                ' Convert.ToInt32 throws when gStatusCode is empty or not numeric; the catch below
                ' logs it and the lists keep whatever they already hold. A negative code such as
                ' "-1" skips parsing. "0" and positive codes parse whatever Ret elements are
                ' present.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    'populate StandardTermsRet objects
                    Dim stdtermsnodes As XmlNodeList = gResponseNode.SelectNodes("//StandardTermsRet")

                    ' The XPath "//StandardTermsRet" starts at the document root, not at
                    ' gResponseNode. Every StandardTermsRet anywhere in the response is collected,
                    ' and gResponseNode only has to exist for the walk to start.
                    For i As Integer = 0 To stdtermsnodes.Count - 1
                        Dim standardTermsNode As XmlNode = stdtermsnodes.Item(i)
                        ' Each Ret node is passed on its own. A node that throws inside
                        ' WalkStandardTermsRet is logged there and the loop continues.
                        WalkStandardTermsRet(standardTermsNode, _termsObj)
                    Next

                    'populate DateDrivenTermsRet objects
                    Dim datedrivenTermsnodes As XmlNodeList = gResponseNode.SelectNodes("//DateDrivenTermsRet")

                    ' Date-driven records are gathered after standard ones, each in document
                    ' order. The database writers process date-driven terms first regardless.
                    For i As Integer = 0 To datedrivenTermsnodes.Count - 1
                        Dim dateDrivenTermsNode As XmlNode = datedrivenTermsnodes.Item(i)
                        WalkDateDrivenTermsRet(dateDrivenTermsNode, _termsObj)
                    Next
                End If
            End If
        Catch Ex As Exception
            ' The error is logged and recorded with the parser's name as the operation and no key,
            ' since it is not tied to one record.
            Call glog.LogEntry(gError, "Error Parsing Terms Table." + Ex.Message, gMyName, False)
            Call NewError(TableNameQB, "WalkTermsQueryRs", Ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies one DateDrivenTermsRet node's child elements into a new DateDrivenTerms as text,
    ''' converting only the two times, and appends it to the date-driven list.
    ''' </summary>
    Private Sub WalkDateDrivenTermsRet(ByVal DateDrivenTermsRet As XmlNode, ByVal _termsObj As Terms)
        Try
            ' An element that is absent leaves its field unset. In Visual Basic, Nothing compares
            ' equal to "", so the writers skip that column and never overwrite it with an empty
            ' value.
            If DateDrivenTermsRet Is Nothing Then
                Exit Sub
            End If

            ' A new instance is stored in this field for every record parsed. After a walk,
            ' mTempDateDrivenTerms refers to the last date-driven record read from the response.
            ' The refresh and add routines read its ListID afterwards to mark the operation field.
            mTempDateDrivenTerms = New DateDrivenTerms
            With mTempDateDrivenTerms
                ' Each lookup uses ./, so only direct children of this Ret node are read and a
                ' same-named element nested deeper is ignored. Every element is looked up twice,
                ' once to test for it and once to read it.
                If Not DateDrivenTermsRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = DateDrivenTermsRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' Times are stored as the text DateTimeFromQBToDB returns. The writers later pass that
                    ' text to Convert.ToDateTime, so the two must agree on the format.
                    .TimeCreated = DateTimeFromQBToDB(DateDrivenTermsRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(DateDrivenTermsRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                ' EditSequence is kept as the text returned and written to the database unchanged.
                If Not DateDrivenTermsRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = DateDrivenTermsRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not DateDrivenTermsRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = DateDrivenTermsRet.SelectSingleNode("./Name").InnerText
                End If

                ' IsActive stays as the text from the reply, such as "true", and becomes a Boolean
                ' only when a writer converts it.
                If Not DateDrivenTermsRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = DateDrivenTermsRet.SelectSingleNode("./IsActive").InnerText
                End If

                ' The day fields are kept as text here and parsed as integers by the writers, so a
                ' value such as "15" is stored now and converted at write time.
                If Not DateDrivenTermsRet.SelectSingleNode("./DayOfMonthDue") Is Nothing Then
                    .DayOfMonthDue = DateDrivenTermsRet.SelectSingleNode("./DayOfMonthDue").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DueNextMonthDays") Is Nothing Then
                    .DueNextMonthDays = DateDrivenTermsRet.SelectSingleNode("./DueNextMonthDays").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DiscountDayOfMonth") Is Nothing Then
                    .DiscountDayOfMonth = DateDrivenTermsRet.SelectSingleNode("./DiscountDayOfMonth").InnerText
                End If
                ' DiscountPct is kept as text, for example "2.0", and the writers convert it to a
                ' decimal.
                If Not DateDrivenTermsRet.SelectSingleNode("./DiscountPct") Is Nothing Then
                    .DiscountPct = DateDrivenTermsRet.SelectSingleNode("./DiscountPct").InnerText
                End If

            End With

            ' The record is added even when only some elements were present. An exception before
            ' this line drops just this record, and the loop in WalkTermsQueryRs carries on with
            ' the next node.
            _termsObj.dateDrivenTermsList.Add(mTempDateDrivenTerms)

        Catch Ex As Exception
            ' The log entry carries only the exception message, and NewError gets no key, so
            ' neither names the dropped record's ListID.
            Call glog.LogEntry(gError, Ex.Message, gMyName, False)
            Call NewError(TableNameQB, "WalkDateDrivenTermsRet", Ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Standard counterpart of WalkDateDrivenTermsRet: the same direct-child reads, with StdDueDays
    ''' and StdDiscountDays in place of the date-driven day fields.
    ''' </summary>
    Private Sub WalkStandardTermsRet(ByVal StandardTermsRet As XmlNode, ByVal _termsObj As Terms)
        Try

            If StandardTermsRet Is Nothing Then
                Exit Sub
            End If

            ' Same reuse as the date-driven field: after a walk, mTempStandardTerms holds the last
            ' standard record parsed.
            mTempStandardTerms = New StandardTerms
            With mTempStandardTerms
                If Not StandardTermsRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = StandardTermsRet.SelectSingleNode("./ListID").InnerText
                End If
                ' Times pass through DateTimeFromQBToDB here as well, so the writers'
                ' Convert.ToDateTime sees the same format for both subtypes.
                If Not StandardTermsRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = DateTimeFromQBToDB(StandardTermsRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If Not StandardTermsRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateTimeFromQBToDB(StandardTermsRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                If Not StandardTermsRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = StandardTermsRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not StandardTermsRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = StandardTermsRet.SelectSingleNode("./Name").InnerText
                End If

                If Not StandardTermsRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = StandardTermsRet.SelectSingleNode("./IsActive").InnerText
                End If

                ' StdDueDays and StdDiscountDays stay as text until a writer parses them with
                ' Integer.Parse.
                If Not StandardTermsRet.SelectSingleNode("./StdDueDays") Is Nothing Then
                    .StdDueDays = StandardTermsRet.SelectSingleNode("./StdDueDays").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./StdDiscountDays") Is Nothing Then
                    .StdDiscountDays = StandardTermsRet.SelectSingleNode("./StdDiscountDays").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./DiscountPct") Is Nothing Then
                    .DiscountPct = StandardTermsRet.SelectSingleNode("./DiscountPct").InnerText
                End If

            End With

            ' The record is appended even if only ListID was present. The writers then write only
            ' the columns that have values.
            _termsObj.standardTermsList.Add(mTempStandardTerms)

        Catch Ex As Exception
            ' As in the date-driven walker, a failing record is dropped and logged with only the
            ' exception message.
            Call glog.LogEntry(gError, Ex.Message, gMyName, False)
            Call NewError(TableNameQB, "WalkStandardTermsRet", Ex.Message, "")
        End Try
    End Sub


End Class
