' Writes a list of BuildAssembly records, and optionally their ComponentItemLineRet lines, into an
' Access database through OleDb, reporting progress and failures through the class's events, log
' and NewError. A first pass decides per record between UPDATE and INSERT using a count query on
' TxnID. It builds each statement only from the fields it needs and binds values as parameters on
' the shared commandAccess and oConnAccess fields. A second pass, run only when
' gSupportSubTablesPopulate is set, calls DeleteChildRecordFromDB for each parent that has lines
' and then inserts those lines. Both passes stop early on gCancel, and a failing record or line is
' logged and skipped without ending the run.
Imports System.Data.OleDb
Imports System.Text
Imports System.Data.SqlClient
Imports System.Security
Imports Microsoft.Win32
Imports System.Data.Common
Partial Public Class BuildAssemblies

#Region "Access Methods"

    '****************************************************************************
    '   Insert into or Update to ACCESS Database
    '****************************************************************************
    Private Sub AccessPopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' sSql holds the statement being built; for inserts sSqlA collects the column list and
        ' sSqlV the matching placeholder list, kept in step so the nth column lines up with the
        ' nth placeholder.
        Dim sSql As String = ""
        Dim sSqlA As String = ""
        Dim sSqlB As String = ""
        Dim sSqlV As String = ""
        ' iCount is an Object because ExecuteScalar returns a boxed value; it starts at 0 and is
        ' only reassigned when the existence check runs, so a skipped check falls back to its last
        ' value, which is 0 until the first check.
        Dim iCount As Object = 0
        ' iChildCount sums the line counts of parents written without error in the first pass; the
        ' second pass reports it as the total in ChildRecordEvent.
        Dim iChildCount As Long = 0
        'Enumerate through the list
        For Each dr As BuildAssembly In _buildAssemblyList
            ' Each record has its own Try, so a conversion or database error on one record is
            ' logged and the loop moves on to the next record.
            Try
                ' A status event is raised for every record, ahead of the cancel check.
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                ' Cancellation is checked once per record before any write; Exit Sub leaves the
                ' rest of the list and the whole sub-table pass undone, while rows already written
                ' stay in the database.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                'Check if record exists
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    sSqlB = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = ?"
                    ' Every statement in this method runs on a new OleDbCommand assigned to the
                    ' shared commandAccess field, replacing the previous one.
                    commandAccess = New OleDbCommand(sSqlB, oConnAccess)
                    ' The OleDb provider binds by position, so the single ? takes this one
                    ' parameter whatever its name; a Nothing TxnID is sent as an empty string.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    iCount = commandAccess.ExecuteScalar()
                End If
                ' A positive count means the TxnID is already stored, so the row is updated; zero
                ' inserts a new row. The boxed count is compared late-bound.
                If iCount > 0 Then
                    'Update
                    sSql = "UPDATE buildassembly Set "
                    ' The placeholders are named, but OleDb matches them to parameters in order of
                    ' addition, so each AddWithValue must come in the same order its placeholder
                    ' is appended to sSql; moving one block out of sequence pairs values with the
                    ' wrong columns.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only SET item appended without a leading comma; when
                        ' it is empty the text starts 'Set ,TimeModified...' and the Replace
                        ' further down removes that comma.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text under the current culture;
                            ' unparseable text throws, and the record is skipped through the
                            ' Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSql = sSql & "TimeCreated=@TimeCreated"
                        End If
                        ' Columns guarded only by a non-empty test (the times, EditSequence,
                        ' TxnNumber, TxnDate, IsPending, the quantities, ExternalGUID and
                        ' UserData) keep their stored value when the new value is empty.
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSql = sSql & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSql = sSql & ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-numeric text, which sends the record to
                            ' the Catch and leaves it unwritten.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sSql = sSql & ",TxnNumber=@TxnNumber"
                        End If
                        ' The reference, serial, lot, RefNumber and Memo columns are always in the
                        ' SET list: an empty value is written as DBNull, clearing what the row
                        ' held.
                        If dr.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", dr.ItemInvAssemblyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", System.Convert.DBNull)
                        End If
                        ' Because this column is appended unconditionally, the SET list is never
                        ' empty even when every optional field is blank.
                        sSql = sSql & ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        If dr.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", dr.ItemInvAssemblyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        If dr.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", dr.SerialNumber)
                        Else
                            .Parameters.AddWithValue("@SerialNumber", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",SerialNumber=@SerialNumber"
                        If dr.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", dr.LotNumber)
                        Else
                            .Parameters.AddWithValue("@LotNumber", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",LotNumber=@LotNumber"
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSql = sSql & ",TxnDate=@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",RefNumber=@RefNumber"
                        If dr.Memo <> "" Then
                            ' Memo is bracketed in the SQL so the column name is not read as a
                            ' reserved word; the parameter name differs from the column, but
                            ' binding is by position anyway.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", System.Convert.DBNull)
                        End If
                        sSql = sSql & ",[Memo]=@FooMemo"
                        If dr.IsPending <> "" Then
                            ' Convert.ToBoolean accepts 'true' or 'false' text in any letter case;
                            ' other text raises FormatException and the record is skipped.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dr.IsPending))
                            sSql = sSql & ",IsPending=@IsPending"
                        End If
                        If dr.QuantityToBuild <> "" Then
                            ' Quantities are parsed with Convert.ToDecimal under the current
                            ' culture, so '2.5' gives 2.5 where the decimal separator is a period.
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(dr.QuantityToBuild))
                            sSql = sSql & ",QuantityToBuild=@QuantityToBuild"
                        End If
                        If dr.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(dr.QuantityCanBuild))
                            sSql = sSql & ",QuantityCanBuild=@QuantityCanBuild"
                        End If
                        If dr.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(dr.QuantityOnHand))
                            sSql = sSql & ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If dr.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(dr.QuantityOnSalesOrder))
                            sSql = sSql & ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSql = sSql & ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSql = sSql & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, sSql reads 'UPDATE
                        ' buildassembly Set ,TimeModified=@TimeModified,...' and becomes 'UPDATE
                        ' buildassembly Set TimeModified=@TimeModified,...'.
                        sSql = sSql.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")
                        ' TxnID is added last because its placeholder sits at the end of the
                        ' statement, after every SET placeholder, which keeps the positional
                        ' binding in order.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSql = sSql & " WHERE TxnID=@TxnID"
                        End If
                        ' The command runs on the shared Access connection, which must already be
                        ' open, as the earlier ExecuteScalar also requires.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' Counters are incremented only after ExecuteNonQuery returns, so a failing
                    ' statement counts as neither added nor updated.
                    gRowsUpdated += 1
                Else
                    'Insert
                    sSqlV = ""
                    ' Both lists are cleared for each record because the variables are reused
                    ' across iterations.
                    sSqlA = ""
                    sSql = "INSERT INTO buildassembly ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma; each later
                        ' column prefixes one, so the lists read, for example, 'TxnID,TimeCreated'
                        ' and '@TxnID,@TimeCreated'.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSqlA = sSqlA & "TxnID"
                            sSqlV = sSqlV & "@TxnID"
                        End If
                        ' Unlike the update, an empty field is left out of the insert altogether,
                        ' so the column receives whatever the table supplies when no value is
                        ' given.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSqlA = sSqlA & ",TimeCreated"
                            sSqlV = sSqlV & ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSqlA = sSqlA & ",TimeModified"
                            sSqlV = sSqlV & ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSqlA = sSqlA & ",EditSequence"
                            sSqlV = sSqlV & ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sSqlA = sSqlA & ",TxnNumber"
                            sSqlV = sSqlV & ",@TxnNumber"
                        End If
                        If dr.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", dr.ItemInvAssemblyRef_ListID)
                            sSqlA = sSqlA & ",ItemInvAssemblyRef_ListID"
                            sSqlV = sSqlV & ",@ItemInvAssemblyRef_ListID"
                        End If
                        If dr.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", dr.ItemInvAssemblyRef_FullName)
                            sSqlA = sSqlA & ",ItemInvAssemblyRef_FullName"
                            sSqlV = sSqlV & ",@ItemInvAssemblyRef_FullName"
                        End If
                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                            sSqlA = sSqlA & ",InvSiteRef_ListID"
                            sSqlV = sSqlV & ",@InvSiteRef_ListID"
                        End If
                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                            sSqlA = sSqlA & ",InvSiteRef_FullName"
                            sSqlV = sSqlV & ",@InvSiteRef_FullName"
                        End If
                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                            sSqlA = sSqlA & ",InvSiteLocRef_ListID"
                            sSqlV = sSqlV & ",@InvSiteLocRef_ListID"
                        End If
                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                            sSqlA = sSqlA & ",InvSiteLocRef_FullName"
                            sSqlV = sSqlV & ",@InvSiteLocRef_FullName"
                        End If
                        If dr.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", dr.SerialNumber)
                            sSqlA = sSqlA & ",SerialNumber"
                            sSqlV = sSqlV & ",@SerialNumber"
                        End If
                        If dr.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", dr.LotNumber)
                            sSqlA = sSqlA & ",LotNumber"
                            sSqlV = sSqlV & ",@LotNumber"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSqlA = sSqlA & ",TxnDate"
                            sSqlV = sSqlV & ",@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sSqlA = sSqlA & ",RefNumber"
                            sSqlV = sSqlV & ",@RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            sSqlA = sSqlA & ",[Memo]"
                            sSqlV = sSqlV & ",@FooMemo"
                        End If
                        If dr.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dr.IsPending))
                            sSqlA = sSqlA & ",IsPending"
                            sSqlV = sSqlV & ",@IsPending"
                        End If
                        If dr.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(dr.QuantityToBuild))
                            sSqlA = sSqlA & ",QuantityToBuild"
                            sSqlV = sSqlV & ",@QuantityToBuild"
                        End If
                        If dr.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(dr.QuantityCanBuild))
                            sSqlA = sSqlA & ",QuantityCanBuild"
                            sSqlV = sSqlV & ",@QuantityCanBuild"
                        End If
                        If dr.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(dr.QuantityOnHand))
                            sSqlA = sSqlA & ",QuantityOnHand"
                            sSqlV = sSqlV & ",@QuantityOnHand"
                        End If
                        If dr.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(dr.QuantityOnSalesOrder))
                            sSqlA = sSqlA & ",QuantityOnSalesOrder"
                            sSqlV = sSqlV & ",@QuantityOnSalesOrder"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSqlA = sSqlA & ",ExternalGUID"
                            sSqlV = sSqlV & ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSqlA = sSqlA & ",UserData"
                            sSqlV = sSqlV & ",@UserData"
                        End If
                        ' Example: with only TxnID and RefNumber set, the statement is 'INSERT
                        ' INTO buildassembly ( TxnID,RefNumber ) VALUES ( @TxnID,@RefNumber )'
                        ' with two parameters in that order.
                        sSql = sSql & sSqlA & " ) VALUES ( " & sSqlV & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' gRowsAdded and gRowsUpdated are class-level counters, so their totals carry
                    ' whatever they held before this call.
                    gRowsAdded += 1
                End If
                ' Progress reports the rows written so far against gtotalRecord, after each
                ' successful insert or update.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Reached only if the write succeeded, so the lines of a failed parent are left
                ' out of this total even though the second pass still inserts them.
                iChildCount += dr.componentItemLineRetList.Count
            Catch ex As Exception
                ' The log text carries the TxnID, the statement text as built at the time of
                ' failure, and the exception message; NewError records the same failure under the
                ' table name.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, dr.TxnID)
            End Try
        Next
        'Check to see if you want to support populating subtables
        If gSupportSubTablesPopulate = True Then
            'Enumerate through the list
            For Each dr As BuildAssembly In _buildAssemblyList
                ' Parents without lines are passed over before the cancel check, so cancellation
                ' in this pass is noticed only at a parent that has lines.
                If dr.componentItemLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Called with the child table name and the parent's TxnID before any of that
                    ' parent's lines are inserted, once per parent with lines.
                    DeleteChildRecordFromDB("componentitemlineret", dr.TxnID)
                    ' ChildTableEvent names the table being filled and is reset with an empty
                    ' string once this parent's lines are done.
                    RaiseEvent ChildTableEvent("ComponentItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    ' iChild restarts at zero for each parent while iChildCount is the total over
                    ' all parents, so ChildRecordEvent reports the position within the current
                    ' parent against the overall total.
                    Dim iChild As Int64 = 0
                    'Enumerate Child list
                    For Each drChild As ComponentItemLineRet In dr.componentItemLineRetList
                        ' Each line has its own Try, so one bad line is logged under the parent's
                        ' TxnID and the remaining lines of that parent are still inserted.
                        Try
                            iChild += 1
                            RaiseEvent ChildRecordEvent(iChild, iChildCount)
                            sSqlV = ""
                            sSqlA = ""
                            sSql = "INSERT INTO componentitemlineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' Same pattern as the parent insert: ItemRef_ListID opens both
                                ' lists without a comma, later columns prefix one, and empty
                                ' values are left out.
                                If drChild.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", drChild.ItemRef_ListID)
                                    sSqlA = sSqlA & "ItemRef_ListID"
                                    sSqlV = sSqlV & "@ItemRef_ListID"
                                End If
                                If drChild.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", drChild.ItemRef_FullName)
                                    sSqlA = sSqlA & ",ItemRef_FullName"
                                    sSqlV = sSqlV & ",@ItemRef_FullName"
                                End If
                                If drChild.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", drChild.InvSiteRef_ListID)
                                    sSqlA = sSqlA & ",InvSiteRef_ListID"
                                    sSqlV = sSqlV & ",@InvSiteRef_ListID"
                                End If
                                If drChild.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", drChild.InvSiteRef_FullName)
                                    sSqlA = sSqlA & ",InvSiteRef_FullName"
                                    sSqlV = sSqlV & ",@InvSiteRef_FullName"
                                End If
                                If drChild.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", drChild.InvSiteLocRef_ListID)
                                    sSqlA = sSqlA & ",InvSiteLocRef_ListID"
                                    sSqlV = sSqlV & ",@InvSiteLocRef_ListID"
                                End If
                                If drChild.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", drChild.InvSiteLocRef_FullName)
                                    sSqlA = sSqlA & ",InvSiteLocRef_FullName"
                                    sSqlV = sSqlV & ",@InvSiteLocRef_FullName"
                                End If
                                ' Desc is bracketed so it is not read as the descending-sort
                                ' keyword.
                                If drChild.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", drChild.Desc)
                                    sSqlA = sSqlA & ",[Desc]"
                                    sSqlV = sSqlV & ",@FooDesc"
                                End If
                                If drChild.QuantityOnHand <> "" Then
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(drChild.QuantityOnHand))
                                    sSqlA = sSqlA & ",QuantityOnHand"
                                    sSqlV = sSqlV & ",@QuantityOnHand"
                                End If
                                If drChild.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(drChild.QuantityNeeded))
                                    sSqlA = sSqlA & ",QuantityNeeded"
                                    sSqlV = sSqlV & ",@QuantityNeeded"
                                End If
                                If drChild.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", drChild.SerialNumber)
                                    sSqlA = sSqlA & ",SerialNumber"
                                    sSqlV = sSqlV & ",@SerialNumber"
                                End If
                                If drChild.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", drChild.LotNumber)
                                    sSqlA = sSqlA & ",LotNumber"
                                    sSqlV = sSqlV & ",@LotNumber"
                                End If
                                ' PARENT_IDKEY is taken from the line itself; this loop does not
                                ' fill it from dr.TxnID.
                                If drChild.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", drChild.PARENT_IDKEY)
                                    sSqlA = sSqlA & ",PARENT_IDKEY"
                                    sSqlV = sSqlV & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number and omits the column;
                                ' any other value is bound as its string form.
                                If drChild.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", drChild.SeqNum.ToString)
                                    sSqlA = sSqlA & ",SeqNum"
                                    sSqlV = sSqlV & ",@SeqNum"
                                End If
                                ' Example: a line with ItemRef_ListID, QuantityNeeded and SeqNum 3
                                ' gives 'INSERT INTO componentitemlineret (
                                ' ItemRef_ListID,QuantityNeeded,SeqNum ) VALUES (
                                ' @ItemRef_ListID,@QuantityNeeded,@SeqNum )' with '3' as the last
                                ' parameter.
                                sSql = sSql & sSqlA & " ) VALUES ( " & sSqlV & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            ' No row counter changes for lines; only ChildRecordEvent reflects
                            ' their progress.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' Line failures are recorded under the child table name, while the key
                            ' passed is the parent's TxnID.
                            NewError("ComponentItemLineRet", "Populating Access", ex.Message, dr.TxnID)
                        End Try
                    Next
                    ' Raised once the parent's lines are finished, whether or not some of them
                    ' failed.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If
    End Sub

#End Region
End Class
