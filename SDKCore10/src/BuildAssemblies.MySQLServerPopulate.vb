' Copies a list of assembly-build transactions into a MySQL database, either updating an existing
' buildassembly row or inserting a new one for each record, and then optionally writing each
' record's component lines to the componentitemlineret table. Every statement is parameterised and
' built column by column from the record's non-empty string properties, which are converted to
' dates, integers, decimals or booleans as the column needs. The parent pass runs over the whole
' list first and the child pass second, and both share the class's open connection, command field,
' cancel flag, row counters and events. A failure on one record is logged and recorded, and the
' loop goes on to the next record.
Imports MySql.Data.MySqlClient


Partial Public Class BuildAssemblies

    ''' <summary>
    ''' Writes each parent row first, then the child rows if sub-table population is on, so progress
    ''' counters and the child total are known before any child is sent.
    ''' </summary>
    Private Sub MySQLServerPopulate(_buildAssemblyList As List(Of BuildAssembly))

        ' These work variables are declared once and reused by every record. Update keeps the SQL
        ' text of the statement being built so the catch blocks can log it.
        Dim Filter As String = ""
        Dim Update As String = ""
        Dim Field As String = ""
        Dim Values As String = ""
        ' dbID holds the COUNT(*) result of the TxnID lookup, and any value above zero selects the
        ' update branch. It starts at 0, so when the lookup below is skipped the insert branch is
        ' taken.
        Dim dbID As Object = 0
        ' Running total of component lines across all parents written without error. The child
        ' pass uses it as the denominator of its progress events.
        Dim ChildAdded As Long = 0

        For Each term As BuildAssembly In _buildAssemblyList

            Try

                ' The status message and cancel check run once per record, so a cancel request
                ' stops the loop before the next record is sent. Rows already written stay in the
                ' table, and the child pass is skipped.
                RaiseEvent StatusEvent("Sending to database: " & "BuildAssembly")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The lookup runs when UserData is supported, when no append mode is set, or when
                ' the table already has records. When none of the three holds, no query is sent
                ' and each record is inserted without checking for an existing row.
                If gSupportUserDataField Or
                    gAppendData = "" Or
                    gTableHasRecords Then
                    ' This SDK does not support the UserData field so if we are appending data then we don't care if it already exists in the table
                    Filter = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = @TxnID"
                    ' The command is built on the shared connection field oConnMySQL, which must
                    ' already be open. The TxnID is bound as a parameter and not concatenated into
                    ' the SQL.
                    commandMySQL = New MySqlCommand(Filter, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", term.TxnID)
                    dbID = commandMySQL.ExecuteScalar
                End If

                ' dbID is an Object, so the comparison with 0 uses late binding on the boxed count
                ' returned by ExecuteScalar.
                If dbID > 0 Then
                    ' The SET list is assembled with a leading comma on every column except
                    ' TimeCreated. If TimeCreated is empty, the text starts "Set
                    ' ,TimeModified=..." and the Replace call after UserData removes that stray
                    ' comma.
                    Update = "UPDATE buildassembly Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If term.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot read throws, and the catch below logs the record and skips
                            ' it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(term.TimeCreated))
                            Update = Update & "TimeCreated=@TimeCreated"
                        End If

                        If term.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(term.TimeModified))
                            Update = Update & ",TimeModified=@TimeModified"
                        End If

                        If term.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", term.EditSequence)
                            Update = Update & ",EditSequence=@EditSequence"
                        End If

                        If term.TxnNumber <> "" Then
                            ' Integer.Parse throws on a value that is blank-padded with letters,
                            ' decimal or out of Int32 range. The exception is handled by the
                            ' record's catch block.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(term.TxnNumber))
                            Update = Update & ",TxnNumber=@TxnNumber"
                        End If

                        ' The reference, serial, lot, RefNumber and Memo columns are always part
                        ' of the SET list. An empty value is bound as DBNull, so an update clears
                        ' that column instead of keeping the old value.
                        If term.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", term.ItemInvAssemblyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", Convert.DBNull)
                        End If
                        Update = Update & ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"

                        If term.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", term.ItemInvAssemblyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", Convert.DBNull)
                        End If
                        Update = Update & ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"

                        If term.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", term.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        Update = Update & ",InvSiteRef_ListID=@InvSiteRef_ListID"

                        If term.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", term.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        Update = Update & ",InvSiteRef_FullName=@InvSiteRef_FullName"

                        If term.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", term.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        Update = Update & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"

                        If term.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", term.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        Update = Update & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"

                        If term.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", term.SerialNumber)
                        Else
                            .Parameters.AddWithValue("@SerialNumber", Convert.DBNull)
                        End If
                        Update = Update & ",SerialNumber=@SerialNumber"

                        If term.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", term.LotNumber)
                        Else
                            .Parameters.AddWithValue("@LotNumber", Convert.DBNull)
                        End If
                        Update = Update & ",LotNumber=@LotNumber"

                        ' Dates, numbers, flags, ExternalGUID and UserData are added only when
                        ' non-empty, so an empty value leaves the existing column value as it is.
                        If term.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(term.TxnDate))
                            Update = Update & ",TxnDate=@TxnDate"
                        End If

                        If term.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", term.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        Update = Update & ",RefNumber=@RefNumber"

                        If term.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", term.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        Update = Update & ",Memo=@Memo"

                        If term.IsPending <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false",
                            ' ignoring case and surrounding blanks. Any other text, such as "1",
                            ' throws FormatException.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(term.IsPending))
                            Update = Update & ",IsPending=@IsPending"
                        End If

                        If term.QuantityToBuild <> "" Then
                            ' Convert.ToDecimal parses with the current culture, so the decimal
                            ' separator in the source strings must match it.
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(term.QuantityToBuild))
                            Update = Update & ",QuantityToBuild=@QuantityToBuild"
                        End If

                        If term.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(term.QuantityCanBuild))
                            Update = Update & ",QuantityCanBuild=@QuantityCanBuild"
                        End If

                        If term.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(term.QuantityOnHand))
                            Update = Update & ",QuantityOnHand=@QuantityOnHand"
                        End If

                        If term.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(term.QuantityOnSalesOrder))
                            Update = Update & ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If

                        If term.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", term.ExternalGUID)
                            Update = Update & ",ExternalGUID=@ExternalGUID"
                        End If

                        If term.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", term.UserData)
                            Update = Update & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, "UPDATE
                        ' buildassembly Set ,TimeModified=@TimeModified" becomes "UPDATE
                        ' buildassembly Set TimeModified=@TimeModified".
                        Update = Update.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")

                        ' The WHERE clause is appended after the comma clean-up, so the Replace
                        ' call above only ever sees the SET part of the statement.
                        If term.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", term.TxnID)
                            Update = Update + " WHERE TxnID=@TxnID"
                        End If

                        ' Connection, type and text are set last, after every parameter has been
                        ' added. The parameter names in the text then match the collection.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Update

                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' The counter goes up only after ExecuteNonQuery returns, so a failed update
                    ' is not counted.
                    gRowsUpdated += 1
                Else
                    ' Field and Values are cleared because they still hold the previous record's
                    ' column lists.
                    Field = ""
                    Values = ""
                    Update = "INSERT INTO buildassembly ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma, so every later
                        ' column joins the lists after it as ",Name" and ",@Name".
                        If term.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", term.TxnID)
                            Field = Field & "TxnID"
                            Values = Values & "@TxnID"
                        End If

                        ' Unlike the update branch, an empty value here leaves the column out of
                        ' the INSERT entirely, so the table's default for that column applies.
                        If term.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(term.TimeCreated))
                            Field = Field & ",TimeCreated"
                            Values = Values & ",@TimeCreated"
                        End If

                        If term.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(term.TimeModified))
                            Field = Field & ",TimeModified"
                            Values = Values & ",@TimeModified"
                        End If

                        If term.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", term.EditSequence)
                            Field = Field & ",EditSequence"
                            Values = Values & ",@EditSequence"
                        End If

                        If term.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(term.TxnNumber))
                            Field = Field & ",TxnNumber"
                            Values = Values & ",@TxnNumber"
                        End If

                        If term.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", term.ItemInvAssemblyRef_ListID)
                            Field = Field & ",ItemInvAssemblyRef_ListID"
                            Values = Values & ",@ItemInvAssemblyRef_ListID"
                        End If

                        If term.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", term.ItemInvAssemblyRef_FullName)
                            Field = Field & ",ItemInvAssemblyRef_FullName"
                            Values = Values & ",@ItemInvAssemblyRef_FullName"
                        End If

                        If term.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", term.InvSiteRef_ListID)
                            Field = Field & ",InvSiteRef_ListID"
                            Values = Values & ",@InvSiteRef_ListID"
                        End If

                        If term.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", term.InvSiteRef_FullName)
                            Field = Field & ",InvSiteRef_FullName"
                            Values = Values & ",@InvSiteRef_FullName"
                        End If

                        If term.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", term.InvSiteLocRef_ListID)
                            Field = Field & ",InvSiteLocRef_ListID"
                            Values = Values & ",@InvSiteLocRef_ListID"
                        End If

                        If term.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", term.InvSiteLocRef_FullName)
                            Field = Field & ",InvSiteLocRef_FullName"
                            Values = Values & ",@InvSiteLocRef_FullName"
                        End If

                        If term.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", term.SerialNumber)
                            Field = Field & ",SerialNumber"
                            Values = Values & ",@SerialNumber"
                        End If

                        If term.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", term.LotNumber)
                            Field = Field & ",LotNumber"
                            Values = Values & ",@LotNumber"
                        End If

                        If term.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(term.TxnDate))
                            Field = Field & ",TxnDate"
                            Values = Values & ",@TxnDate"
                        End If

                        If term.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", term.RefNumber)
                            Field = Field & ",RefNumber"
                            Values = Values & ",@RefNumber"
                        End If

                        If term.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", term.Memo)
                            Field = Field & ",Memo"
                            Values = Values & ",@Memo"
                        End If

                        If term.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(term.IsPending))
                            Field = Field & ",IsPending"
                            Values = Values & ",@IsPending"
                        End If

                        If term.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(term.QuantityToBuild))
                            Field = Field & ",QuantityToBuild"
                            Values = Values & ",@QuantityToBuild"
                        End If

                        If term.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(term.QuantityCanBuild))
                            Field = Field & ",QuantityCanBuild"
                            Values = Values & ",@QuantityCanBuild"
                        End If

                        If term.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(term.QuantityOnHand))
                            Field = Field & ",QuantityOnHand"
                            Values = Values & ",@QuantityOnHand"
                        End If

                        If term.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(term.QuantityOnSalesOrder))
                            Field = Field & ",QuantityOnSalesOrder"
                            Values = Values & ",@QuantityOnSalesOrder"
                        End If

                        If term.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", term.ExternalGUID)
                            Field = Field & ",ExternalGUID"
                            Values = Values & ",@ExternalGUID"
                        End If

                        If term.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", term.UserData)
                            Field = Field & ",UserData"
                            Values = Values & ",@UserData"
                        End If

                        ' Example: with only TxnID and TxnDate set, the text becomes "INSERT INTO
                        ' buildassembly ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                        Update = Update & Field & " ) VALUES ( " & Values & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Update

                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' As with updates, the added-row count rises only after the insert succeeds.
                    gRowsAdded += 1

                End If

                ' Progress is reported as rows written so far, added plus updated, against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Example: two records with 3 and 2 component lines give ChildAdded = 5. A record
                ' whose insert or update threw never reaches this line, so its lines are not
                ' counted.
                ChildAdded = ChildAdded + term.componentItemLineRetList.Count

            Catch ex As Exception
                ' The log entry carries the TxnID, the SQL text built so far and the exception
                ' message. NewError then records the failure against TableNameQB, and the loop
                ' goes on to the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & term.TxnID & ". " & Update & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, term.TxnID)
            End Try

        Next term

        ' The child pass walks the whole parent list again, including parents whose own write
        ' failed in the first pass.
        If gSupportSubTablesPopulate Then

            For Each term As BuildAssembly In _buildAssemblyList

                ' Parents with no component lines are skipped without a cancel check or delete.
                ' The cancel flag is checked only once per parent that has lines.
                If term.componentItemLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' All existing child rows for this TxnID are deleted before the current lines
                    ' are inserted. A rerun therefore replaces the parent's lines rather than
                    ' adding duplicates.
                    DeleteChildRecordFromDB("componentitemlineret", term.TxnID)
                    ' ChildTableEvent is raised with the child table name before its rows are sent
                    ' and with an empty string when they are done.
                    RaiseEvent ChildTableEvent("ComponentItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: " & "ComponentItemLineRet")
                    ' Count restarts for each parent, while ChildAdded is the total over all
                    ' parents. With 3 and 2 lines, the second parent's lines report 1 of 5 and 2
                    ' of 5.
                    Dim Count As Long = 0

                    For Each child As ComponentItemLineRet In term.componentItemLineRetList

                        Try

                            Count = Count + 1
                            ' CInt throws OverflowException above Int32.MaxValue. That exception
                            ' is raised inside the Try, so it is logged like any other failure for
                            ' the line.
                            RaiseEvent ChildRecordEvent(CInt(Count), CInt(ChildAdded))

                            Field = ""
                            Values = ""
                            ' Child rows are always inserted, never updated, because the delete
                            ' above has already cleared this parent's old lines.
                            Update = "INSERT INTO componentitemlineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' ItemRef_ListID is the first child column and has no leading
                                ' comma, in the same way as TxnID in the parent insert.
                                If child.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", child.ItemRef_ListID)
                                    Field = Field & "ItemRef_ListID"
                                    Values = Values & "@ItemRef_ListID"
                                End If

                                If child.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", child.ItemRef_FullName)
                                    Field = Field & ",ItemRef_FullName"
                                    Values = Values & ",@ItemRef_FullName"
                                End If

                                If child.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", child.InvSiteRef_ListID)
                                    Field = Field & ",InvSiteRef_ListID"
                                    Values = Values & ",@InvSiteRef_ListID"
                                End If

                                If child.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", child.InvSiteRef_FullName)
                                    Field = Field & ",InvSiteRef_FullName"
                                    Values = Values & ",@InvSiteRef_FullName"
                                End If

                                If child.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", child.InvSiteLocRef_ListID)
                                    Field = Field & ",InvSiteLocRef_ListID"
                                    Values = Values & ",@InvSiteLocRef_ListID"
                                End If

                                If child.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", child.InvSiteLocRef_FullName)
                                    Field = Field & ",InvSiteLocRef_FullName"
                                    Values = Values & ",@InvSiteLocRef_FullName"
                                End If

                                ' The Desc property is written to the column named Description,
                                ' under the parameter @Description.
                                If child.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", child.Desc)
                                    Field = Field & ",Description"
                                    Values = Values & ",@Description"
                                End If

                                If child.QuantityOnHand <> "" Then
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(child.QuantityOnHand))
                                    Field = Field & ",QuantityOnHand"
                                    Values = Values & ",@QuantityOnHand"
                                End If

                                If child.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(child.QuantityNeeded))
                                    Field = Field & ",QuantityNeeded"
                                    Values = Values & ",@QuantityNeeded"
                                End If

                                If child.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", child.SerialNumber)
                                    Field = Field & ",SerialNumber"
                                    Values = Values & ",@SerialNumber"
                                End If

                                If child.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", child.LotNumber)
                                    Field = Field & ",LotNumber"
                                    Values = Values & ",@LotNumber"
                                End If

                                ' PARENT_IDKEY is taken from the child object as it stands. This
                                ' method does not set it from the parent's TxnID.
                                If child.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", child.PARENT_IDKEY)
                                    Field = Field & ",PARENT_IDKEY"
                                    Values = Values & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 marks "no sequence number", and the column is
                                ' then left out. Any other value is bound as its string form, so
                                ' SeqNum 0 is sent as "0".
                                If child.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", child.SeqNum.ToString)
                                    Field = Field & ",SeqNum"
                                    Values = Values & ",@SeqNum"
                                End If

                                Update = Update & Field & " ) VALUES ( " & Values & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = Update

                            End With
                            ' Child inserts do not change gRowsAdded or gRowsUpdated, so the
                            ' parent progress figures cover buildassembly rows only.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            ' A failed child line is logged with its parent's TxnID and the insert
                            ' text, and is recorded under the ComponentItemLineRet table name. The
                            ' remaining lines of the same parent are still sent.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & term.TxnID & ". " & Update & " " & ex.Message, gMyName, False)
                            NewError("ComponentItemLineRet", "Populating MySQL server db", ex.Message, term.TxnID)
                        End Try

                    Next child

                    ' The empty name signals that this parent's child rows are finished. The next
                    ' parent with lines raises the table name again.
                    RaiseEvent ChildTableEvent("")

                End If

            Next term

        End If

    End Sub

End Class
