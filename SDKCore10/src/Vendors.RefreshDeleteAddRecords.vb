' Pushes single vendor records between a local database and QuickBooks: refresh, delete and add,
' each driven by one Vendor object at a time. All three methods share module-wide state rather
' than return values: gResponse, gStatusSeverity, gStatusMessage, gStatusCode and gResponseQBError
' are set by the send and parse helpers and read straight after. gOperationResult is read by
' SetOperationFieldListID. Every request and response sent is appended to gRequestXmlList and
' gResponseXmlList keyed by ListID. Each method checks gCancel before talking to QuickBooks,
' reports progress through StatusEvent and RecordEvent, and records failures through glog and
' NewError without rethrowing.
Partial Public Class Vendors

#Region "Functions / Procedures"

    ''' <summary>
    ''' Queries QuickBooks for the record whose ID is in gIDKEYUpdating and overwrites the database
    ''' copy with the result; _tempVendor is used only to name the ListID in the exception log.
    ''' </summary>
    Private Sub RefreshRecords(ByVal _tempVendor As Vendor)
        Try
            RaiseEvent StatusEvent("Refreshing records from QuickBooks")
            'check to know if the user has clicked the cancel button
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'get the vendor from QuickBooks by its ListID
            SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Vendor, gIDKEYUpdating)
            GetAttributes(TableNameQB)
            ' Success needs both a non-error severity and a non-empty response, so a "Warn"
            ' severity with a response body is still written to the database.
            If gStatusSeverity <> "Error" And gResponse <> "" Then
                vendorList = New List(Of Vendor)()
                WalkVendorQueryRs(vendorList, gResponse, False, False)
                ' First() throws if the parse produced no vendor, which lands in the Catch below
                ' and is logged rather than propagated.
                vendorList.First().UserData = gUserData

                SendResponseToDatabase(vendorList)
                gOperationResult = "Refreshed"
                SetOperationFieldListID(TableNameDB, vendorList.First().ListID)

                RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
                ' For this exact not-found message a warning is logged first; the error entry and
                ' NewError still follow, so the case is counted as a failure.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                End If
                glog.LogEntry(gError, "Error Refreshing database Vendor Table. " + gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                Exit Sub
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refresh By ListID from QuickBooks. Vendor table. ListID:" + _tempVendor.ListID + ". " + ex.Message,
                          gMyName, False)
            NewError(TableNameQB, "RefreshRecords", ex.Message, gIDKEYUpdating)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the vendor from QuickBooks and, when gRefreshDatabase is set, removes its rows from
    ''' the local tables; trial mode stops it before anything is sent.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempVendor As Vendor)
        Try

            '******************** CHECK TO SEE IF ACCOUNT IS A SUBSCRIPTION AND NOT A TRIAL***********************
            If gIsTrialMode Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName, False)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'check to know if the user has clicked the cancel button
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempVendor.ListID, TableNameQB)
            ' Request and response are logged even on failure, and the response entry appends any
            ' QuickBooks error text so the pair can be inspected later.
            gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, gResponse + gResponseQBError))

            'Raise an event to update the gRecordDeleted in the form
            If gStatusCode = "0" Then
                ' gRecordDeleted is compared with gRecordDeleteCount by the RecordEvent handler,
                ' so it is incremented only on success.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempVendor.ListID, gMyName, False)
                If gRefreshDatabase Then
                    ' Child rows are cleared before the vendor row: additional contacts and
                    ' prefill accounts keyed by the vendor's ListID, then additional contacts
                    ' keyed by each contact's own ListID, then contacts and notes.
                    DeleteChildRecordFromDB("additionalcontactret", _tempVendor.ListID)
                    DeleteChildRecordFromDB("prefillaccountret", _tempVendor.ListID)
                    For Each dt As ContactsRet In _tempVendor.contactsRetList
                        DeleteChildRecordFromDB("additionalcontactret", dt.ListID)
                    Next
                    DeleteChildRecordFromDB("contactsret", _tempVendor.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", _tempVendor.ListID)
                    DeleteListRecordFromDB(TableNameDB, _tempVendor.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempVendor.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Vendor. Record: " + _tempVendor.ListID + ". " + gStatusMessage, gMyName, False)
                ' The failure is written to the operation field only when
                ' gSetOperationFieldToResult is on; otherwise only the log and NewError record it.
                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Vendor table. ListID:" + _tempVendor.ListID + ". " + ex.Message,
                      gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Validates the vendor, sends one add request with _requestID as its request ID, and on
    ''' success writes custom fields as DataExt modifications. When refresh is on, it then replaces
    ''' the database copy with what QuickBooks now holds under its newly assigned ListID.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempVendor As Vendor, ByVal _requestID As Integer)
        Dim _vendorID As String = ""
        Dim _checkBeforeSend_AddRq As String = ""

        Dim _AddCommand As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'check to know if the user has clicked the cancel button
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            _vendorID = ""
            _checkBeforeSend_AddRq = ""
            ' An empty string from CheckBeforeSend_AddRq means the record passed validation; any
            ' other text is the reason it failed and goes to the final Else branch.
            _checkBeforeSend_AddRq = _tempVendor.CheckBeforeSend_AddRq()
            If _checkBeforeSend_AddRq = "" Then
                ' The header must be written before BuildXml_AddRq adds the body, and the footer
                ' afterwards, because the three calls build one request in gXmlBuilder.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                _AddCommand = _tempVendor.BuildXml_AddRq()
                ' A non-empty result is error text that BuildXml_AddRq has logged and recorded.
                ' Nothing is sent, and the row is marked as a failed add.
                If _AddCommand <> "" Then
                    gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, _AddCommand))
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest sends the assembled request and returns the raw response, which
                ' GetAttributesFromAddRs then parses into the shared status globals.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    ' A clean response stores its severity, for example "Info", as the provisional
                    ' result; the success paths below later replace it with "Added".
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, gResponse + gResponseQBError))

                ' Counted only when the add succeeded, just before RecordEvent is raised.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' The database rows still carry the vendor's pre-add ListID, so they are
                    ' removed here; the record is written back from QuickBooks under its new ID
                    ' further down.
                    If gRefreshDatabase Then
                        DeleteChildRecordFromDB("additionalcontactret", _tempVendor.ListID)
                        DeleteChildRecordFromDB("prefillaccountret", _tempVendor.ListID)
                        For Each tempContactsRet As ContactsRet In _tempVendor.contactsRetList
                            DeleteChildRecordFromDB("additionalcontactret", tempContactsRet.ListID)
                        Next
                        DeleteChildRecordFromDB("contactsret", _tempVendor.ListID)
                        DeleteChildRecordFromDB("additionalnotesret", _tempVendor.ListID)
                        DeleteListRecordFromDB(TableNameDB, _tempVendor.ListID, False)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                    End If

                    vendorList = New List(Of Vendor)()
                    ' The add response is parsed to learn the ListID QuickBooks assigned, which
                    ' the DataExt requests and the refresh query below need.
                    WalkVendorQueryRs(vendorList, gResponse, True, False)
                    _vendorID = vendorList.First().ListID
                    CustomFieldsListMaker(_tempVendor.CustomField1, _tempVendor.CustomField2, _tempVendor.CustomField3,
                                              _tempVendor.CustomField4, _tempVendor.CustomField5, _tempVendor.CustomField6,
                                              _tempVendor.CustomField7, _tempVendor.CustomField8, _tempVendor.CustomField9,
                                              _tempVendor.CustomField10, _tempVendor.CustomField11, _tempVendor.CustomField12,
                                              _tempVendor.CustomField13, _tempVendor.CustomField14, _tempVendor.CustomField15)
                    Dim dataExtML As Integer = 0
                    ' The loop walks gCustomFieldList and sends one DataExt modify request per
                    ' entry; a failure on one field is logged and the loop moves on, so the vendor
                    ' add itself is never undone.
                    For Each dataExt As String In gCustomFieldList
                        Dim dataExtStart As Integer = dataExtML
                        Try
                            dataExtML += 1
                            ' dataExtML serves as the request ID for each DataExt request,
                            ' counting 1, 2, 3 across the fields.
                            BuildXmlTableHeaderModRq("DataExt", dataExtML)
                            ' Only entries for which BuildDataExtAdd returns True are sent and
                            ' logged; for the rest the header built above is never sent.
                            If BuildDataExtAdd(dataExt, dataExtML, TableNameQB, _vendorID, "", "", "", "") Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest()
                                GetAttributesFromModRs("DataExt")
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + dataExt, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Vendor. " + gStatusMessage + ". Custom Field: " + dataExt, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(_vendorID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(_vendorID, gResponse + gResponseQBError))
                            End If

                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message + ". Custom Field: " + dataExt, gIDKEYUpdating)
                            glog.LogEntry(gError,
                                          "Error modifying record. Table: Vendor. " + ex.Message + ". Custom Field: " + dataExt,
                                          gMyName, False)
                            ' Keeps the counter one step past the field's start value even if the
                            ' exception happens mid-request; for example a failure on the first
                            ' field leaves it at 1, so the next field uses 2.
                            dataExtML = dataExtStart + 1

                        End Try
                    Next

                    If gRefreshDatabase Then

                        ' Re-queries by the new ListID rather than trusting the add response, so
                        ' the database gets the full record as QuickBooks now stores it.
                        SendRequestToQB_ListID(TableNameQB, Enumerations.qbTableName.Vendor, _vendorID)

                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            vendorList = New List(Of Vendor)()
                            WalkVendorQueryRs(vendorList, gResponse, False, False)
                            ' As in RefreshRecords, First() throws on an empty parse and the outer
                            ' Catch records it.
                            vendorList.First().UserData = gUserData

                            SendResponseToDatabase(vendorList)
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, vendorList.First().ListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Vendor   Table. " + gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                        End If

                    Else
                        ' Without a refresh the operation field is marked against the original
                        ' database ListID, since no row under the new ID has been written.
                        If gSetOperationFieldToResult Then
                            gOperationResult = "Added"
                            SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                        End If
                    End If
                Else
                    ' The add was rejected by QuickBooks; the request/response pair was already
                    ' logged above, so this branch only records the error and marks the row.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Vendor. " + gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' The request entry is an empty string because validation failed before any XML
                ' was built; the response entry holds the validation message.
                gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, _checkBeforeSend_AddRq))

                glog.LogEntry(gError, "Vendor table. ListID: " + _tempVendor.ListID + ". Error . " + _checkBeforeSend_AddRq, gMyName, False)

                If gSetOperationFieldToResult Then
                    gOperationResult = "Error"
                    SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                End If
                NewError(TableNameQB, "AddRecords", _checkBeforeSend_AddRq, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Vendor table. ListID:" + _tempVendor.ListID + ". " + ex.Message,
                      gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
            Exit Sub
        End Try
    End Sub
#End Region

#Region "Events"
    'raise event to display number of records processed

    'raise event to display a status message

    'raise event when the user has cancelled

#End Region

End Class
