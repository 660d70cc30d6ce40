Option Strict Off
Option Explicit On

Imports Enumerations
Imports System.Threading

Partial Public Class Checks
    ''' <summary>
    ''' checkList holds only the batch in progress. Each populate path replaces it, and the block
    ''' paths swap it for each dequeued batch.
    ''' </summary>
    Public checkList As New List(Of Check)
    Public checkListToUpd As New List(Of Check)
    Public Const TableNameQB As String = "Check"
    Public Const TableNameDB As String = "check"
    Public Const EnumTableName As qbTableName = qbTableName.Check
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    Public Const RefreshAllows As Boolean = True

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ChildTableEvent As ChildTableEventEventHandler
    Public Event ChildRecordEvent As ChildRecordEventEventHandler

    Private mResponseQueue As New Queue(Of String)
    Private mRecordCount As Integer = 0
    Private mCheckParsedQueue As New Queue(Of List(Of Check))


    Public Function Populate() As Boolean
        Try
            'This sub was generated to go to all records
            glog.LogEntry(gInfo, "Populating Check Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Check Table.")
            ' The sent counter restarts so progress covers this run only.
            gRecordSent = 0
            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Date-chunk mode skips the record count and the page-size check entirely.
            If gTask.NumberOfDayInChunk > 0 Then Return PopulateBlockDateInChunk()

            'When a query produces a list of records, the query's response contains a [Record]Ret for each record returned by the query. 
            'If the query produces no records, the Ret aggregate will not appear in the response at all, and the RetCount attribute will be either missing or zero. 
            'BE SURE TO CHECK FOR THIS SITUATION IN YOUR QBXML PARSER; YOUR QBXML PARSER SHOULD PERFORM NOTHING FOR THE Ret CONTENT IN THIS RESPONSE. 
            GetRecordCount(TableNameQB, EnumTableName)
            ' A zero count skips the query and reaches the status-message checks below, which
            ' return True.
            If gRetCount = "0" Then
                'No records to query
            Else
                ' If the count cannot be parsed, the code falls through to a single unpaged query.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Only a count above the per-query limit moves to paged retrieval. A count
                    ' equal to the limit is still fetched in one request.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' The amount of records has gone over the Query limit
                        'Will now go to a block populate
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        End If

                        Return PopulateBlock()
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

                If gResponse = "" Then
                    glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    'We have a valid response
                    TracePopulateSave(TableNameQB, "")
                    'We now need to walk throug the response and fill in our queue
                    WalkCheckQueryRs(checkList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The target is only prepared in "del" mode when the table has no records. It
                    ' is recreated when building from scratch and emptied otherwise.
                    If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    'We now have a list of classes, will go through and insert/Update or delete the records in the database
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Progress is re-based on the records actually parsed instead of the earlier
                    ' count.
                    gtotalRecord = checkList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(checkList)
                    Return True
                End If
            End If

            ' A no-match reply counts as an empty table and not as a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Check is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return True
            End If

            glog.LogEntry(gWarning, "Could not populate Check Table. " & gStatusMessage, gMyName, False)
            ' Any other non-zero status is only a warning, and the method still reports success.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Check  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

    Private Function PopulateBlockDateInChunk() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            'We now have a list of classes, will go through and insert/Update or delete the records in the database
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Check Table. NO database connection.", "")
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim toDate As String = ""
            Dim iCounter As Long = gTask.NumberOfDayInChunk
            Dim aMacro As qbReportDateMacro = gTask.DateMacro
            Dim aFromDate As String = gTask.FromDate
            Dim aToDate As String = gTask.ToDate
            ' CUSTOM and TODAY keep the task's own FromDate and ToDate. Every other macro is
            ' turned into an explicit range first.
            If aMacro <> qbReportDateMacro.Custom And aMacro <> qbReportDateMacro.Today Then
                FromDataMacroToDateRange(aMacro, aFromDate, aToDate)
            End If

            While (True)
                checkList = New List(Of Check)
                gResponse = ""

                ' Chunk end is the start plus NumberOfDayInChunk days, so each query spans N+1
                ' calendar days inclusive. With 7, day 1 gives an end of day 8.
                toDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, iCounter, Date.Parse(aFromDate)).ToString)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB_CustomDateRange(TableNameQB, EnumTableName, aFromDate, toDate, aToDate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' Status -1 stops every remaining chunk. Other non-zero codes skip only this chunk
                ' and move to the next range.
                If gStatusCode = "-1" Then
                    glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                    Return False
                ElseIf gStatusCode = "0" Then
                    'We have a valid response
                    TracePopulateSave(TableNameQB, "")
                    'We now need to walk throug the response and fill in our queue
                    WalkCheckQueryRs(checkList, "", False, False)
                    If checkList.Count > 0 Then
                        ' An empty chunk leaves the running total as it was.
                        gtotalRecord = gRowsAdded + gRowsUpdated
                    End If
                    'We now have a list of classes, will go through and insert/Update or delete the records in the database
                    SendResponseToDatabase(checkList)
                End If

                ' The loop ends on the first chunk whose end reaches or passes the task's end
                ' date. The last chunk's query stops at aToDate.
                If Date.Parse(toDate) >= Date.Parse(aToDate) Then
                    Return True
                End If
                ' The next chunk starts the day after the previous end, so consecutive chunks
                ' neither overlap nor leave a gap. After day 8 the next start is day 9.
                aFromDate = gXmlBuilder.QBFormatDate(DateAdd(DateInterval.Day, 1, Date.Parse(toDate)).ToString)
            End While

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Date In ChunkCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockDateInChunk", "Error Populating Block Date In Chunk", ex.Message)
            Return False
        End Try
    End Function

    Private Function PopulateBlockMultiThreat()
        'When a query produces a list of records, the query's response contains a [Record]Ret for each record returned by the query. 
        'If the query produces no records, the Ret aggregate will not appear in the response at all, and the RetCount attribute will be either missing or zero. 
        'BE SURE TO CHECK FOR THIS SITUATION IN YOUR QBXML PARSER; YOUR QBXML PARSER SHOULD PERFORM NOTHING FOR THE Ret CONTENT IN THIS RESPONSE. 
        Dim iterator As String = ""
        ' gtotalRecord still holds the count parsed in Populate when this block starts.
        Dim RecordsRemaining As Integer = gtotalRecord
        Try
            mResponseQueue = New Queue(Of String)
            mCheckParsedQueue = New Queue(Of List(Of Check))
            mRecordCount = 0
            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            'Start the thread that query and parse
            Dim aGetRecordsFromQbThread As New Thread(AddressOf GetRecordsFromQb)
            ' The worker starts querying before the connection opens, so retrieval overlaps
            ' connection setup.
            aGetRecordsFromQbThread.Start()

            'We now have a list of classes, will go through and insert/Update or delete the records in the database
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            While (True)
                'Will wait here until the thead is parsed something'
                'If have cancel event, Will get out of the sub
                If gCancel Then
                    ' Abort makes the worker thread throw, and its catch block exits quietly on
                    ' that message.
                    aGetRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Once the worker thread has ended and its last batch is taken, the loop ends.
                If Not aGetRecordsFromQbThread.IsAlive AndAlso mCheckParsedQueue.Count = 0 Then Exit While
                ' The loop polls until the worker has enqueued a parsed batch.
                If mCheckParsedQueue.Count = 0 Then
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    aGetRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Page size is subtracted once per dequeued batch, whatever that batch really
                ' holds. With 2500 records and 1000 per query the loop exits after the third
                ' batch.
                RecordsRemaining = RecordsRemaining - gTask.AmountRecordsPerQuery
                'Copy the list of parsed records and Send to database
                SyncLock mCheckParsedQueue
                    checkList = mCheckParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(checkList)
                'Clear list after sendingn to database
                checkList = New List(Of Check)

                'When the remaining record to send is 0 or negative and the worker has ended with nothing queued, Will get out of the loop
                If RecordsRemaining <= 0 AndAlso Not aGetRecordsFromQbThread.IsAlive AndAlso mCheckParsedQueue.Count = 0 Then
                    Exit While
                End If
            End While

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Populate Block MultiThreat Check  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    Private Sub GetRecordsFromQb()
        Dim ParsedList As New List(Of Check)
        Try
            'Will query the quickbooks and put the iterator in mResponseQueue
            'For multi-threading
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' The first call opens a new iterator. Later calls continue it with gIteratorID.
            mResponseQueue.Enqueue(gResponse)

            'Set the gtotalRecord. If iterator remaining count is > 0 mean that there is more record to query
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'Increase the record count because it is base on the RetCount
            'Value of gRetCount will change each iteration
            mRecordCount = Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            'Will parse the response in the mResponseQueue and put the parsed records in the parsed queue
            WalkCheckQueryRs(ParsedList, mResponseQueue.Dequeue, False, False)

            SyncLock mCheckParsedQueue
                mCheckParsedQueue.Enqueue(ParsedList)
            End SyncLock
            'Reset the list
            ParsedList = New List(Of Check)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Exit Sub
            End If

            ' Need a while loop, looping through the retrieval if there are remaining records.
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If

                'Will always keep the rowcount of  iterator response 
                While mResponseQueue.Count > 10
                    'Sleep briefly to give a chance to decrease the item in the response
                    System.Threading.Thread.Sleep(100)
                End While

                'Will Reentrant query the quickbooks and put the iterator in mResponseQueue
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                ParsedList = New List(Of Check)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                'Will parse the response in the mResponseQueue
                'And put the result in the parsed queue
                WalkCheckQueryRs(ParsedList, mResponseQueue.Dequeue, False, False)
                SyncLock mCheckParsedQueue
                    mCheckParsedQueue.Enqueue(ParsedList)
                End SyncLock

                ' gRetCount is overwritten by every request, so it holds only this page's count.
                ' An empty page ends the retrieval.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then Exit While
            End While
        Catch ex As Exception
            ' An abort from the consumer loop or a cancellation ends the worker without logging an
            ' error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Check  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

End Class
