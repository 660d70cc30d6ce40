' Copies QuickBooks Check transactions into the database, either as a full paged populate or as a
' refresh of changed records. PopulateBlock fetches a first page and may clear or recreate the
' target table. It sends that page, then requests further pages by iterator ID until the running
' count reaches the first page's total. RefreshFromQB may first process deleted transactions
' through HandlesDeletedTxnFromQB, then sends one refresh request and gathers item ListIDs into
' gTxnLineItemIDKEY before sending the checks. State passes through shared globals, and gCancel is
' checked between stages, raising CancelEvent and returning False when set.
Option Explicit On

Imports Enumerations
Imports SDKDB10.BaseMyDB

Imports SDKCore10.Module_SDKCore

Partial Public Class Checks

    ''' <summary>
    ''' Returns True once every page has been sent. Returns False on cancel, on a missing database
    ''' connection, or when any exception is caught and logged.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try

            ' Both counters restart at zero so progress for this run is measured from the first
            ' page.
            gRecordSent = 0
            mRecordCount = 0
            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.Check, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkCheckQueryRs(checkList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'DELETE IS ON
            If gAppendData = "del" And gCreateTablesFromScratch And gTableHasRecords = False Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And gCreateTablesFromScratch = False And gTableHasRecords = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The connection is opened after any table rebuild or delete and before the first
            ' send.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            SendResponseToDatabase(checkList)

            ' Worked example: a first page with gRetCount "500" and gIteratorRemainingCount "1200"
            ' gives gtotalRecord 1700 and mRecordCount 500. Non-numeric text makes Integer.Parse
            ' throw, and the Catch returns False.
            gtotalRecord = (Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount))
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Pages are fetched by iterator until the running count reaches the total from the
            ' first page, or a page comes back empty. In the example, pages are read until 1700
            ' records have been counted.
            While (mRecordCount < gtotalRecord)

                ' A fresh list per page keeps each send limited to that page's checks.
                checkList = New List(Of Check)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Check, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is added before the zero test. An empty page ends the loop even when
                ' the total is not reached, so a total larger than what actually arrives cannot
                ' loop forever.
                mRecordCount += Integer.Parse(gRetCount)
                If Integer.Parse(gRetCount) = 0 Then
                    Exit While
                End If

                WalkCheckQueryRs(checkList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(checkList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While


            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Check  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns True only when the reply status is "0" and the checks were sent. An empty response,
    ''' any other status, a cancel or an exception gives False, including the "no matching object"
    ''' replies that are only logged as info.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        'REFRESH PURPOSE
        Try

            glog.LogEntry(gInfo, "Refreshing Check Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Check Table.")

            gRecordSent = 0
            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted transactions are processed before the refresh request is sent, and failures
            ' there are swallowed inside that method.
            If gHandlesDeletedTxnFromQB Then HandlesDeletedTxnFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Check)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Request has passed. Lets check the reply.
            If gResponse = "" Then
                ' An empty gResponse means no reply came back; gStatusMessage is logged as the
                ' reason.
                glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' The status checks here and below read gStatusCode and gStatusMessage after
            ' GetAttributes has parsed the reply.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                Return False
            End If

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkCheckQueryRs(checkList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total is the size of this single reply; refresh does no paging.
                gtotalRecord = checkList.Count
                gRecordSent = 0

                For Each c As Check In checkList
                    For Each it As ItemLineRet In c.itemLineRetList
                        ' Only distinct, non-empty item ListIDs from the refreshed checks are
                        ' kept.
                        If Not gTxnLineItemIDKEY.Contains(it.ItemRef_ListID) And it.ItemRef_ListID <> "" Then gTxnLineItemIDKEY.Add(it.ItemRef_ListID)
                    Next
                Next


                'get child records, needed for retrieving additional fields in those tables
                Dim c0 As Check = New Check

                ' For each refreshed check, the item lines already stored under its TxnID are
                ' gathered into the holder c0, so items referenced before the change are keyed
                ' too.
                For Each c As Check In Me.checkList

                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", c.TxnID)
                    While dataReaderObject.Read
                        Dim obj As ItemLineRet = New ItemLineRet
                        obj.SetDataFromDB(dataReaderObject)
                        c0.itemLineRetList.Add(obj)
                    End While
                    ' The shared reader is closed before the next query reuses dataReaderObject.
                    dataReaderObject.Close()

                Next

                For Each item As ItemLineRet In c0.itemLineRetList
                    If Not gTxnLineItemIDKEY.Contains(item.ItemRef_ListID) Then gTxnLineItemIDKEY.Add(item.ItemRef_ListID)
                Next


                SendResponseToDatabase(checkList)

                Return True
            Else

                ' Messages are matched by exact text; any other wording falls to the error branch.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                    glog.LogEntry(gInfo, "Check table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False

                ElseIf gStatusMessage = "Check table. A query request did not find a matching object in QuickBooks" Then

                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False

                Else

                    glog.LogEntry(gError, "Error Refreshing Check table. " & gStatusMessage, gMyName, False)
                    Return False

                End If

            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Check table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries QuickBooks for deleted Check transactions and finds those not yet recorded in the
    ''' txndeleted table. It keys the item ListIDs from their stored item lines. Then, by flag, it
    ''' deletes their stored rows and sends deletion records. Exceptions are logged and not
    ''' rethrown, so RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Check)

            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then

                ' The walk fills gTxnDeletedRetList, which every later step reads.
                WalkTxnDeletedRetQueryRs()

                Dim txnDeletedListFromDB As New List(Of TxnDeletedRet)

                dataReaderObject = GetDataRecordsByTableName("txndeleted")
                While dataReaderObject.Read
                    Dim obj As TxnDeletedRet = New TxnDeletedRet
                    obj.SetDataFromDB(dataReaderObject)
                    txnDeletedListFromDB.Add(obj)
                End While
                dataReaderObject.Close()


                Dim txnDeletedListToAdd As New List(Of String)

                ' Each deleted ID is compared against every stored txndeleted ID. A match jumps to
                ' SkipTxnDeleted, so only IDs not yet recorded are collected.
                For Each txnDeleted As TxnDeletedRet In gTxnDeletedRetList
                    For Each chk As TxnDeletedRet In txnDeletedListFromDB
                        If (txnDeleted.TxnID = chk.TxnID) Then GoTo SkipTxnDeleted
                    Next
                    txnDeletedListToAdd.Add(txnDeleted.TxnID)
SkipTxnDeleted:
                Next 'TxnDeleted record captured on the Last QB update(iterator must have not picked this record)

                '======== Parse new TxnDeleted string
                Dim checkListToUpdate As New List(Of Check)
                Dim aChecks As Check
                For Each chk As String In txnDeletedListToAdd
                    ' Each holder Check gets only its stored item lines; its TxnID is left unset.
                    aChecks = New Check
                    dataReaderObject = GetDataRecordsByTableChildName("itemlineret", chk)
                    While dataReaderObject.Read
                        Dim obj As ItemLineRet = New ItemLineRet
                        obj.SetDataFromDB(dataReaderObject)
                        aChecks.itemLineRetList.Add(obj)
                    End While
                    dataReaderObject.Close()
                    checkListToUpdate.Add(aChecks)
                Next

                For Each c As Check In checkListToUpdate
                    For Each it As ItemLineRet In c.itemLineRetList
                        If Not gTxnLineItemIDKEY.Contains(it.ItemRef_ListID) Then gTxnLineItemIDKEY.Add(it.ItemRef_ListID)
                    Next
                Next

                '======== Lets delete.
                If gDeleteDeletedRecordsFromDatabase Then
                    Dim recDeletedOK As Boolean = True
                    ' This loop covers every deleted transaction in gTxnDeletedRetList, not only
                    ' the newly found ones.
                    For Each chk As TxnDeletedRet In gTxnDeletedRetList

                        Dim _Check As New Check()
                        _Check.TxnID = chk.TxnID

                        dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", _Check.TxnID)
                        While dataReaderObject.Read
                            Dim obj As AppliedToTxnRet = New AppliedToTxnRet
                            obj.SetDataFromDB(dataReaderObject)
                            _Check.appliedToTxnRetList.Add(obj)
                        End While
                        dataReaderObject.Close()

                        For Each txnLinkAppliedRet As AppliedToTxnRet In _Check.appliedToTxnRetList
                            dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", txnLinkAppliedRet.TxnID)
                            While dataReaderObject.Read
                                Dim obj As LinkedTxn = New LinkedTxn
                                obj.SetDataFromDB(dataReaderObject)
                                txnLinkAppliedRet.linkedTxnList.Add(obj)
                            End While
                            dataReaderObject.Close()
                        Next

                        'Delete child tables
                        'First grand child tables
                        For Each txnLinkAppliedRet As AppliedToTxnRet In _Check.appliedToTxnRetList
                            DeleteChildRecordFromDB("linkedtxnret", txnLinkAppliedRet.TxnID)
                        Next

                        'then children
                        DeleteChildRecordFromDB("appliedtotxnret", _Check.TxnID)
                        'Delete grandchild
                        DeleteChildRecordFromDB("linkedtxnret", chk.TxnID)
                        'Delete Child tables
                        DeleteChildRecordFromDB("expenselineret", chk.TxnID)
                        ' Item and item-group lines are removed with the expense lines. The Check
                        ' row itself and its row in the shared transaction table go last.
                        DeleteChildRecordFromDB("itemlineret", chk.TxnID)
                        DeleteChildRecordFromDB("itemgrouplineret", chk.TxnID)

                        DeleteTxnRecordFromDB(TableNameDB, chk.TxnID, recDeletedOK)
                        DeleteTxnRecordFromDB("transaction", chk.TxnID, recDeletedOK)
                        ' The deletion is logged only when recDeletedOK is still True after
                        ' both deletes.
                        If recDeletedOK Then glog.LogEntry(gInfo, CStr(chk.PrintData()), "TxnDeleted", False)

                    Next
                End If

                ' This flag is independent of the deletion flag. Every deleted transaction is
                ' sent, including IDs already in txndeleted.
                If gSendDeletedRecordsToDatabase Then
                    For Each chk As TxnDeletedRet In gTxnDeletedRetList
                        SendTxnDeletedRecordsToDatabase(chk)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Check table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub

End Class
