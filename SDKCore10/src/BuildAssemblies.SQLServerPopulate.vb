' Writes a list of BuildAssembly records, and the component lines they hold, into the SQL Server
' tables buildassembly and componentitemlineret through the shared connection oConnSQL and the
' shared command field commandSQL. For each parent record, a COUNT on TxnID decides between an
' UPDATE and an INSERT, and both statements are built column by column from the record's non-empty
' fields with parameter values. Once every parent has been handled, and only when
' gSupportSubTablesPopulate is set, each parent's component lines replace its stored child rows:
' the old rows are deleted by TxnID and each line is inserted. Status, progress, cancel and
' child-table events are raised along the way. A failure is logged per record, so one bad row does
' not stop the rest.
Imports Enumerations
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BuildAssemblies

    ''' <summary>
    ''' Processes parents in two passes over the same list. The first pass upserts every
    ''' buildassembly row and adds up how many component lines there are. The second pass rewrites
    ''' the child rows. A cancel seen in either pass leaves the method at once and skips everything
    ''' after it, including the child pass.
    ''' </summary>
    Private Sub SQLServerPopulate(_buildAssemblyList As List(Of BuildAssembly))

        Dim sqlUpdt As String
        ' Holds the boxed result of the COUNT query, which is later compared with 0 to choose
        ' update or insert. It starts at 0, so an insert is chosen when no query has run yet.
        Dim _lsSeqNo As Object
        Dim sqlInsert As String
        Dim sqlQuery As String
        Dim sqlValues As String

        sqlQuery = ""
        sqlUpdt = ""
        sqlInsert = ""
        sqlValues = ""
        _lsSeqNo = 0

        ' Running total of component lines over parents whose upsert finished without an
        ' exception. It is later passed as the total in ChildRecordEvent.
        Dim count As Long = 0

        For Each dr As BuildAssembly In _buildAssemblyList

            Try

                ' Raised once per parent record, before the cancel check, so the status text is
                ' refreshed even on the record where the run stops.
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")

                ' gCancel is polled once per record, so a cancel takes effect between rows and
                ' never in the middle of a statement.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence query runs only when one of these three flags holds. When none
                ' holds, no query is issued and _lsSeqNo keeps its earlier value, which is 0 on
                ' the first record, so the record goes down the insert branch.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    sqlQuery = "SELECT COUNT(*) FROM " & "buildassembly" & " WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(sqlQuery, oConnSQL)
                    ' The If operator substitutes "" when TxnID is Nothing, so the parameter
                    ' always has a value to send.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))

                    ' ExecuteScalar returns the COUNT(*) value, for example 1 for an existing
                    ' TxnID. Because _lsSeqNo is an Object, the > 0 test below is resolved at run
                    ' time against that boxed integer.
                    _lsSeqNo = commandSQL.ExecuteScalar
                End If

                ' A count of one or more means a row with this TxnID already exists, so it is
                ' updated; otherwise a new row is inserted.
                If _lsSeqNo > 0 Then
                    'update
                    sqlUpdt = "UPDATE " & "buildassembly" & " Set "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is appended without a leading comma, while every later
                        ' column starts with one. If TimeCreated is empty and TimeModified is set,
                        ' the text becomes "UPDATE buildassembly Set ,TimeModified=@TimeModified",
                        ' and the Replace after the last column turns it into "Set
                        ' TimeModified=@TimeModified".
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. The Catch below
                            ' logs the failure and moves on to the next record, so nothing is
                            ' written for this one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlUpdt += "TimeCreated=@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlUpdt += ",TimeModified=@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlUpdt += ",EditSequence=@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text or on values outside the
                            ' Int32 range, and that is handled by the same per-record Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sqlUpdt += ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference, serial, lot, RefNumber and Memo columns are always part of
                        ' the SET list. An empty value is sent as DBNull, so a cleared field also
                        ' clears the stored value. The date, number, flag, GUID and UserData
                        ' columns are set only when non-empty, so an empty value leaves those
                        ' stored values unchanged.
                        If dr.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", dr.ItemInvAssemblyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", Convert.DBNull)
                        End If
                        sqlUpdt += ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        If dr.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", dr.ItemInvAssemblyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", Convert.DBNull)
                        End If
                        sqlUpdt += ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"

                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        sqlUpdt += ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        sqlUpdt += ",InvSiteRef_FullName=@InvSiteRef_FullName"

                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        sqlUpdt += ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        sqlUpdt += ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"

                        If dr.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", dr.SerialNumber)
                        Else
                            .Parameters.AddWithValue("@SerialNumber", Convert.DBNull)
                        End If
                        sqlUpdt += ",SerialNumber=@SerialNumber"
                        If dr.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", dr.LotNumber)
                        Else
                            .Parameters.AddWithValue("@LotNumber", Convert.DBNull)
                        End If
                        sqlUpdt += ",LotNumber=@LotNumber"
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlUpdt += ",TxnDate=@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlUpdt += ",RefNumber=@RefNumber"
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sqlUpdt += ",Memo=@Memo"

                        If dr.IsPending <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case and
                            ' throws on other text.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dr.IsPending))
                            sqlUpdt += ",IsPending=@IsPending"
                        End If

                        If dr.QuantityToBuild <> "" Then
                            ' Quantities are converted with Convert.ToDecimal, which uses the
                            ' current culture's number format. The same text can therefore parse
                            ' differently, or fail, under another locale.
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(dr.QuantityToBuild))
                            sqlUpdt += ",QuantityToBuild=@QuantityToBuild"
                        End If

                        If dr.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(dr.QuantityCanBuild))
                            sqlUpdt += ",QuantityCanBuild=@QuantityCanBuild"
                        End If

                        If dr.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(dr.QuantityOnHand))
                            sqlUpdt += ",QuantityOnHand=@QuantityOnHand"
                        End If

                        If dr.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(dr.QuantityOnSalesOrder))
                            sqlUpdt += ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If

                        ' ExternalGUID is passed through as text, so the column receives the
                        ' string exactly as it is held on the record.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlUpdt += ",ExternalGUID=@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlUpdt += ",UserData=@UserData"
                        End If

                        ' This Replace must run after all SET columns are appended and before the
                        ' WHERE clause is added. It only strips the comma that follows " Set "
                        ' directly, which happens when TimeCreated was empty.
                        sqlUpdt = sqlUpdt.Replace(" Set ,", " Set ")
                        ' The WHERE clause ties the update to the row found by the COUNT query,
                        ' using the same TxnID.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlUpdt += " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is assigned on the fresh command, because the
                        ' parameterless SqlCommand constructor leaves it unset. The open
                        ' connection is shared with the other statements in this method.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdt
                    End With
                    commandSQL.ExecuteNonQuery()
                    ' Global counters are used, so the running totals carry across every table
                    ' populated in the same run. Their sum is what RecordEvent reports.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    'insert
                    sqlInsert = ""
                    sqlValues = ""
                    ' The INSERT is built in two parallel strings, the column list and the VALUES
                    ' list. Each field adds its column and its matching parameter together, so the
                    ' two lists stay in the same order and have the same length.
                    sqlUpdt = "INSERT INTO " & "buildassembly" & " ( "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma, so it opens both
                        ' lists; every later column is comma-prefixed.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlInsert += "TxnID"
                            sqlValues += "@TxnID"
                        End If

                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlInsert += ",TimeCreated"
                            sqlValues += ",@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlInsert += ",TimeModified"
                            sqlValues += ",@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlInsert += ",EditSequence"
                            sqlValues += ",@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sqlInsert += ",TxnNumber"
                            sqlValues += ",@TxnNumber"
                        End If

                        ' Unlike the update branch, the insert leaves an empty reference field out
                        ' entirely, so that column gets whatever the table gives a column that is
                        ' not listed.
                        If dr.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", dr.ItemInvAssemblyRef_ListID)
                            sqlInsert += ",ItemInvAssemblyRef_ListID"
                            sqlValues += ",@ItemInvAssemblyRef_ListID"
                        End If

                        If dr.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", dr.ItemInvAssemblyRef_FullName)
                            sqlInsert += ",ItemInvAssemblyRef_FullName"
                            sqlValues += ",@ItemInvAssemblyRef_FullName"
                        End If

                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                            sqlInsert += ",InvSiteRef_ListID"
                            sqlValues += ",@InvSiteRef_ListID"
                        End If

                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                            sqlInsert += ",InvSiteRef_FullName"
                            sqlValues += ",@InvSiteRef_FullName"
                        End If

                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                            sqlInsert += ",InvSiteLocRef_ListID"
                            sqlValues += ",@InvSiteLocRef_ListID"
                        End If

                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                            sqlInsert += ",InvSiteLocRef_FullName"
                            sqlValues += ",@InvSiteLocRef_FullName"
                        End If

                        If dr.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", dr.SerialNumber)
                            sqlInsert += ",SerialNumber"
                            sqlValues += ",@SerialNumber"
                        End If

                        If dr.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", dr.LotNumber)
                            sqlInsert += ",LotNumber"
                            sqlValues += ",@LotNumber"
                        End If

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlInsert += ",TxnDate"
                            sqlValues += ",@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sqlInsert += ",RefNumber"
                            sqlValues += ",@RefNumber"
                        End If

                        If dr.Memo <> "" Then
                            ' The parameter name only has to match its entry in the VALUES list,
                            ' not the column name. The column itself is written in square
                            ' brackets, which is SQL Server's quoting for identifiers.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            sqlInsert += ",[Memo]"
                            sqlValues += ",@FooMemo"
                        End If

                        If dr.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dr.IsPending))
                            sqlInsert += ",IsPending"
                            sqlValues += ",@IsPending"
                        End If

                        If dr.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(dr.QuantityToBuild))
                            sqlInsert += ",QuantityToBuild"
                            sqlValues += ",@QuantityToBuild"
                        End If

                        If dr.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(dr.QuantityCanBuild))
                            sqlInsert += ",QuantityCanBuild"
                            sqlValues += ",@QuantityCanBuild"
                        End If

                        If dr.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(dr.QuantityOnHand))
                            sqlInsert += ",QuantityOnHand"
                            sqlValues += ",@QuantityOnHand"
                        End If

                        If dr.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(dr.QuantityOnSalesOrder))
                            sqlInsert += ",QuantityOnSalesOrder"
                            sqlValues += ",@QuantityOnSalesOrder"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlInsert += ",ExternalGUID"
                            sqlValues += ",@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlInsert += ",UserData"
                            sqlValues += ",@UserData"
                        End If
                        ' Example: a record with only TxnID and RefNumber gives "INSERT INTO
                        ' buildassembly ( TxnID,RefNumber ) VALUES ( @TxnID,@RefNumber )".
                        sqlUpdt = sqlUpdt & sqlInsert & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlUpdt
                    End With
                    commandSQL.ExecuteNonQuery()
                    GlobalVariable.gRowsAdded += 1

                End If

                ' Progress is reported as rows added plus rows updated against gtotalRecord.
                ' Because the event is raised inside the Try, a record that threw does not advance
                ' the count.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' This line is reached only when the upsert did not throw, so lines of failed
                ' parents are left out of the child total.
                count = count + dr.componentItemLineRetList.Count

            Catch ex As Exception
                ' The log entry includes the SQL text held in sqlUpdt, the exception message and
                ' the TxnID. NewError then records the failure under TableNameQB, and the loop
                ' continues with the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & dr.TxnID & ". " & sqlUpdt & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, dr.TxnID)
            End Try
        Next

        ' Child rows are written only after every parent row has been attempted, and only when
        ' this setting is on. Parents whose own upsert failed are still visited here.
        If gSupportSubTablesPopulate Then
            For Each dr As BuildAssembly In _buildAssemblyList

                ' Parents with no component lines are skipped entirely, so their existing child
                ' rows are neither deleted nor replaced.
                If dr.componentItemLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Existing child rows for this TxnID are deleted before the lines are
                    ' inserted, so children are replaced as a set and not merged. Inserting
                    ' without this delete would leave duplicates of rows already stored.
                    DeleteChildRecordFromDB("componentitemlineret", dr.TxnID)
                    ' Announces which child table is being written; the matching call with an
                    ' empty string after the lines closes it.
                    RaiseEvent ChildTableEvent("ComponentItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    ' The line counter restarts for each parent, while count covers all parents.
                    ' With two parents of 3 and 2 lines, the events run 1..3 of 5 and then 1..2 of
                    ' 5.
                    Dim i As Long = 0
                    For Each taxm As ComponentItemLineRet In dr.componentItemLineRetList
                        ' Each component line has its own Try, so one failed insert is logged and
                        ' the remaining lines of the same parent are still written.
                        Try
                            i = i + 1
                            RaiseEvent ChildRecordEvent(CInt(i), CInt(count))

                            ' Both lists are reset for every line, because the same variables are
                            ' reused across lines and parents.
                            sqlInsert = ""
                            sqlValues = ""
                            sqlUpdt = "INSERT INTO " & "componentitemlineret" & " ( "

                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' ItemRef_ListID opens the column and VALUES lists without a
                                ' comma, in the same way TxnID does for the parent insert.
                                If taxm.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", taxm.ItemRef_ListID)
                                    sqlInsert += "ItemRef_ListID"
                                    sqlValues += "@ItemRef_ListID"
                                End If

                                If taxm.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", taxm.ItemRef_FullName)
                                    sqlInsert += ",ItemRef_FullName"
                                    sqlValues += ",@ItemRef_FullName"
                                End If

                                If taxm.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", taxm.InvSiteRef_ListID)
                                    sqlInsert += ",InvSiteRef_ListID"
                                    sqlValues += ",@InvSiteRef_ListID"
                                End If

                                If taxm.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", taxm.InvSiteRef_FullName)
                                    sqlInsert += ",InvSiteRef_FullName"
                                    sqlValues += ",@InvSiteRef_FullName"
                                End If

                                If taxm.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", taxm.InvSiteLocRef_ListID)
                                    sqlInsert += ",InvSiteLocRef_ListID"
                                    sqlValues += ",@InvSiteLocRef_ListID"
                                End If

                                If taxm.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", taxm.InvSiteLocRef_FullName)
                                    sqlInsert += ",InvSiteLocRef_FullName"
                                    sqlValues += ",@InvSiteLocRef_FullName"
                                End If

                                If taxm.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column is bracket-quoted.
                                    ' The parameter has a different name, which only needs to
                                    ' match the VALUES list.
                                    .Parameters.AddWithValue("@FooDesc", taxm.Desc)
                                    sqlInsert += ",[Desc]"
                                    sqlValues += ",@FooDesc"
                                End If

                                If taxm.QuantityOnHand <> "" Then
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(taxm.QuantityOnHand))
                                    sqlInsert += ",QuantityOnHand"
                                    sqlValues += ",@QuantityOnHand"
                                End If

                                If taxm.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(taxm.QuantityNeeded))
                                    sqlInsert += ",QuantityNeeded"
                                    sqlValues += ",@QuantityNeeded"
                                End If

                                If taxm.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", taxm.SerialNumber)
                                    sqlInsert += ",SerialNumber"
                                    sqlValues += ",@SerialNumber"
                                End If

                                If taxm.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", taxm.LotNumber)
                                    sqlInsert += ",LotNumber"
                                    sqlValues += ",@LotNumber"
                                End If

                                ' PARENT_IDKEY is taken from the line object as given; this loop
                                ' does not fill it from the parent's TxnID.
                                If taxm.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", taxm.PARENT_IDKEY)
                                    sqlInsert += ",PARENT_IDKEY"
                                    sqlValues += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Any other value is sent as its string form, for
                                ' example "2".
                                If taxm.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", taxm.SeqNum.ToString)
                                    sqlInsert += ",SeqNum"
                                    sqlValues += ",@SeqNum"
                                End If

                                sqlUpdt = sqlUpdt & sqlInsert & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlUpdt
                            End With
                            ' Each line is inserted as its own statement on the shared connection.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Child failures are logged with the parent's TxnID and recorded under
                            ' the child table name, so they can be traced back to the owning build
                            ' assembly.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & dr.TxnID & ". " & sqlUpdt & " " & ex.Message, gMyName, False)
                            NewError("ComponentItemLineRet", "Populating Sql server db", ex.Message, dr.TxnID)
                        End Try
                    Next
                    ' An empty name is raised after the last line of each parent to signal that
                    ' child-table output is finished.
                    RaiseEvent ChildTableEvent("")
                End If

            Next
        End If

    End Sub

End Class
