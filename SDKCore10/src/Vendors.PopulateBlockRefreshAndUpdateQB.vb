' Vendor records move between QuickBooks and the database in three flows. PopulateBlock pages
' every vendor out of QuickBooks into the database. RefreshFromQB first applies QuickBooks' list
' of deleted vendors, then loads the vendors it returns. UpdateQB gathers pending database rows
' with their child rows and dispatches each one back to QuickBooks by its Operation. All three
' share module globals (gCancel, gRetCount, gStatusCode, gStatusMessage, dataReaderObject) and the
' class lists, so each query must run before its status or results are read, and each open reader
' must be closed before the next query reuses the variable.
Imports Enumerations
Imports SDKCore10.Module_SDKCore

Partial Public Class Vendors

#Region "Variables"

#End Region

#Region "Events"
#End Region

#Region "Methods"

#Region "Populate Methods"
    ' populate vendor table
    Private Function PopulateBlock() As Boolean
        ' Fetches the first page with a fresh query, then loops over further pages through the
        ' QuickBooks iterator until the running count reaches the total. Any exit on cancel
        ' returns the Boolean default, False.
        Try
            ' Counters and the list are reset so a repeated populate never adds to totals or
            ' records from an earlier run.
            gRecordSent = 0
            mRecordCount = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' needs a query rs
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' The freshly created list is handed to the walker and is then sent on, so each page
            ' is written to the database on its own.
            WalkVendorQueryRs(vendorList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' In "del" mode the table is prepared only when gTableHasRecords is False. It is built
            ' from scratch when gCreateTablesFromScratch is set, and otherwise its rows are
            ' deleted. If the table has records, neither branch runs.
            If gAppendData = "del" And gCreateTablesFromScratch And Not gTableHasRecords Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType,, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch And Not gTableHasRecords Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' The connection is opened only after the table has been prepared and before any row
            ' is sent. Without it the populate is cancelled and returns False.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Exit Function
            End If

            SendResponseToDatabase(vendorList)

            ' The total is the first page's count plus what the iterator reports as remaining. For
            ' example, 500 returned with 1200 remaining gives a total of 1700, the count starts at
            ' 500, and pages of 500, 500 and 200 bring it to 1700, which ends the loop.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' The loop runs only when the first page left records behind. If the first call
            ' returned everything, the count already equals the total.
            While mRecordCount < gtotalRecord

                vendorList = New List(Of Vendor)
                
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' Passing False with gIteratorID continues the existing iterator rather than
                ' starting a new query, so each pass returns the next page.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' The count grows by what QuickBooks reports returning, not by how many vendors
                ' were walked, so the loop end follows gRetCount. An empty page ends the loop.
                mRecordCount += CInt(gRetCount)
                If CInt(gRetCount) = 0 Then Exit While

                WalkVendorQueryRs(vendorList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                SendResponseToDatabase(vendorList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            ' True is returned only when the loop finishes without cancellation or exception. An
            ' empty page that ends the loop early still counts as success.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Vendor  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlock", ex.Message)

            Return False
        End Try
    End Function


#End Region

#Region "Refresh Methods"
    ' get list from qb
    Public Function RefreshFromQB() As Boolean
        ' Deleted vendors are handled before the refresh query, so rows for vendors removed in
        ' QuickBooks are cleared or recorded before changed vendors are written.
        Try
            glog.LogEntry(gInfo, "Refreshing Vendor Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Vendor Table.")

            gRecordSent = 0

            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            'Handles deleted list from QB
            HandlesDeletedListFromQB()

            ' needs a query rs
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Vendor)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' check response for success or error
            If gResponse = "" Then
                ' An empty response means QuickBooks returned nothing to parse, so the method
                ' stops before GetAttributes and logs whatever status message was left set.
                glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName)
                Return False
            End If

            'Checks the error messages from QuickBooks after it attempts to process the request
            GetAttributes(TableNameQB)

            ' The status code is checked first: "-1" is an error and "0" is success. Other
            ' outcomes are matched on the exact text of gStatusMessage, so a message differing by
            ' even one character falls to the final error branch.
            If gStatusCode = "-1" Then
                glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName)
                Return False
            ElseIf gStatusCode = "0" Then
                ' The refresh trace is saved before the records are walked and sent, so it is
                ' recorded even if sending later fails.
                TraceRefreshSave(TableNameQB)
                WalkVendorQueryRs(vendorList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

                ' The total used for progress is the number of vendors actually walked from this
                ' response, because a refresh returns a single response and does no paging.
                gtotalRecord = vendorList.Count
                gRecordSent = 0

                SendResponseToDatabase(vendorList)

                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Vendor table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "Vendor table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Vendor table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Vendor table. " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshFromQB", ex.Message)

            Return False
        End Try
    End Function

#End Region

#Region "HandlesDeletedListFromQB"
    ''' <summary>
    ''' Failures here are logged and recorded but not passed back, so RefreshFromQB carries on with
    ''' its query even when deleted-list handling fails.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Dim lDeleteFromDB As Boolean
        Dim lVendor As Vendor
        Try
            'Sends request back to QuickBooks (Step 9)
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Vendor)

            'gets attributes
            GetAttributesListDeleted()

            ' Deleted records are processed only when the list-deleted reply succeeded. Any other
            ' status code leaves the database untouched.
            If gStatusCode = "0" Then
                'Walks the list deleted response
                WalkListDeletedRetQueryRs()

                If gDeleteDeletedRecordsFromDatabase Then
                    lDeleteFromDB = True
                    ' For each deleted ListID, the contacts are loaded first so their own ListIDs
                    ' are known. Rows are then removed from grandchild to child to parent: the
                    ' contacts' additional contacts, the contacts, the vendor-level child tables,
                    ' and finally the vendor row.
                    For Each lListDeleted As ListDeletedRet In gListDeletedRetList
                        lVendor = New Vendor
                        lVendor.ListID = lListDeleted.ListID
                        ' dataReaderObject is shared, so each reader is closed before the next
                        ' query reassigns it.
                        dataReaderObject = GetDataRecordsByTableChildName("contactsret", lVendor.ListID)
                        While dataReaderObject.Read()
                            Dim llContacts As New ContactsRet
                            llContacts.SetDataFromDB(dataReaderObject)
                            lVendor.contactsRetList.Add(llContacts)
                        End While
                        dataReaderObject.Close()
                        ' The additional contacts are read into objects here, but only the contact
                        ' ListIDs are used by the deletes that follow.
                        For Each contacts As ContactsRet In lVendor.contactsRetList
                            dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", contacts.ListID)
                            While dataReaderObject.Read()
                                Dim lAdditionalContact As New AdditionalContact

                                lAdditionalContact.SetDataFromDB(dataReaderObject)

                                contacts.additionalContactList.Add(lAdditionalContact)
                            End While
                            dataReaderObject.Close()
                        Next contacts
                        ' Additional contacts that belong to a contact are keyed by the contact's
                        ' ListID, not the vendor's. They must be deleted while the contact list is
                        ' still in memory, because that list is the only link to those IDs.
                        For Each contacts As ContactsRet In lVendor.contactsRetList
                            DeleteChildRecordFromDB("additionalcontactret", contacts.ListID)
                        Next contacts
                        DeleteChildRecordFromDB("contactsret", lVendor.ListID)

                        DeleteChildRecordFromDB("additionalcontactret", lListDeleted.ListID)
                        DeleteChildRecordFromDB("additionalnotesret", lListDeleted.ListID)
                        DeleteChildRecordFromDB("prefillaccountret", lListDeleted.ListID)
                        DeleteListRecordFromDB(TableNameDB, lListDeleted.ListID, lDeleteFromDB)
                        ' lDeleteFromDB is set to True before the loop and passed to
                        ' DeleteListRecordFromDB. The deleted record is logged only when the flag
                        ' is still True at this point.
                        If lDeleteFromDB Then glog.LogEntry(gInfo, lListDeleted.PrintData, "ListDeleted", False)
                    Next lListDeleted
                End If

                ' This runs independently of the delete option above, so a deleted vendor can be
                ' both removed from the table and sent to the deleted-records table.
                If gSendDeletedRecordsToDatabase Then
                    For Each lListDeleted As ListDeletedRet In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(lListDeleted)
                    Next lListDeleted
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Vendor table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

#End Region

#Region "Update Methods"
    ' update to qb
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Vendor table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Vendor table.")
            gRecordSent = 0
            ' The position counter starts at 1 and goes up by one for every vendor, including
            ' failed ones. Add and modify calls therefore receive the vendor's 1-based place in
            ' the list.
            Dim mLocRecordCount As Integer = 1
            ' Request and response XML lists are reset so that only this run's exchanges are
            ' collected.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            vendorListToUpd = New List(Of Vendor) ' list of new/modified to update

            RaiseEvent StatusEvent("Querying database...")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If

            ' put records to be refreshed into vendorListToUpd
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            ' The four queries are read in the order refresh, update, add, delete, and the list
            ' keeps that order for dispatch below. A row returned by more than one query appears
            ' once per query.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim lVendor As New Vendor
                    lVendor.SetDataFromDB(dataReaderObject)
                    vendorListToUpd.Add(lVendor)
                End While
                dataReaderObject.Close()
            End If

            ' put records to be modified into vendorListToUpd
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim lVendor As New Vendor
                    lVendor.SetDataFromDB(dataReaderObject)
                    vendorListToUpd.Add(lVendor)
                End While
                dataReaderObject.Close()
            End If

            ' put records to be added into vendorListToUpd
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim lVendor As New Vendor
                    lVendor.SetDataFromDB(dataReaderObject)
                    vendorListToUpd.Add(lVendor)
                End While
                dataReaderObject.Close()
            End If

            ' put records to be deleted into vendorListToUpd
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim lVendor As New Vendor
                    lVendor.SetDataFromDB(dataReaderObject)
                    vendorListToUpd.Add(lVendor)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Function
            End If


            ' get child records for all vendorListToUpd
            For Each lVendor As Vendor In vendorListToUpd

                ' this gets additional contacts for the vendor
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", lVendor.ListID)
                ' Child readers are used without a Nothing check, unlike the four parent queries
                ' above.
                While dataReaderObject.Read()
                    Dim lAdditionalContact As New AdditionalContact

                    lAdditionalContact.SetDataFromDB(dataReaderObject)

                    lVendor.additionalContactList.Add(lAdditionalContact)
                End While
                dataReaderObject.Close()

                ' additionalnotesret is a child of the vendor table (which is a child of list)
                ' this gets list of additional notes for the vendor
                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", lVendor.ListID)
                While dataReaderObject.Read()
                    Dim lAdditionalNotesRet As New AdditionalNotesRet

                    lAdditionalNotesRet.SetDataFromDB(dataReaderObject)

                    lVendor.AdditionalNotesRetList.Add(lAdditionalNotesRet)
                End While
                dataReaderObject.Close()

                ' contactsret is a child of the vendor table (which is a child of list)
                ' this gets list of contacts for the vendor
                dataReaderObject = GetDataRecordsByTableChildName("contactsret", lVendor.ListID)
                While dataReaderObject.Read()
                    Dim lContactsRet As New ContactsRet

                    lContactsRet.SetDataFromDB(dataReaderObject)

                    lVendor.contactsRetList.Add(lContactsRet)
                End While
                dataReaderObject.Close()

                ' additionalcontactret is a child of contactsret (which is a child of list)
                ' this gets list of additional contacts for a particular contact
                For Each lContacts As ContactsRet In lVendor.contactsRetList
                    ' This second pass loads additional contacts keyed by each contact's ListID.
                    ' The earlier pass keyed them by the vendor's ListID and filled the vendor's
                    ' own list.
                    dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", lContacts.ListID)
                    While dataReaderObject.Read()
                        Dim lAdditionalContact As New AdditionalContact

                        lAdditionalContact.SetDataFromDB(dataReaderObject)

                        lContacts.additionalContactList.Add(lAdditionalContact)
                    End While
                    dataReaderObject.Close()
                Next lContacts

                ' prefillaccountret is a child of the VendorTable (which is a child of list) 
                ' this gets list of Prefillaccounts for the vendor
                dataReaderObject = GetDataRecordsByTableChildName("prefillaccountret", lVendor.ListID)
                While dataReaderObject.Read()
                    Dim lPrefillAccountRet As New PrefillAccountRet

                    lPrefillAccountRet.SetDataFromDB(dataReaderObject)

                    lVendor.prefillAccountRetList.Add(lPrefillAccountRet)
                End While
                dataReaderObject.Close()


                ' Cancelling during child loading exits before anything is sent to QuickBooks.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

            Next lVendor

            ' The four counts are read from the table entry named by gCurrentTableNameDB, not
            ' TableNameDB. They must be set before dispatch, which runs next.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount


            For Each lVendor As Vendor In vendorListToUpd
                Try
                    If gAddExtraLoggingToSDKCore Then
                        lVendor.PrintFieldsValues()
                    End If

                    ' The current ListID and UserData are stored globally before dispatch, so the
                    ' per-record error handler can report which vendor failed.
                    gIDKEYUpdating = lVendor.ListID
                    gUserData = lVendor.UserData

                    ' Operation is matched against exact lowercase strings. A row with any other
                    ' value is skipped, but it still advances the position counter.
                    If lVendor.Operation = "delete" Then
                        DeleteRecords(lVendor)
                    End If
                    If lVendor.Operation = "add" Then
                        AddRecords(lVendor, mLocRecordCount)
                    End If
                    If lVendor.Operation = "update" Then
                        ModRecords(lVendor, mLocRecordCount)
                    End If
                    If lVendor.Operation = "refresh" Then
                        RefreshRecords(lVendor)
                    End If
                    mLocRecordCount += 1
                Catch ex As Exception
                    ' The per-record catch logs the failure and moves to the next vendor, so one
                    ' bad record does not stop the rest. The counter is advanced here as well.
                    mLocRecordCount += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Vendor table. ListID:" & lVendor.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try


                ' Cancel is checked after each vendor, so records already dispatched stay
                ' dispatched.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Function
                End If

            Next lVendor

            ' The update trace is saved only after every vendor has been processed. A cancelled
            ' run exits before this point and saves no trace.
            TraceUpdateSave(TableNameQB)

            Return True


        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Vendor table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)

            Return False
        End Try
    End Function
#End Region

#End Region

End Class
