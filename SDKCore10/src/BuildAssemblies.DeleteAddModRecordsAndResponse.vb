' Sends single BuildAssembly records to QuickBooks as delete, add or modify requests and, on
' success, can rewrite the matching database rows from the reply. Each method builds its request
' through gXmlBuilder and sends it. It then branches on status globals filled after the send:
' gStatusCode, gStatusSeverity, gStatusMessage, gResponse and gResponseQBError. Most paths append
' the request and response, keyed by TxnID, to gRequestXmlList and gResponseXmlList. Outcomes are
' reported through StatusEvent, RecordEvent and the operation field written by
' SetOperationFieldTxnID. SendResponseToDatabase then stores parsed replies with the populate
' routine for the configured database type.
Imports SDKCore
Imports Enumerations
Imports LSSchedulerServerController
Imports EDDM_APP
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Net.Mail
Imports LSSchedulerServer
Imports LSEmailNotification
Imports LSSchedulerFailedProcessManagerClass
Imports LSClassLibrary = EDDM_APP.LSClassLibrary

Partial Public Class BuildAssemblies

    ''' <summary>
    ''' Deletes one record by TxnID. Only gStatusCode "0" counts as success: the deletion is counted
    ''' and, if gRefreshDatabase is set, the record's local rows are removed. Any other code goes to
    ''' NewError.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempBuildAssembly As BuildAssembly)
        Try
            ' Trial mode returns before any status event or request, logging only a warning;
            ' nothing is passed to NewError.
            If gIsTrialMode = True Then
                glog.LogEntry(gWarning, "To delete records, you need to be on a subscription model. You are on the trial model right now.", gMyName)
                Exit Sub
            End If
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' Cancel is checked after the status event, so the user still sees "Deleting records"
            ' before CancelEvent fires and the method returns unsent.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteTxnRecordFromQB(_tempBuildAssembly.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest()))
            ' The stored response joins gResponse and gResponseQBError, so any QuickBooks error
            ' text is kept with the reply for this TxnID.
            gResponseXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' The running count is reported against gRecordDeleteCount. For example, the third
                ' success of five raises RecordEvent(3, 5).
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBuildAssembly.TxnID, gMyName)

                If gRefreshDatabase = True Then
                    ' The header row is removed first, then its componentitemlineret child rows;
                    ' both deletes use the same TxnID.
                    DeleteTxnRecordFromDB(TableNameDB, _tempBuildAssembly.TxnID, False)
                    DeleteChildRecordFromDB("componentitemlineret", _tempBuildAssembly.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBuildAssembly.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: BuildAssembly. Record: " & _tempBuildAssembly.TxnID & ". " & gStatusMessage, gMyName, False)
                ' On this path the operation field is written only when gSetOperationFieldToResult
                ' is set. A successful delete never writes it here.
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                End If
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one record. It validates, then writes header, body and footer into the shared builder
    ''' and sends. Success depends on gStatusSeverity and gResponse. _requestID is passed only to
    ''' the header builder.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempBuildAssembly As BuildAssembly, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim tempErrorString As String
            tempErrorString = ""
            ' CheckBeforeSend_AddRq returns "" when the record is valid. Any other text is used as
            ' the error message, and nothing is sent.
            tempErrorString = _tempBuildAssembly.CheckBeforeSend_AddRq()

            If tempErrorString = "" Then
                ' The order is fixed: header, then body from BuildXml_AddRq, then footer, all
                ' written into gXmlBuilder before NewSendRequest.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                tempErrorString = _tempBuildAssembly.BuildXml_AddRq()
                If tempErrorString = "" Then
                    BuildXmlTableFooterAddRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest

                    ' GetAttributesFromAddRs reads the reply into the status globals tested below.
                    GetAttributesFromAddRs(TableNameQB)
                    ' gOperationResult becomes "Error" if QuickBooks error text was captured,
                    ' otherwise the severity string. Later branches may overwrite it with "Added"
                    ' or "Error".
                    If gResponseQBError <> "" Then
                        gOperationResult = "Error"
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gResponse))

                    ' A record counts as added when severity is not "Error" and the reply is
                    ' non-empty. A warning severity with a reply still counts.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        If gRefreshDatabase = True Then
                            ' Local rows keyed by the input TxnID are deleted before the returned
                            ' record is written. The operation field is then set using the TxnID
                            ' parsed from the reply.
                            DeleteTxnRecordFromDB(TableNameDB, _tempBuildAssembly.TxnID, False)
                            DeleteChildRecordFromDB("componentitemlineret", _tempBuildAssembly.TxnID)
                            RaiseEvent StatusEvent("Record deleted on the database...")

                            buildAssemblyList = New List(Of BuildAssembly)
                            ' The reply is parsed into a fresh buildAssemblyList. If parsing
                            ' yields no record, First throws, and the Catch below logs the
                            ' exception and passes it to NewError.
                            WalkBuildAssemblyQueryRs(buildAssemblyList, gResponse, True, False)
                            ' UserData is copied onto the first parsed record only.
                            buildAssemblyList.First.UserData = gUserData

                            Const includeElementInKEY = False
                            ' gTxnLineItemIDKEY collects each distinct assembly item ListID and
                            ' component item ListID; the Contains checks keep it free of
                            ' duplicates. For example, assembly A with components B, B and C adds
                            ' A, B and C once each.
                            For Each oBuildAssembly In buildAssemblyList
                                ' Build recordkey list to only include input elements
                                If Not gTxnLineItemIDKEY.Contains(oBuildAssembly.ItemInvAssemblyRef_ListID) Then
                                    gTxnLineItemIDKEY.Add(oBuildAssembly.ItemInvAssemblyRef_ListID)
                                End If
                                For Each componentItemLineRetLineItem In oBuildAssembly.componentItemLineRetList
                                    ' Build recordkey list to only include input elements
                                    If Not gTxnLineItemIDKEY.Contains(componentItemLineRetLineItem.ItemRef_ListID) Then
                                        gTxnLineItemIDKEY.Add(componentItemLineRetLineItem.ItemRef_ListID)
                                    End If
                                Next
                            Next

                            ' Runs only after the key list is complete, so the populate routines
                            ' see every ListID for this reply.
                            SendResponseToDatabase(buildAssemblyList)
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, buildAssemblyList.First.TxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            If gSetOperationFieldToResult = True Then
                                gOperationResult = "Added"
                                SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                            End If
                        End If

                    Else
                        ' Unlike the other failure branches, this one marks the operation field
                        ' even when gSetOperationFieldToResult is False.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: BuildAssembly. " & gStatusMessage, gMyName, False)
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                Else
                    ' When BuildXml_AddRq fails, nothing is appended to the request/response lists
                    ' and NewError is not called here.
                    If gSetOperationFieldToResult = True Then
                        gOperationResult = "Error"
                        SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                    End If
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If
            Else
                ' On validation failure no header was built for this record, so the builder's
                ' current request is stored, paired with the validation text instead of a reply.
                gRequestXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, tempErrorString))
                glog.LogEntry(gError, "BuildAssembly table. TxnID: " & _tempBuildAssembly.TxnID & ". Error . " & tempErrorString, gMyName)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                End If
                NewError(TableNameQB, "AddRecords", tempErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Modifies one record. It follows the same steps as AddRecords, but resends while QuickBooks
    ''' answers with status "3200", taking a new EditSequence from each such reply.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempBuildAssembly As BuildAssembly, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim tempErrorString As String
            Dim tempBuildAssemblyRetList As List(Of BuildAssembly)
            tempErrorString = ""
            tempErrorString = _tempBuildAssembly.CheckBeforeSend_ModRq()

            If tempErrorString = "" Then

                ' Each pass rebuilds header, body and footer and sends again. The loop has no
                ' counter, so it repeats for as long as every reply carries 3200; any other code
                ' leaves the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    tempErrorString = _tempBuildAssembly.BuildXml_ModRq()
                    If tempErrorString = "" Then
                        BuildXmlTableFooterModRq(TableNameQB)
                        gResponse = gXmlBuilder.NewSendRequest
                        GetAttributesFromModRs(TableNameQB)

                        If gStatusCode = "3200" Then

                            ' gStatusCode = '3200' means that _tempBuildAssembly has 
                            ' invalidated editSequence

                            tempBuildAssemblyRetList = New List(Of BuildAssembly)

                            ' Fetch qbXML response in case gStatusCode = "3200"
                            WalkBuildAssemblyQueryRs(tempBuildAssemblyRetList, gResponse, False, True)
                            ' First throws if the 3200 reply parses to no record, which ends the
                            ' retry in the Catch below.
                            _tempBuildAssembly.EditSequence = tempBuildAssemblyRetList.First().EditSequence

                        Else
                            Exit Do
                        End If
                    Else
                        ' If BuildXml_ModRq returns a non-empty string (it has logged and recorded
                        ' the error), the row is marked and the method leaves here without
                        ' recording the request or response.
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Error"
                            SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                        End If
                        RaiseEvent StatusEvent("Error parsing record from database...")
                        Exit Sub
                    End If
                Loop

                ' After the loop, the status globals describe only the last reply; earlier 3200
                ' replies are not recorded in the lists.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' On success gOperationResult is forced to "Updated", replacing the severity
                    ' value set just above.
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then
                        ' Unlike AddRecords, no local rows are deleted before writing; the reply
                        ' is parsed with the same flags as the 3200 retry.
                        buildAssemblyList = New List(Of BuildAssembly)

                        WalkBuildAssemblyQueryRs(buildAssemblyList, gResponse, False, True)
                        buildAssemblyList.First.UserData = gUserData

                        Const includeElementInKEY = False
                        For Each oBuildAssembly In buildAssemblyList
                            ' Build recordkey list to only include input elements
                            If Not gTxnLineItemIDKEY.Contains(oBuildAssembly.ItemInvAssemblyRef_ListID) Then
                                gTxnLineItemIDKEY.Add(oBuildAssembly.ItemInvAssemblyRef_ListID)
                            End If
                            For Each componentItemLineRetLineItem In oBuildAssembly.componentItemLineRetList
                                ' Build recordkey list to only include input elements
                                If Not gTxnLineItemIDKEY.Contains(componentItemLineRetLineItem.ItemRef_ListID) Then
                                    gTxnLineItemIDKEY.Add(componentItemLineRetLineItem.ItemRef_ListID)
                                End If
                            Next
                        Next

                        SendResponseToDatabase(buildAssemblyList)
                        ' The operation field uses the TxnID parsed from the reply, with
                        ' gOperationResult still "Updated".
                        SetOperationFieldTxnID(TableNameDB, buildAssemblyList.First.TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        If gSetOperationFieldToResult = True Then
                            gOperationResult = "Updated"
                            SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                        End If
                    End If
                Else
                    ' The operation field is marked "Error" whatever gSetOperationFieldToResult
                    ' holds.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: BuildAssembly. " & gStatusMessage, gMyName, False)
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failure is handled as in AddRecords: the current builder request is
                ' stored with the validation text, and NewError is called.
                gRequestXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempBuildAssembly.TxnID, tempErrorString))
                glog.LogEntry(gError, "BuildAssembly table. TxnID: " & _tempBuildAssembly.TxnID & ". Error . " & tempErrorString, gMyName)
                If gSetOperationFieldToResult = True Then
                    gOperationResult = "Error"
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                End If
                NewError(TableNameQB, "ModRecords", tempErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the populate routine from gDatabaseSchema.DbType; Azure shares the SQL Server routine.
    ''' Any other type writes nothing. Exceptions are only logged, so callers carry on and set the
    ''' operation field and "refreshed" status as if the write succeeded.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _buildAssemblyList As List(Of BuildAssembly))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_buildAssemblyList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_buildAssemblyList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_buildAssemblyList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_buildAssemblyList)
                Case DatabaseType.Oracle
                    OraclePopulate(_buildAssemblyList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending BuildAssembly Response to database. " & ex.Message, gMyName)
        End Try
    End Sub

End Class
