' Moves build-assembly transactions from an XML response into an Oracle database.
' WalkBuildAssemblyQueryRs loads the response text (its argument, or the shared gResponse when
' that is empty) and finds the first Add, Mod or Query response element. It stores that element in
' gResponseNode and hands every BuildAssemblyRet node to WalkBuildAssemblyRet together with the
' caller's list. OraclePopulate takes such a list and, over the open connection oConnOracle,
' writes each parent row by update or insert keyed on TxnID. When gSupportSubTablesPopulate is
' set, a second pass then replaces each parent's component lines. Both methods poll gCancel,
' report through events and counters, and record failures with glog and NewError instead of
' throwing.
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BuildAssemblies



#Region "Events"

#End Region

#Region "Database Methods"


    ''' <summary>
    ''' Inserts or updates entries of your list into your database. Feel free to modify this function. 
    ''' </summary>
    Private Sub OraclePopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))

        ' Query is declared outside the loop so that the Catch blocks can log the exact SQL text
        ' being built or run when a record failed. If the failure came before the update or insert
        ' text was built, it may still hold the SELECT.
        Dim Query As String = ""
        Dim QueryTail As String = ""
        Dim QueryF As String = ""
        Dim QueryV As String = ""
        ' Count is an Object because it receives ExecuteScalar's result, and it is compared
        ' late-bound below. It is set only when the existence check runs, so when none of the
        ' three flags holds it stays 0 and every record goes down the insert path.
        Dim Count As Object = 0
        ' Running total of component lines across the parents handled in the first pass. It grows
        ' only after a parent's write succeeds, and it is later used as the total for child
        ' progress.
        Dim totalRecordChild As Long = 0
        '-- populate the main table
        For Each swt In _buildAssemblyList
            ' Each record has its own Try, so a bad value or a database error on one record is
            ' logged and the loop moves on to the next record instead of ending the whole run.
            Try
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                ' Cancellation is checked once per record before any SQL runs. Rows already
                ' written stay in the table, and the child pass is skipped entirely.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                '-- Check record by using ID if the table has duplicate name then use TxnID instead of name.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' COUNT(*) on TxnID decides between update and insert: any value above zero
                    ' sends the record to the UPDATE branch. Example: a TxnID already stored once
                    ' gives 1, so the record is updated in place rather than inserted again.
                    Query = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(Query, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", swt.TxnID))
                    ' The command is disposed right after the scalar is read, and commandOracle is
                    ' then reused for the update or insert, so the same field holds a new command
                    ' on every path.
                    Count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                '-- Update record if exist change to select command using unique element.
                If (Count > 0) Then
                    ' Only non-empty properties become SET clauses, so an empty string leaves the
                    ' stored column as it is rather than clearing it.
                    Query = "UPDATE buildassembly Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' Parameters are added in the same order as their placeholders appear in
                        ' the text. Under ODP.NET's default positional binding (BindByName is
                        ' false), that order is what pairs each value with its placeholder. A new
                        ' clause must therefore be added to the text and to the collection at the
                        ' same point.
                        .Parameters.Clear()
                        ' Only this clause has no leading comma, and every later clause starts
                        ' with ",". When TimeCreated is empty, the comma left after Set is removed
                        ' before the WHERE is added, so keep it first.
                        If swt.TimeCreated <> "" Then
                            ' Date strings are parsed with Convert.ToDateTime under the current
                            ' culture. Text it cannot read throws, the record's Catch logs it, and
                            ' nothing is written for that record.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(swt.TimeCreated)))
                            Query = Query & "TimeCreated=:TimeCreated"
                        End If
                        If swt.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(swt.TimeModified)))
                            Query = Query & ",TimeModified=:TimeModified"
                        End If
                        If swt.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", swt.EditSequence))
                            Query = Query & ",EditSequence=:EditSequence"
                        End If
                        If swt.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", swt.TxnNumber))
                            Query = Query & ",TxnNumber=:TxnNumber"
                        End If
                        If swt.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", swt.ItemInvAssemblyRef_ListID))
                            Query = Query & ",ItemInvAssemblyRef_ListID=:ItemInvAssemblyRef_ListID"
                        End If
                        If swt.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", swt.ItemInvAssemblyRef_FullName))
                            Query = Query & ",ItemInvAssemblyRef_FullName=:ItemInvAssemblyRef_FullName"
                        End If
                        If swt.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", swt.InvSiteRef_ListID))
                            Query = Query & ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If
                        If swt.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", swt.InvSiteRef_FullName))
                            Query = Query & ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If
                        If swt.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", swt.InvSiteLocRef_ListID))
                            Query = Query & ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If
                        If swt.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", swt.InvSiteLocRef_FullName))
                            Query = Query & ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If
                        If swt.SerialNumber <> "" Then
                            .Parameters.Add(New OracleParameter("SerialNumber", swt.SerialNumber))
                            Query = Query & ",SerialNumber=:SerialNumber"
                        End If
                        If swt.LotNumber <> "" Then
                            .Parameters.Add(New OracleParameter("LotNumber", swt.LotNumber))
                            Query = Query & ",LotNumber=:LotNumber"
                        End If
                        If swt.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(swt.TxnDate)))
                            Query = Query & ",TxnDate=:TxnDate"
                        End If
                        If swt.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", swt.RefNumber))
                            Query = Query & ",RefNumber=:RefNumber"
                        End If
                        If swt.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", swt.Memo))
                            Query = Query & ",Memo=:Memo"
                        End If
                        If swt.IsPending <> "" Then
                            .Parameters.Add(New OracleParameter("IsPending", swt.IsPending))
                            Query = Query & ",IsPending=:IsPending"
                        End If
                        If swt.QuantityToBuild <> "" Then
                            ' Quantities are sent as Decimal through Convert.ToDecimal, so a
                            ' non-numeric quantity string fails the whole record the same way a
                            ' bad date does.
                            .Parameters.Add(New OracleParameter("QuantityToBuild", Convert.ToDecimal(swt.QuantityToBuild)))
                            Query = Query & ",QuantityToBuild=:QuantityToBuild"
                        End If
                        If swt.QuantityCanBuild <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityCanBuild", Convert.ToDecimal(swt.QuantityCanBuild)))
                            Query = Query & ",QuantityCanBuild=:QuantityCanBuild"
                        End If
                        If swt.QuantityOnHand <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(swt.QuantityOnHand)))
                            Query = Query & ",QuantityOnHand=:QuantityOnHand"
                        End If
                        If swt.QuantityOnSalesOrder <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrder", Convert.ToDecimal(swt.QuantityOnSalesOrder)))
                            Query = Query & ",QuantityOnSalesOrder=:QuantityOnSalesOrder"
                        End If
                        If swt.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", swt.ExternalGUID))
                            Query = Query & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' UserData is written whenever it is non-empty. gSupportUserDataField only
                        ' affects whether the existence check runs, not this clause.
                        If swt.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", swt.UserData))
                            Query = Query & ",UserData=:UserData"
                        End If
                        ' Worked example: with TimeCreated empty and EditSequence set, the text is
                        ' "UPDATE buildassembly Set ,EditSequence=:EditSequence". This Replace
                        ' turns it into "UPDATE buildassembly Set EditSequence=:EditSequence". It
                        ' matches only that exact prefix, so later commas are untouched.
                        Query = Query.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")
                        ' TxnID is bound last because its placeholder comes last, in the WHERE
                        ' clause after all SET values, which keeps the positional order intact.
                        If swt.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", swt.TxnID))
                            Query = Query & " WHERE TxnID=:TxnID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Query
                    End With
                    ' gRowsUpdated counts one per record that reaches this point, regardless of
                    ' how many rows the statement actually changed.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    QueryF = ""
                    QueryV = ""
                    ' The insert builds the column list in QueryF and the matching placeholder
                    ' list in QueryV side by side. The nth column therefore pairs with the nth
                    ' placeholder and the nth parameter added.
                    Query = "INSERT INTO buildassembly ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, and every
                        ' later column starts with ",". This keeps both lists well-formed when
                        ' TxnID is present.
                        If swt.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", swt.TxnID))
                            QueryF = QueryF & "TxnID"
                            QueryV = QueryV & ":TxnID"
                        End If
                        If swt.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(swt.TimeCreated)))
                            QueryF = QueryF & ",TimeCreated"
                            QueryV = QueryV & ",:TimeCreated"
                        End If
                        If swt.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(swt.TimeModified)))
                            QueryF = QueryF & ",TimeModified"
                            QueryV = QueryV & ",:TimeModified"
                        End If
                        If swt.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", swt.EditSequence))
                            QueryF = QueryF & ",EditSequence"
                            QueryV = QueryV & ",:EditSequence"
                        End If
                        If swt.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", swt.TxnNumber))
                            QueryF = QueryF & ",TxnNumber"
                            QueryV = QueryV & ",:TxnNumber"
                        End If
                        If swt.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_ListID", swt.ItemInvAssemblyRef_ListID))
                            QueryF = QueryF & ",ItemInvAssemblyRef_ListID"
                            QueryV = QueryV & ",:ItemInvAssemblyRef_ListID"
                        End If
                        If swt.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemInvAssemblyRef_FullName", swt.ItemInvAssemblyRef_FullName))
                            QueryF = QueryF & ",ItemInvAssemblyRef_FullName"
                            QueryV = QueryV & ",:ItemInvAssemblyRef_FullName"
                        End If
                        If swt.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", swt.InvSiteRef_ListID))
                            QueryF = QueryF & ",InvSiteRef_ListID"
                            QueryV = QueryV & ",:InvSiteRef_ListID"
                        End If
                        If swt.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", swt.InvSiteRef_FullName))
                            QueryF = QueryF & ",InvSiteRef_FullName"
                            QueryV = QueryV & ",:InvSiteRef_FullName"
                        End If
                        If swt.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", swt.InvSiteLocRef_ListID))
                            QueryF = QueryF & ",InvSiteLocRef_ListID"
                            QueryV = QueryV & ",:InvSiteLocRef_ListID"
                        End If
                        If swt.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", swt.InvSiteLocRef_FullName))
                            QueryF = QueryF & ",InvSiteLocRef_FullName"
                            QueryV = QueryV & ",:InvSiteLocRef_FullName"
                        End If
                        If swt.SerialNumber <> "" Then
                            .Parameters.Add(New OracleParameter("SerialNumber", swt.SerialNumber))
                            QueryF = QueryF & ",SerialNumber"
                            QueryV = QueryV & ",:SerialNumber"
                        End If
                        If swt.LotNumber <> "" Then
                            .Parameters.Add(New OracleParameter("LotNumber", swt.LotNumber))
                            QueryF = QueryF & ",LotNumber"
                            QueryV = QueryV & ",:LotNumber"
                        End If
                        If swt.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(swt.TxnDate)))
                            QueryF = QueryF & ",TxnDate"
                            QueryV = QueryV & ",:TxnDate"
                        End If
                        If swt.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", swt.RefNumber))
                            QueryF = QueryF & ",RefNumber"
                            QueryV = QueryV & ",:RefNumber"
                        End If
                        If swt.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", swt.Memo))
                            QueryF = QueryF & ",Memo"
                            QueryV = QueryV & ",:Memo"
                        End If
                        If swt.IsPending <> "" Then
                            .Parameters.Add(New OracleParameter("IsPending", swt.IsPending))
                            QueryF = QueryF & ",IsPending"
                            QueryV = QueryV & ",:IsPending"
                        End If
                        If swt.QuantityToBuild <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityToBuild", Convert.ToDecimal(swt.QuantityToBuild)))
                            QueryF = QueryF & ",QuantityToBuild"
                            QueryV = QueryV & ",:QuantityToBuild"
                        End If
                        If swt.QuantityCanBuild <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityCanBuild", Convert.ToDecimal(swt.QuantityCanBuild)))
                            QueryF = QueryF & ",QuantityCanBuild"
                            QueryV = QueryV & ",:QuantityCanBuild"
                        End If
                        If swt.QuantityOnHand <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(swt.QuantityOnHand)))
                            QueryF = QueryF & ",QuantityOnHand"
                            QueryV = QueryV & ",:QuantityOnHand"
                        End If
                        If swt.QuantityOnSalesOrder <> "" Then
                            .Parameters.Add(New OracleParameter("QuantityOnSalesOrder", Convert.ToDecimal(swt.QuantityOnSalesOrder)))
                            QueryF = QueryF & ",QuantityOnSalesOrder"
                            QueryV = QueryV & ",:QuantityOnSalesOrder"
                        End If
                        If swt.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", swt.ExternalGUID))
                            QueryF = QueryF & ",ExternalGUID"
                            QueryV = QueryV & ",:ExternalGUID"
                        End If
                        If swt.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", swt.UserData))
                            QueryF = QueryF & ",UserData"
                            QueryV = QueryV & ",:UserData"
                        End If
                        ' Example: a record with only TxnID and RefNumber set gives "INSERT INTO
                        ' buildassembly ( TxnID,RefNumber ) VALUES ( :TxnID,:RefNumber )".
                        Query = Query & QueryF & " ) VALUES ( " & QueryV & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Query
                    End With
                    ' gRowsAdded is raised only after ExecuteNonQuery returns, so an insert that
                    ' throws is not counted.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress is the running sum of inserts and updates against gtotalRecord. Failed
                ' records are counted in neither, so the reported count can end below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Only parents that got past the write add their lines to the child total; a
                ' parent that threw never reaches this line.
                totalRecordChild = totalRecordChild + swt.componentItemLineRetList.Count
            Catch ex As Exception
                ' The log entry carries the TxnID, the SQL text and the exception message.
                ' NewError records the failure against TableNameQB with the same TxnID, and the
                ' loop then continues.
                glog.LogEntry(gError, "Error Populating Oracle  db. " & "TxnID:" & swt.TxnID & ". " & Query & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, swt.TxnID)
            End Try
        Next

        '-- Populate Child tables
        If gSupportSubTablesPopulate Then
            ' The second pass starts only after every parent has been processed, so parent rows
            ' written in the first pass are in place before their lines go in. It walks the full
            ' list again, including parents whose own write failed.
            For Each swt In _buildAssemblyList
                ' Parents with no component lines are skipped, so their existing child rows are
                ' neither deleted nor rewritten. For the others, deleting by TxnID before
                ' inserting makes a rerun replace the lines instead of duplicating them.
                If swt.componentItemLineRetList.Count > 0 Then
                    ' Here cancellation is checked once per parent that has lines, not per line,
                    ' so a parent's lines are all attempted before a cancel takes effect.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    '-- clean the sub table for every parent record
                    DeleteChildRecordFromDB("componentitemlineret", swt.TxnID)
                    ' ChildTableEvent names the child table while its lines are sent, and it is
                    ' cleared with an empty name once that parent's lines are done.
                    RaiseEvent ChildTableEvent("ComponentItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    ' ChildCount restarts at zero for each parent, while totalRecordChild covers
                    ' lines from all parents. The progress reported below is therefore a
                    ' per-parent position against an overall total.
                    Dim ChildCount As Long = 0
                    ' Each line has its own Try, so one failing line is logged and the remaining
                    ' lines of the same parent are still inserted.
                    For Each scitd In swt.componentItemLineRetList
                        Try
                            ChildCount = ChildCount + 1
                            ' Both counts are narrowed from Long to Integer with CInt for the
                            ' event's arguments.
                            RaiseEvent ChildRecordEvent(CInt(ChildCount), CInt(totalRecordChild))
                            QueryF = ""
                            QueryV = ""
                            Query = "INSERT INTO componentitemlineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ItemRef_ListID is the only child column with no leading comma,
                                ' the same shape TxnID has in the parent insert, and it must stay
                                ' first.
                                If scitd.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", scitd.ItemRef_ListID))
                                    QueryF = QueryF & "ItemRef_ListID"
                                    QueryV = QueryV & ":ItemRef_ListID"
                                End If
                                If scitd.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", scitd.ItemRef_FullName))
                                    QueryF = QueryF & ",ItemRef_FullName"
                                    QueryV = QueryV & ",:ItemRef_FullName"
                                End If
                                If scitd.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", scitd.InvSiteRef_ListID))
                                    QueryF = QueryF & ",InvSiteRef_ListID"
                                    QueryV = QueryV & ",:InvSiteRef_ListID"
                                End If
                                If scitd.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", scitd.InvSiteRef_FullName))
                                    QueryF = QueryF & ",InvSiteRef_FullName"
                                    QueryV = QueryV & ",:InvSiteRef_FullName"
                                End If
                                If scitd.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", scitd.InvSiteLocRef_ListID))
                                    QueryF = QueryF & ",InvSiteLocRef_ListID"
                                    QueryV = QueryV & ",:InvSiteLocRef_ListID"
                                End If
                                If scitd.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", scitd.InvSiteLocRef_FullName))
                                    QueryF = QueryF & ",InvSiteLocRef_FullName"
                                    QueryV = QueryV & ",:InvSiteLocRef_FullName"
                                End If
                                ' The Desc property is written to a column named Description, and
                                ' the parameter takes the column's name.
                                If scitd.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", scitd.Desc))
                                    QueryF = QueryF & ",Description"
                                    QueryV = QueryV & ",:Description"
                                End If
                                If scitd.QuantityOnHand <> "" Then
                                    .Parameters.Add(New OracleParameter("QuantityOnHand", Convert.ToDecimal(scitd.QuantityOnHand)))
                                    QueryF = QueryF & ",QuantityOnHand"
                                    QueryV = QueryV & ",:QuantityOnHand"
                                End If
                                If scitd.QuantityNeeded <> "" Then
                                    .Parameters.Add(New OracleParameter("QuantityNeeded", Convert.ToDecimal(scitd.QuantityNeeded)))
                                    QueryF = QueryF & ",QuantityNeeded"
                                    QueryV = QueryV & ",:QuantityNeeded"
                                End If
                                If scitd.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", scitd.SerialNumber))
                                    QueryF = QueryF & ",SerialNumber"
                                    QueryV = QueryV & ",:SerialNumber"
                                End If
                                If scitd.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", scitd.LotNumber))
                                    QueryF = QueryF & ",LotNumber"
                                    QueryV = QueryV & ",:LotNumber"
                                End If
                                ' PARENT_IDKEY is taken from the line object as it stands, while
                                ' the earlier delete is keyed on swt.TxnID.
                                If scitd.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", scitd.PARENT_IDKEY))
                                    QueryF = QueryF & ",PARENT_IDKEY"
                                    QueryV = QueryV & ",:PARENT_IDKEY"
                                End If
                                ' -1 in SeqNum means no value, so the column is left out; any
                                ' other value is sent as its string form. Example: SeqNum 3 is
                                ' bound as "3".
                                If scitd.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", scitd.SeqNum.ToString))
                                    QueryF = QueryF & ",SeqNum"
                                    QueryV = QueryV & ",:SeqNum"
                                End If
                                ' With ItemRef_ListID and SeqNum 3 set, this gives "INSERT INTO
                                ' componentitemlineret ( ItemRef_ListID,SeqNum ) VALUES (
                                ' :ItemRef_ListID,:SeqNum )".
                                Query = Query & QueryF & " ) VALUES ( " & QueryV & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = Query
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            ' Child failures are logged with the parent's TxnID and the SQL text,
                            ' and NewError files them under ComponentItemLineRet.
                            glog.LogEntry(gError, "Error Populating Oracle  db. " & "TxnID:" & swt.TxnID & ". " & Query & " " & ex.Message, gMyName, False)
                            NewError("ComponentItemLineRet", "Populating Oracle  db", ex.Message, swt.TxnID)
                        End Try
                    Next
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Parses one response for _buildAssemblyList. A non-empty _Response is used in place of the
    ''' shared gResponse. _AddRs is checked before _ModRs, so if both are True only the Add response
    ''' element is looked for, and with neither set the Query response is used.
    ''' </summary>
    Private Sub WalkBuildAssemblyQueryRs(ByVal _buildAssemblyList As List(Of BuildAssembly), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        ' Main bulk of work parsing BuildAssembly QueryRs.
        Try 'Fix any unhandled exceptions, so SDK can continue.
            ' An early cancel returns before the XML is even loaded.
            If gCancel Then Exit Sub
            'http://www.w3schools.com/xpath/xpath_syntax.asp
            Dim myXMLDoc As New XmlDocument
            ' LoadXml throws on malformed text. The outer Catch turns that into a log entry and a
            ' NewError, and the method returns with nothing walked.
            If _Response <> "" Then
                myXMLDoc.LoadXml(_Response)
            Else
                myXMLDoc.LoadXml(gResponse)
            End If
            Dim myNodeList As XmlNodeList
            If _AddRs = True Then
                myNodeList = myXMLDoc.GetElementsByTagName("BuildAssemblyAddRs")
            ElseIf _ModRs = True Then
                myNodeList = myXMLDoc.GetElementsByTagName("BuildAssemblyModRs")
            Else
                myNodeList = myXMLDoc.GetElementsByTagName("BuildAssemblyQueryRs")
            End If
            ' Break out here if we didn't get anyinfo from QB.
            If myNodeList.Count <= 0 Then
                ' Returning here does not log anything and leaves gResponseNode as it was.
                Exit Sub
            End If
            ' Only the first matching element is kept, in the shared gResponseNode.
            gResponseNode = myNodeList.Item(0)
            ' gStatusCode is not set by this method, so it must hold the status before the call.
            ' Convert.ToInt32 throws on text that is not an integer, which lands in the Catch.
            ' Rows are walked only when the value is zero or positive.
            If Convert.ToInt32(gStatusCode) >= 0 Then
                ' An XPath that starts with // searches from the document root, not just under
                ' gResponseNode. Every BuildAssemblyRet anywhere in the loaded document is
                ' returned, in document order.
                Dim rowList As XmlNodeList = gResponseNode.SelectNodes("//BuildAssemblyRet")
                Dim i As Integer
                For i = 0 To rowList.Count - 1
                    ' Cancellation is checked before each row, so rows already handed on stay
                    ' handed on when the loop stops.
                    If gCancel Then Exit Sub
                    Dim row As XmlNode = rowList.Item(i)
                    ' Each row node is passed with the same list, so all rows of this response go
                    ' to the one list the caller supplied.
                    WalkBuildAssemblyRet(row, _buildAssemblyList)
                Next i
            End If
        Catch ex As Exception
            ' Any exception ends the walk for the remaining rows. It is logged under gError and
            ' recorded through NewError with an empty key.
            glog.LogEntry(gError, "Error Parsing BuildAssembly Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkBuildAssemblyQueryRs", ex.Message, "")
        End Try
    End Sub


End Class
