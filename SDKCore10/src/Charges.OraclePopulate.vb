' Writes a list of charge records into an Oracle database, updating a charge row when its TxnID is
' already present and inserting one otherwise, then optionally replacing each charge's
' linked-transaction rows in linkedtxnret. Each statement is built as text from only the fields
' that hold a non-empty string, and each value travels as a positional Oracle parameter added in
' the same order as its placeholder. State is shared with the rest of the class through the
' connection oConnOracle, the reusable commandOracle, the running counters gRowsAdded and
' gRowsUpdated, the cancel flag gCancel and the log. Progress, cancellation and errors are
' reported through raised events and NewError rather than thrown to the caller. Option Strict Off
' lets the Object returned by the count query be compared directly with a number.
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient

Partial Public Class Charges

#Region "Database Update/Populate"
    ''' <summary>
    ''' Runs two passes over _chargeList: the first upserts every parent charge, each inside its own
    ''' Try so one bad row is logged and skipped without stopping the rest; the second, only when
    ''' sub-table population is on, rebuilds the linked-transaction rows. The whole parent pass
    ''' finishes before any child row is written, so a cancel seen during the parent pass leaves no
    ''' child rows touched. An empty list raises no events and runs no statements.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _chargeList As List(Of Charge))
        ' Str holds only the text of the existence query; strCommand holds the statement being
        ' built and is also written to the log when a row fails.
        Dim Str As String = ""
        Dim strCommand As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        ' exists holds the count read by the most recent existence query. It is declared outside
        ' the loop, so a row whose query is skipped is judged by the last count read, or by the
        ' starting 0 if none has run yet.
        Dim exists As Object = 0

        ' Sum of linkedTxnList counts over parent rows, used later as the total in
        ' ChildRecordEvent. It grows only after a parent's write has succeeded, because the
        ' addition comes after the insert or update inside the Try.
        Dim ChildCount As Long = 0
        ' Each row is handled alone: any exception from conversion, the count query or the write
        ' lands in the Catch below and the loop moves on to the next row.
        For Each row In _chargeList
            Try

                ' Raised once per row, before the cancel check, so the status text is shown even
                ' for the row at which a cancel takes effect.
                RaiseEvent StatusEvent("Sending to database: Charge")

                ' Cancellation is checked before each row's database work; Exit Sub leaves at
                ' once, so rows already written stay written and the linked-transaction pass never
                ' runs.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Ensure that table has records before checking.
                'Tables that do not support user data are also ignored.
                'Tables in append mode are ignored.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'Check the item id against the database
                    Str = "SELECT COUNT(*) FROM charge WHERE TxnID = :TxnID"
                    ' The TxnID is bound as a parameter rather than pasted into the text, so
                    ' quotes or other characters in the ID cannot change the query.
                    commandOracle = New OracleCommand(Str, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", row.TxnID))
                    ' COUNT(*) always yields one value; any count above zero sends the row to the
                    ' UPDATE branch, and zero sends it to the INSERT branch.
                    exists = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                ' Compares an Object with an Integer, which works here through late binding under
                ' Option Strict Off.
                If exists > 0 Then
                    'update exists
                    strCommand = "UPDATE charge Set "

                    ' A fresh command per statement; its connection and text are set only after
                    ' every parameter has been added, at the end of the With block.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TimeCreated opens the SET list with no comma, and every later column
                        ' adds its own leading comma. With only TimeCreated and Amount set, the
                        ' text becomes "UPDATE charge Set
                        ' TimeCreated=:TimeCreated,Amount=:Amount WHERE TxnID=:TxnID".
                        If row.TimeCreated <> "" Then
                            ' Date, time and numeric fields are parsed from text with Convert
                            ' using the current culture; text that will not parse throws, so the
                            ' Catch logs the row and neither counter is incremented for it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(row.TimeCreated)))
                            strCommand = strCommand & "TimeCreated=:TimeCreated"
                        End If
                        ' Every field after TimeCreated is written with a leading comma, which
                        ' yields a stray comma after "Set " whenever TimeCreated is empty; the
                        ' Replace after the last field removes it.
                        If row.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(row.TimeModified)))
                            strCommand = strCommand & ",TimeModified=:TimeModified"
                        End If
                        If row.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", row.EditSequence))
                            strCommand = strCommand & ",EditSequence=:EditSequence"
                        End If
                        If row.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", row.TxnNumber))
                            strCommand = strCommand & ",TxnNumber=:TxnNumber"
                        End If
                        If row.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", row.CustomerRef_ListID))
                            strCommand = strCommand & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If row.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", row.CustomerRef_FullName))
                            strCommand = strCommand & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If row.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(row.TxnDate)))
                            strCommand = strCommand & ",TxnDate=:TxnDate"
                        End If
                        If row.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", row.RefNumber))
                            strCommand = strCommand & ",RefNumber=:RefNumber"
                        End If
                        If row.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", row.ItemRef_ListID))
                            strCommand = strCommand & ",ItemRef_ListID=:ItemRef_ListID"
                        End If
                        If row.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", row.ItemRef_FullName))
                            strCommand = strCommand & ",ItemRef_FullName=:ItemRef_FullName"
                        End If
                        If row.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", row.InvSiteRef_ListID))
                            strCommand = strCommand & ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If
                        If row.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", row.InvSiteRef_FullName))
                            strCommand = strCommand & ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If
                        If row.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", row.InvSiteLocRef_ListID))
                            strCommand = strCommand & ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If
                        If row.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", row.InvSiteLocRef_FullName))
                            strCommand = strCommand & ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If
                        If row.Quantity <> "" Then
                            ' Quantity, Rate, Amount and BalanceRemaining are sent as Decimal
                            ' parameters, while ListID, FullName and other text fields go through
                            ' unchanged as strings.
                            .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(row.Quantity)))
                            strCommand = strCommand & ",Quantity=:Quantity"
                        End If
                        If row.UnitOfMeasure <> "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasure", row.UnitOfMeasure))
                            strCommand = strCommand & ",UnitOfMeasure=:UnitOfMeasure"
                        End If
                        If row.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", row.OverrideUOMSetRef_ListID))
                            strCommand = strCommand & ",OverrideUOMSetRef_ListID=:OverrideUOMSetRef_ListID"
                        End If
                        If row.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", row.OverrideUOMSetRef_FullName))
                            strCommand = strCommand & ",OverrideUOMSetRef_FullName=:OverrideUOMSetRef_FullName"
                        End If
                        If row.Rate <> "" Then
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(row.Rate)))
                            strCommand = strCommand & ",Rate=:Rate"
                        End If
                        If row.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(row.Amount)))
                            strCommand = strCommand & ",Amount=:Amount"
                        End If
                        If row.BalanceRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(row.BalanceRemaining)))
                            strCommand = strCommand & ",BalanceRemaining=:BalanceRemaining"
                        End If
                        ' The property Desc is stored in the column named Description, and the
                        ' parameter carries the column's name, not the property's.
                        If row.Desc <> "" Then
                            .Parameters.Add(New OracleParameter("Description", row.Desc))
                            strCommand = strCommand & ",Description=:Description"
                        End If
                        If row.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", row.ARAccountRef_ListID))
                            strCommand = strCommand & ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If
                        If row.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", row.ARAccountRef_FullName))
                            strCommand = strCommand & ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If
                        If row.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", row.ClassRef_ListID))
                            strCommand = strCommand & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If row.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", row.ClassRef_FullName))
                            strCommand = strCommand & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If row.BilledDate <> "" Then
                            .Parameters.Add(New OracleParameter("BilledDate", Convert.ToDateTime(row.BilledDate)))
                            strCommand = strCommand & ",BilledDate=:BilledDate"
                        End If
                        If row.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(row.DueDate)))
                            strCommand = strCommand & ",DueDate=:DueDate"
                        End If
                        If row.IsPaid <> "" Then
                            ' IsPaid is passed as the raw string from the row, with no conversion
                            ' to a boolean or numeric type.
                            .Parameters.Add(New OracleParameter("IsPaid", row.IsPaid))
                            strCommand = strCommand & ",IsPaid=:IsPaid"
                        End If
                        If row.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", row.ExternalGUID))
                            strCommand = strCommand & ",ExternalGUID=:ExternalGUID"
                        End If

                        ' UserData is sent whenever the row carries a value; the existence check
                        ' above, not this block, is where gSupportUserDataField plays a part.
                        If row.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", row.UserData))
                            strCommand = strCommand & ",UserData=:UserData"
                        End If
                        ' Turns "UPDATE charge Set ,TimeModified=:TimeModified" into "UPDATE
                        ' charge Set TimeModified=:TimeModified" when TimeCreated was empty; the
                        ' match needs exactly one space between "Set" and the comma, as the first
                        ' concatenation produces.
                        strCommand = strCommand.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        ' TxnID is added last because OracleCommand binds by position unless
                        ' BindByName is set, so parameter order must follow placeholder order.
                        ' With TimeCreated and Amount set, the text is
                        ' "...TimeCreated=:TimeCreated,Amount=:Amount WHERE TxnID=:TxnID" and the
                        ' parameters go in as TimeCreated, Amount, TxnID, matching one to one.
                        If row.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", row.TxnID))
                            strCommand = strCommand & " WHERE TxnID=:TxnID"
                        End If

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strCommand
                    End With
                    ' ExecuteNonQuery runs on oConnOracle as it stands; the connection is neither
                    ' opened nor closed in this method.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counted as updated once the statement runs, whatever number of rows the
                    ' database reports as affected.
                    gRowsUpdated += 1
                Else
                    ' Cleared per row because both lists are built by appending, and leftover text
                    ' from the previous insert would otherwise be carried into this one.
                    strColumns = ""
                    strValues = ""
                    strCommand = "INSERT INTO charge ( "

                    ' Insert branch: the column list and the placeholder list grow in step, and
                    ' the parameters are added in that same order, so a column, its placeholder
                    ' and its value always share a position.
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID comes first and has no leading comma; every later field adds its
                        ' own comma, so with TxnID, Rate and Amount set the result is "INSERT INTO
                        ' charge ( TxnID,Rate,Amount ) VALUES ( :TxnID,:Rate,:Amount )".
                        If row.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", row.TxnID))
                            strColumns = strColumns & "TxnID"
                            strValues = strValues & ":TxnID"
                        End If
                        ' The date fields below go through the same Convert.ToDateTime parse as in
                        ' the update branch, so the same text fails in both branches.
                        If row.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(row.TimeCreated)))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If
                        If row.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(row.TimeModified)))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If
                        If row.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", row.EditSequence))
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If
                        If row.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", row.TxnNumber))
                            strColumns = strColumns & ",TxnNumber"
                            strValues = strValues & ",:TxnNumber"
                        End If
                        If row.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", row.CustomerRef_ListID))
                            strColumns = strColumns & ",CustomerRef_ListID"
                            strValues = strValues & ",:CustomerRef_ListID"
                        End If
                        If row.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", row.CustomerRef_FullName))
                            strColumns = strColumns & ",CustomerRef_FullName"
                            strValues = strValues & ",:CustomerRef_FullName"
                        End If
                        If row.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(row.TxnDate)))
                            strColumns = strColumns & ",TxnDate"
                            strValues = strValues & ",:TxnDate"
                        End If
                        If row.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", row.RefNumber))
                            strColumns = strColumns & ",RefNumber"
                            strValues = strValues & ",:RefNumber"
                        End If
                        If row.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", row.ItemRef_ListID))
                            strColumns = strColumns & ",ItemRef_ListID"
                            strValues = strValues & ",:ItemRef_ListID"
                        End If
                        If row.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", row.ItemRef_FullName))
                            strColumns = strColumns & ",ItemRef_FullName"
                            strValues = strValues & ",:ItemRef_FullName"
                        End If
                        If row.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", row.InvSiteRef_ListID))
                            strColumns = strColumns & ",InvSiteRef_ListID"
                            strValues = strValues & ",:InvSiteRef_ListID"
                        End If
                        If row.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", row.InvSiteRef_FullName))
                            strColumns = strColumns & ",InvSiteRef_FullName"
                            strValues = strValues & ",:InvSiteRef_FullName"
                        End If
                        If row.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", row.InvSiteLocRef_ListID))
                            strColumns = strColumns & ",InvSiteLocRef_ListID"
                            strValues = strValues & ",:InvSiteLocRef_ListID"
                        End If
                        If row.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", row.InvSiteLocRef_FullName))
                            strColumns = strColumns & ",InvSiteLocRef_FullName"
                            strValues = strValues & ",:InvSiteLocRef_FullName"
                        End If
                        If row.Quantity <> "" Then
                            .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(row.Quantity)))
                            strColumns = strColumns & ",Quantity"
                            strValues = strValues & ",:Quantity"
                        End If
                        If row.UnitOfMeasure <> "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasure", row.UnitOfMeasure))
                            strColumns = strColumns & ",UnitOfMeasure"
                            strValues = strValues & ",:UnitOfMeasure"
                        End If
                        If row.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", row.OverrideUOMSetRef_ListID))
                            strColumns = strColumns & ",OverrideUOMSetRef_ListID"
                            strValues = strValues & ",:OverrideUOMSetRef_ListID"
                        End If
                        If row.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", row.OverrideUOMSetRef_FullName))
                            strColumns = strColumns & ",OverrideUOMSetRef_FullName"
                            strValues = strValues & ",:OverrideUOMSetRef_FullName"
                        End If
                        If row.Rate <> "" Then
                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(row.Rate)))
                            strColumns = strColumns & ",Rate"
                            strValues = strValues & ",:Rate"
                        End If
                        If row.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(row.Amount)))
                            strColumns = strColumns & ",Amount"
                            strValues = strValues & ",:Amount"
                        End If
                        If row.BalanceRemaining <> "" Then
                            .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(row.BalanceRemaining)))
                            strColumns = strColumns & ",BalanceRemaining"
                            strValues = strValues & ",:BalanceRemaining"
                        End If
                        ' Here Desc is tested with the string comparison "greater than empty"
                        ' rather than "not equal to empty" as in the other fields.
                        If row.Desc > "" Then
                            .Parameters.Add(New OracleParameter("Description", row.Desc))
                            strColumns = strColumns & ",Description"
                            strValues = strValues & ",:Description"
                        End If
                        If row.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_ListID", row.ARAccountRef_ListID))
                            strColumns = strColumns & ",ARAccountRef_ListID"
                            strValues = strValues & ",:ARAccountRef_ListID"
                        End If
                        If row.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ARAccountRef_FullName", row.ARAccountRef_FullName))
                            strColumns = strColumns & ",ARAccountRef_FullName"
                            strValues = strValues & ",:ARAccountRef_FullName"
                        End If
                        If row.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", row.ClassRef_ListID))
                            strColumns = strColumns & ",ClassRef_ListID"
                            strValues = strValues & ",:ClassRef_ListID"
                        End If
                        If row.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", row.ClassRef_FullName))
                            strColumns = strColumns & ",ClassRef_FullName"
                            strValues = strValues & ",:ClassRef_FullName"
                        End If
                        If row.BilledDate <> "" Then
                            .Parameters.Add(New OracleParameter("BilledDate", Convert.ToDateTime(row.BilledDate)))
                            strColumns = strColumns & ",BilledDate"
                            strValues = strValues & ",:BilledDate"
                        End If
                        If row.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(row.DueDate)))
                            strColumns = strColumns & ",DueDate"
                            strValues = strValues & ",:DueDate"
                        End If
                        If row.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", row.IsPaid))
                            strColumns = strColumns & ",IsPaid"
                            strValues = strValues & ",:IsPaid"
                        End If
                        If row.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", row.ExternalGUID))
                            strColumns = strColumns & ",ExternalGUID"
                            strValues = strValues & ",:ExternalGUID"
                        End If

                        If row.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", row.UserData))
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If

                        ' Joins the two lists into one statement, so the column count always
                        ' equals the placeholder count, and both equal the number of parameters
                        ' added above.
                        strCommand = strCommand & strColumns & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strCommand
                    End With
                    ' The row counts as added only once this call returns; an exception here skips
                    ' the increment and goes to the Catch.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1
                End If
                ' Progress is reported as the rows written so far, added plus updated, against
                ' gtotalRecord; rows that failed are not in the first figure.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Added only after the write succeeded, so a charge whose write failed adds
                ' nothing here, although the child pass below still visits it.
                ChildCount += row.linkedTxnList.Count

            Catch ex As Exception
                ' strCommand is whatever text was last built; when the failure came from executing
                ' the update or insert it is the failing statement, and the row's TxnID is logged
                ' with it.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & row.TxnID & ". " & strCommand & " " & ex.Message, gMyName, False)
                ' Records the failure under the table name with the TxnID, which lets the caller
                ' see which charges were skipped.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, row.TxnID)
                ' Disposes the command if the exception came before the normal Dispose;
                ' commandOracle is a shared member, so it may also still refer to the last command
                ' used.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try
        Next

        ' The child pass runs only when sub-table population is on; otherwise linkedTxnList is
        ' counted above but never written.
        If gSupportSubTablesPopulate = True Then
            For Each row In _chargeList
                ' Charges with no linked transactions are skipped entirely, so their existing
                ' linkedtxnret rows are not deleted.
                If row.linkedTxnList.Count > 0 Then
                    ' Cancel is checked once per parent that has links, not per child row, so a
                    ' charge's children are either all attempted or none are.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Deletes the charge's existing linked rows before reinserting, so the table
                    ' ends up holding exactly the current list and rerunning does not create
                    ' duplicates.
                    DeleteChildRecordFromDB("linkedtxnret", row.TxnID)

                    ' ChildTableEvent names the child table before its rows are sent; it is
                    ' cleared with an empty name once this charge's children are done.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' Restarts at zero for each charge, while ChildCount is the sum over all
                    ' charges, so the pair passed to ChildRecordEvent counts within one charge
                    ' against the overall total.
                    Dim ChildRowCount As Long = 0
                    For Each childrow As LinkedTxn In row.linkedTxnList
                        ' Each child insert has its own Try, so one bad linked row is logged and
                        ' the rest of that charge's children are still inserted.
                        Try
                            ChildRowCount += 1
                            RaiseEvent ChildRecordEvent(ChildRowCount, ChildCount)

                            ' Reset for each child, since both lists are built by appending just
                            ' as in the parent insert.
                            strColumns = ""
                            strValues = ""
                            strCommand = "INSERT INTO linkedtxnret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' Same positional scheme as the parent insert: TxnID opens both
                                ' lists with no comma, and each later field brings its own comma,
                                ' placeholder and parameter in matching order.
                                If childrow.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", childrow.TxnID))
                                    strColumns = strColumns & "TxnID"
                                    strValues = strValues & ":TxnID"
                                End If
                                If childrow.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", childrow.TxnType))
                                    strColumns = strColumns & ",TxnType"
                                    strValues = strValues & ",:TxnType"
                                End If
                                If childrow.TxnDate <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(childrow.TxnDate)))
                                    strColumns = strColumns & ",TxnDate"
                                    strValues = strValues & ",:TxnDate"
                                End If
                                If childrow.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", childrow.RefNumber))
                                    strColumns = strColumns & ",RefNumber"
                                    strValues = strValues & ",:RefNumber"
                                End If
                                If childrow.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", childrow.LinkType))
                                    strColumns = strColumns & ",LinkType"
                                    strValues = strValues & ",:LinkType"
                                End If
                                If childrow.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(childrow.Amount)))
                                    strColumns = strColumns & ",Amount"
                                    strValues = strValues & ",:Amount"
                                End If
                                ' PARENT_IDKEY is taken from the child object itself, not from
                                ' row.TxnID; the delete above uses row.TxnID, so the two must hold
                                ' the same value for the delete to replace these rows.
                                If childrow.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", childrow.PARENT_IDKEY))
                                    strColumns = strColumns & ",PARENT_IDKEY"
                                    strValues = strValues & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum is numeric, and -1 marks "not set", so the column is left
                                ' out in that case; any other value is sent as its text form.
                                If childrow.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", childrow.SeqNum.ToString))
                                    strColumns = strColumns & ",SeqNum"
                                    strValues = strValues & ",:SeqNum"
                                End If


                                ' With TxnID, TxnType and SeqNum set, the text becomes "INSERT
                                ' INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' :TxnID,:TxnType,:SeqNum )".
                                strCommand = strCommand & strColumns & " ) VALUES ( " & strValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strCommand
                            End With
                            ' Child inserts change neither gRowsAdded nor gRowsUpdated; their
                            ' progress is shown only through ChildRecordEvent.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Catch ex As Exception
                            ' Logs the child's own TxnID, not the parent's, together with the
                            ' statement text that was built for it.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & childrow.TxnID & ". " & strCommand & " " & ex.Message, gMyName, False)
                            ' Reported under "LinkedTxn" rather than TableNameQB, so child
                            ' failures can be told apart from failures of the parent charge.
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, childrow.TxnID)
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        End Try
                    Next
                    ' An empty name marks the end of this charge's child rows before the loop
                    ' moves on to the next charge.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If

    End Sub
#End Region


End Class
