' Keeps the Customer table in the local database and QuickBooks in step in both directions.
' HandlesDeletedListFromQB asks QuickBooks which customers were deleted and, depending on two
' global flags, removes their rows and child rows from the database and/or forwards the deletions.
' UpdateQB gathers the customer rows flagged for refresh, update, add and delete, loads their
' child lists, sorts them so parents come before children, and dispatches each one by its
' Operation value to RefreshRecords, DeleteRecords or the add and modify routines. Shared state
' travels through globals: UpdateQB sets gIDKEYUpdating and gUserData for each record,
' RefreshRecords and DeleteRecords read them, and gStatusCode, gStatusMessage and gResponse carry
' the outcome of the latest QuickBooks call.
Imports System.Xml
Imports Enumerations

Partial Public Class Customers

    ''' <summary>
    ''' Work is done only when the ListDeleted query returns status code "0"; any other code leaves
    ''' the database untouched and raises nothing here. Every exception is caught, logged and
    ''' recorded with NewError, so it is not passed on to the caller.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            'Querying ListDeleted response from QuickBooks
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Customer)

            'Get XML attributes
            GetAttributesListDeleted()

            If gStatusCode = "0" Then
                'Walking the ListDeleted xml response
                Call WalkListDeletedRetQueryRs()
                'Delete lists from database
                If gDeleteDeletedRecordsFromDatabase = True Then
                    ' _deleteRecord starts True and is handed to DeleteListRecordFromDB; the
                    ' ListDeleted entry is logged only if it is still True after that call.
                    Dim _deleteRecord As Boolean = True
                    For Each _ListDeleted In gListDeletedRetList
                        ' A throwaway Customer holds only the deleted ListID plus its contacts,
                        ' which is enough to find the child rows that reference it.
                        Dim _tempCustomer As New Customer
                        _tempCustomer.ListID = _ListDeleted.ListID
                        ' Contacts are read before anything is deleted because each contact's own
                        ' ListID is the key for the additionalcontactret rows nested under it;
                        ' once the contactsret rows are removed those keys can no longer be looked
                        ' up.
                        dataReaderObject = GetDataRecordsByTableChildName("contactsret", _tempCustomer.ListID)
                        While dataReaderObject.Read = True
                            Dim _tempContactsRet As New ContactsRet()
                            _tempContactsRet.SetDataFromDB(dataReaderObject)
                            _tempCustomer.contactsRetList.Add(_tempContactsRet)
                        End While
                        dataReaderObject.Close()

                        For Each _tempContactsRet In _tempCustomer.contactsRetList
                            'get child additionalcontactRet 1
                            dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", _tempContactsRet.ListID)
                            While dataReaderObject.Read = True
                                Dim _tempAdditionalContact As New AdditionalContact()
                                _tempAdditionalContact.SetDataFromDB(dataReaderObject)
                                _tempContactsRet.additionalContactList.Add(_tempAdditionalContact)
                            End While
                            dataReaderObject.Close()
                        Next

                        ' Children are removed bottom-up: the customer's additional contacts, then
                        ' those of each contact, then the contacts, notes and ship-to addresses,
                        ' so the customer row itself is deleted only after its child tables have
                        ' been cleared.
                        DeleteChildRecordFromDB("additionalcontactret", _tempCustomer.ListID)
                        For Each _tempContactsRet In _tempCustomer.contactsRetList
                            'Delete children additionalcontactRet
                            DeleteChildRecordFromDB("additionalcontactret", _tempContactsRet.ListID)
                        Next
                        DeleteChildRecordFromDB("contactsret", _tempCustomer.ListID)

                        DeleteChildRecordFromDB("additionalnotesret", _tempCustomer.ListID)


                        DeleteChildRecordFromDB("shiptoaddressret", _tempCustomer.ListID)

                        DeleteListRecordFromDB(TableNameDB, _tempCustomer.ListID, _deleteRecord)
                        If _deleteRecord Then glog.LogEntry(gInfo, _ListDeleted.PrintData(), "ListDeleted")
                    Next
                End If

                'Send information of the deleted records to the Database
                If gSendDeletedRecordsToDatabase Then
                    ' This runs independently of the delete flag above, so deletions can be
                    ' forwarded whether or not the rows were removed locally.
                    For Each _ListDeleted In gListDeletedRetList
                        SendListDeletedRecordsToDatabase(_ListDeleted)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Customer table. " + ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the loop finishes and False when an outer exception occurs. On
    ''' cancellation it returns Nothing, which Visual Basic converts to False for a Boolean, so
    ''' callers cannot tell cancellation from failure by the return value. An error on a single
    ''' customer is logged and skipped without stopping the rest.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Customer table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Customer table.")
            gRecordSent = 0

            ' One-based position of the current record in the sorted list, passed to AddRecords
            ' and ModRecords; it advances for every record, including failed ones and ones with an
            ' unrecognised Operation.
            Dim i As Integer = 1

            ' The request and response XML pairs keyed by ListID start empty on each run;
            ' DeleteRecords appends to them.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            customerListToUpd = New List(Of Customer)
            'GET ALL THE RECORDS TO BE UPDATED ! OPERATION = UPDATE
            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return Nothing
            End If

            ' Four queries fill the same list in the order refresh, update, add, delete, and the
            ' sort below keeps that order within each parent group. Each reader is checked for
            ' Nothing and closed before the next query reuses dataReaderObject.
            dataReaderObject = GetRecordToRefreshByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read = True
                    Dim _tempCustomer As New Customer()
                    _tempCustomer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(_tempCustomer)
                End While
                dataReaderObject.Close()
            End If
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                'get database customer
                While dataReaderObject.Read = True
                    Dim _tempCustomer As New Customer()
                    _tempCustomer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(_tempCustomer)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read = True
                    Dim _tempCustomer As New Customer()
                    _tempCustomer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(_tempCustomer)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read = True
                    Dim _tempCustomer As New Customer()
                    _tempCustomer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(_tempCustomer)
                End While
                dataReaderObject.Close()
            End If




            'Get the list objects
            'Populate the various item lists (contactsRetList,
            'additionalContactList, additionalNotesRetList, ...) here, so we don't go back and forth asking for the
            'same information
            If gCancel Then
                RaiseEvent CancelEvent()
                Return Nothing
            End If
            ' Child lists are loaded once here so DeleteRecords and the add and modify routines
            ' can work from memory instead of querying again for each record. Cancellation is
            ' checked after each customer's children have been read.
            For Each _tempCustomer In customerListToUpd
                'get child additionalcontactRet 1
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", _tempCustomer.ListID)
                While dataReaderObject.Read = True
                    Dim _tempAdditionalContact As New AdditionalContact()
                    _tempAdditionalContact.SetDataFromDB(dataReaderObject)
                    _tempCustomer.additionalContactList.Add(_tempAdditionalContact)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("contactsret", _tempCustomer.ListID)
                While dataReaderObject.Read = True
                    Dim _tempContactsRet As New ContactsRet()
                    _tempContactsRet.SetDataFromDB(dataReaderObject)
                    _tempCustomer.contactsRetList.Add(_tempContactsRet)
                End While
                dataReaderObject.Close()

                'get child additionalcontactRet 2
                For Each _tempContactsRet In _tempCustomer.contactsRetList
                    ' Contacts must already be loaded at this point because each contact's ListID
                    ' is the key for its own additional contacts.
                    dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", _tempContactsRet.ListID)
                    While dataReaderObject.Read = True
                        Dim _tempAdditionalContact As New AdditionalContact()
                        _tempAdditionalContact.SetDataFromDB(dataReaderObject)
                        _tempContactsRet.additionalContactList.Add(_tempAdditionalContact)
                    End While
                    dataReaderObject.Close()
                Next

                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", _tempCustomer.ListID)
                While dataReaderObject.Read = True
                    Dim _tempAdditionalNotesRet As New AdditionalNotesRet()
                    _tempAdditionalNotesRet.SetDataFromDB(dataReaderObject)
                    _tempCustomer.additionalNotesRetList.Add(_tempAdditionalNotesRet)
                End While
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("shiptoaddressret", _tempCustomer.ListID)
                While dataReaderObject.Read = True
                    Dim _tempShipToAddressRet As New ShipToAddressRet()
                    _tempShipToAddressRet.SetDataFromDB(dataReaderObject)
                    _tempCustomer.shipToAddressRetList.Add(_tempShipToAddressRet)
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return Nothing
                End If
            Next


            ' Totals are looked up by gCurrentTableNameDB and feed the progress events; for
            ' example, DeleteRecords reports gRecordDeleted against gRecordDeleteCount.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordRefreshCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).RefreshCount

            Dim ListID As New List(Of Customer)
            Dim CustomerPlusFullName As New List(Of Customer)
            Dim CustomerPlusParentFullName As New List(Of Customer)

            ' Customers are split into three groups so that a parent exists in QuickBooks before
            ' its sub-customer is sent. The groups are: no parent, or a parent given only by
            ' ListID; a parent full name without a colon, such as "Acme", which is a top-level
            ' customer; and a parent full name with a colon, such as "Acme:East", which is itself
            ' a sub-customer. Each group keeps the loading order.
            For Each _customer In customerListToUpd
                'Add to the order list
                If _customer.ParentRef_FullName <> "" Or _customer.ParentRef_ListID <> "" Then
                    If _customer.ParentRef_FullName <> "" Then
                        If _customer.ParentRef_FullName.Contains(":") Then
                            CustomerPlusParentFullName.Add(_customer)
                        Else
                            CustomerPlusFullName.Add(_customer)
                        End If
                    Else
                        ' A ParentRef_ListID with an empty full name puts the customer in the
                        ' first group, as though it had no parent.
                        ListID.Add(_customer)
                    End If
                Else
                    ListID.Add(_customer)
                End If

            Next
            'The child should come after the parent

            'Add all the orders to the final list
            customerListToUpd = New List(Of Customer)
            ' Rebuilding the list joins the groups in order: the first group, then customers under
            ' top-level parents, then customers under nested parents.
            For Each _customer In ListID
                customerListToUpd.Add(_customer)
            Next
            'Wait for the parents to be created, and then add the children.
            For Each _customer In CustomerPlusFullName
                customerListToUpd.Add(_customer)
            Next

            For Each _customer In CustomerPlusParentFullName
                customerListToUpd.Add(_customer)
            Next

            For Each _eCustomer In customerListToUpd
                'Now send it to QuickBooks
                Try
                    ' These globals must be set before dispatch: RefreshRecords queries QuickBooks
                    ' by gIDKEYUpdating and copies gUserData onto the refreshed record.
                    gIDKEYUpdating = _eCustomer.ListID
                    gUserData = _eCustomer.UserData

                    ' Operation is compared case-sensitively with four exact lowercase values; any
                    ' other value sends nothing but still advances i.
                    If _eCustomer.Operation = "delete" Then
                        DeleteRecords(_eCustomer)
                    End If
                    If _eCustomer.Operation = "add" Then
                        AddRecords(_eCustomer, i)
                    End If

                    If _eCustomer.Operation = "update" Then
                        ModRecords(_eCustomer, i)
                    End If
                    If _eCustomer.Operation = "refresh" Then
                        RefreshRecords(_eCustomer)
                    End If
                    i = i + 1 'This helps to inform from which record we have the error :)
                Catch ex As Exception
                    i = i + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Customer table. " + "ListID:" + _eCustomer.ListID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                'Informing the dispatcher that we need to cancel this
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return Nothing
                End If
            Next

            ' This is reached only when the whole list was processed without cancellation.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Customer table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False

        End Try
    End Function


    ''' <summary>
    ''' Re-reads one customer from QuickBooks by the ListID held in gIDKEYUpdating, not by
    ''' _tempCustomer.ListID, and writes the response back to the database. The parameter is used
    ''' only in the exception log.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempCustomer As Customer)
        Try
            'Set information of the refreshed list in the database
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Both a non-error severity and a non-empty response are required. First() expects the
            ' parsed list to hold at least one customer; an empty list throws into the catch
            ' below.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                customerList = New List(Of Customer)
                Call WalkCustomerQueryRs(customerList, gResponse, False, False, False)
                customerList.First().UserData = gUserData
                SendResponseToDatabase(customerList)
                ' The result text goes into the shared gOperationResult just before
                ' SetOperationFieldListID, the same pattern DeleteRecords follows with "Error".
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, customerList.First().ListID)
                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' The not-found message gets an extra warning, but the error log and NewError
                ' below still run for it.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                End If
                glog.LogEntry(gError, "Error Refreshing database Customer Table. " + gStatusMessage, gMyName)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Customer table. " + "ListID:" + _tempCustomer.ListID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)

        End Try
    End Sub

    ''' <summary>
    ''' Deletes one customer in QuickBooks and, when gRefreshDatabase is set, its database rows too.
    ''' It relies on contactsRetList having been filled by UpdateQB to reach the nested additional
    ''' contacts.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempCustomer As Customer)
        Try
            'Delete the list in QuickBooks
            If gIsTrialMode Then
                ' In trial mode processing stops after this warning: nothing is sent to
                ' QuickBooks, and no error or operation result is recorded.
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Return
            End If

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteListRecordFromQB(_tempCustomer.ListID, TableNameQB)

            'Create a record with the request and response
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest()))
            ' The stored response joins gResponse and gResponseQBError, so both parts of the
            ' QuickBooks reply are kept with the request for this ListID.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gResponse + gResponseQBError))

            ' Status code "0" counts as success: the counter advances and RecordEvent reports
            ' progress; for example, the third successful delete out of five reports 3 and 5.
            If gStatusCode = "0" Then
                'Record deleted
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempCustomer.ListID, gMyName)
                'Verify if we need to delete the record from the database
                If gRefreshDatabase Then
                    'Delete the record from the database because it was deleted in QuickBooks

                    'Let's delete the children first
                    DeleteChildRecordFromDB("additionalcontactret", _tempCustomer.ListID)

                    ' The deletion order matches HandlesDeletedListFromQB: the additional contacts
                    ' of the customer and of each contact first, then the contacts, notes and
                    ' ship-to addresses, and the customer row last.
                    For Each _tempContactsRet In _tempCustomer.contactsRetList
                        'Delete children additionalcontactRet
                        DeleteChildRecordFromDB("additionalcontactret", _tempContactsRet.ListID)
                    Next
                    DeleteChildRecordFromDB("contactsret", _tempCustomer.ListID)

                    DeleteChildRecordFromDB("additionalnotesret", _tempCustomer.ListID)


                    DeleteChildRecordFromDB("shiptoaddressret", _tempCustomer.ListID)

                    DeleteListRecordFromDB(TableNameDB, _tempCustomer.ListID)


                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempCustomer.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Customer. Record: " + _tempCustomer.ListID + ". " + gStatusMessage, gMyName)
                ' On failure the database row is marked "Error" only when
                ' gSetOperationFieldToResult is set; otherwise only the error log and NewError
                ' record the failure.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Customer table. " + "ListID:" + _tempCustomer.ListID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
End Class
