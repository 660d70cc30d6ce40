' Writes a list of Charge records into the MySQL charge table, one record at a time. For each
' record it may count existing rows with the same TxnID, then sends a parameterized UPDATE or
' INSERT built only from the fields the record carries. If gSupportSubTablesPopulate is set, a
' second pass runs after every parent row has been handled, writing each charge's linked
' transactions into linkedtxnret. The code shares the class-level commandMySQL and oConnMySQL,
' updates the global gRowsAdded and gRowsUpdated counters, and checks gCancel before each record.
' A failed record is logged and reported through NewError, and the loop continues with the next
' record.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports MySql.Data.MySqlClient

Partial Public Class Charges

    ''' <summary>
    ''' Each charge is handled in its own Try, so one bad value or failed statement affects only
    ''' that charge. Setting gCancel stops the method at the next check, and progress is reported
    ''' through StatusEvent, RecordEvent and the child-table events.
    ''' </summary>
    Private Sub MySQLServerPopulate(_chargeList As List(Of Charge))
        Dim sqlCheck As String = ""
        Dim sql As String = ""
        Dim sqlFields As String = ""
        Dim sqlValues As String = ""
        Dim dr As Charge
        ' Declared as Object because ExecuteScalar returns Object, and Option Strict Off lets
        ' "count > 0" compare it late-bound. It is not reset for each record, so when the
        ' existence check is skipped a record takes the same branch as the previous one (insert
        ' for the first).
        Dim count As Object = 0
        ' Running total of linked transactions across all charges whose parent write completed.
        ' The second pass uses it as the denominator in ChildRecordEvent.
        Dim ctr3 As Long = 0

        For Each dr In _chargeList
            Try
                RaiseEvent StatusEvent("Sending to database: Charge")

                ' Cancellation is checked before each parent record. Exit Sub also skips the whole
                ' linked-transaction pass, so parents written so far keep their old child rows.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'check to see if the record exists
                If gSupportUserDataField Or (gAppendData = "") Or (gTableHasRecords) Then
                    ' TxnID is bound as a parameter rather than spliced into the text. The same
                    ' key later forms the UPDATE's WHERE clause.
                    sqlCheck = "SELECT COUNT(*) FROM charge WHERE TxnID = @TxnID"

                    commandMySQL = New MySqlCommand(sqlCheck, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)

                    ' ExecuteScalar returns the single COUNT(*) cell. A value of 1 or more sends
                    ' the record down the UPDATE path.
                    count = commandMySQL.ExecuteScalar
                End If

                ' Existing rows are updated in place and new ones are inserted, so running this
                ' again over the same list does not add duplicate charge rows while the check
                ' runs.
                If count > 0 Then
                    ' The SET list is built by appending ",column=@param" fragments. Only
                    ' TimeCreated is appended without a leading comma, because it is meant to come
                    ' first.
                    sql = "UPDATE charge Set "
                    ' A fresh command is created for each record, so no parameters from the
                    ' previous record remain bound.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' An empty date or number field is left out of the SET list, so the column
                        ' keeps its stored value instead of being cleared.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. An unparseable
                            ' value throws, and the Catch logs it and skips this record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sql = sql & "TimeCreated=@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sql = sql & ",TimeModified=@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sql = sql & ",EditSequence=@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            ' Int32.Parse throws on anything that is not a whole number in Int32
                            ' range, for example "12.5" or "3000000000". That also abandons the
                            ' record.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sql = sql & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference and text columns are always part of the SET list. An empty
                        ' value is sent as DBNull, so an update clears the column rather than
                        ' leaving it unchanged.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sql = sql & ",TxnDate=@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        sql = sql & ",RefNumber=@RefNumber"

                        If dr.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",ItemRef_ListID=@ItemRef_ListID"

                        If dr.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",ItemRef_FullName=@ItemRef_FullName"

                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_ListID=@InvSiteRef_ListID"

                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_FullName=@InvSiteRef_FullName"

                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"

                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"

                        ' Quantity, Rate, Amount and BalanceRemaining go through
                        ' Convert.ToDecimal, which uses the current culture's separators. They are
                        ' omitted from the update when empty.
                        If dr.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            sql = sql & ",Quantity=@Quantity"
                        End If

                        If dr.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasure", System.Convert.DBNull)
                        End If
                        sql = sql & ",UnitOfMeasure=@UnitOfMeasure"

                        If dr.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"

                        If dr.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",OverrideUOMSetRef_FullName=@OverrideUOMSetRef_FullName"

                        If dr.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dr.Rate))
                            sql = sql & ",Rate=@Rate"
                        End If

                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sql = sql & ",Amount=@Amount"
                        End If

                        If dr.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(dr.BalanceRemaining))
                            sql = sql & ",BalanceRemaining=@BalanceRemaining"
                        End If

                        ' The record's Desc property maps to the Description column, under the
                        ' parameter name @Description.
                        If dr.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", dr.Desc)
                        Else
                            .Parameters.AddWithValue("@Description", System.Convert.DBNull)
                        End If
                        sql = sql & ",Description=@Description"

                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",ARAccountRef_ListID=@ARAccountRef_ListID"

                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",ARAccountRef_FullName=@ARAccountRef_FullName"

                        If dr.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_ListID=@ClassRef_ListID"

                        If dr.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_FullName=@ClassRef_FullName"

                        If dr.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", Convert.ToDateTime(dr.BilledDate))
                            sql = sql & ",BilledDate=@BilledDate"
                        End If

                        If dr.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dr.DueDate))
                            sql = sql & ",DueDate=@DueDate"
                        End If

                        ' Convert.ToBoolean accepts "True" or "False" in any letter case. Other
                        ' text, such as "1", throws and the record is skipped.
                        If dr.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            sql = sql & ",IsPaid=@IsPaid"
                        End If

                        ' ExternalGUID and UserData behave like the numeric fields, not like the
                        ' other text fields: when empty they are left out, so the stored value is
                        ' kept and not nulled.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If
                        ' Removes the stray comma that appears when TimeCreated is empty. For
                        ' example, "UPDATE charge Set ,TimeModified=@TimeModified" becomes "UPDATE
                        ' charge Set TimeModified=@TimeModified". When TimeCreated is present, the
                        ' pattern does not match and the text is unchanged.
                        sql = sql.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        ' The row is matched on TxnID, the same key the COUNT(*) check used.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sql = sql & " WHERE TxnID=@TxnID"
                        End If

                        ' The command is bound to the shared open connection here, after its text
                        ' is complete. This method does not open or close oConnMySQL.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    ' The counter below is incremented only if ExecuteNonQuery returns without
                    ' throwing.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' gRowsUpdated is a global, so it keeps counting across calls until other code
                    ' resets it.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    ' Both lists are cleared before each insert so fragments from an earlier
                    ' record cannot leak into this statement.
                    sqlFields = ""
                    sqlValues = ""

                    ' The column list and the value list grow in step, one pair per non-empty
                    ' field, so every column is lined up with its @parameter by position.
                    sql = "INSERT INTO charge ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        .Parameters.Clear()
                        ' TxnID is appended without a leading comma because it opens both lists.
                        ' Every later field adds ",name" and ",@name".
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlFields = sqlFields & "TxnID"
                            sqlValues = sqlValues & "@TxnID"
                        End If

                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sqlFields = sqlFields & ",TxnNumber"
                            sqlValues = sqlValues & ",@TxnNumber"
                        End If

                        ' On insert, an empty reference or text field is omitted entirely rather
                        ' than sent as DBNull, so the column gets its table default.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            sqlFields = sqlFields & ",CustomerRef_ListID"
                            sqlValues = sqlValues & ",@CustomerRef_ListID"
                        End If

                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            sqlFields = sqlFields & ",CustomerRef_FullName"
                            sqlValues = sqlValues & ",@CustomerRef_FullName"
                        End If

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlFields = sqlFields & ",TxnDate"
                            sqlValues = sqlValues & ",@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sqlFields = sqlFields & ",RefNumber"
                            sqlValues = sqlValues & ",@RefNumber"
                        End If

                        If dr.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                            sqlFields = sqlFields & ",ItemRef_ListID"
                            sqlValues = sqlValues & ",@ItemRef_ListID"
                        End If

                        If dr.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                            sqlFields = sqlFields & ",ItemRef_FullName"
                            sqlValues = sqlValues & ",@ItemRef_FullName"
                        End If

                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                            sqlFields = sqlFields & ",InvSiteRef_ListID"
                            sqlValues = sqlValues & ",@InvSiteRef_ListID"
                        End If

                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                            sqlFields = sqlFields & ",InvSiteRef_FullName"
                            sqlValues = sqlValues & ",@InvSiteRef_FullName"
                        End If

                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                            sqlFields = sqlFields & ",InvSiteLocRef_ListID"
                            sqlValues = sqlValues & ",@InvSiteLocRef_ListID"
                        End If

                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                            sqlFields = sqlFields & ",InvSiteLocRef_FullName"
                            sqlValues = sqlValues & ",@InvSiteLocRef_FullName"
                        End If

                        If dr.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            sqlFields = sqlFields & ",Quantity"
                            sqlValues = sqlValues & ",@Quantity"
                        End If

                        If dr.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                            sqlFields = sqlFields & ",UnitOfMeasure"
                            sqlValues = sqlValues & ",@UnitOfMeasure"
                        End If

                        If dr.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                            sqlFields = sqlFields & ",OverrideUOMSetRef_ListID"
                            sqlValues = sqlValues & ",@OverrideUOMSetRef_ListID"
                        End If

                        If dr.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                            sqlFields = sqlFields & ",OverrideUOMSetRef_FullName"
                            sqlValues = sqlValues & ",@OverrideUOMSetRef_FullName"
                        End If

                        If dr.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dr.Rate))
                            sqlFields = sqlFields & ",Rate"
                            sqlValues = sqlValues & ",@Rate"
                        End If

                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sqlFields = sqlFields & ",Amount"
                            sqlValues = sqlValues & ",@Amount"
                        End If

                        If dr.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(dr.BalanceRemaining))
                            sqlFields = sqlFields & ",BalanceRemaining"
                            sqlValues = sqlValues & ",@BalanceRemaining"
                        End If

                        ' The ">" string test is true for every non-empty string, which matches
                        ' the "<>" tests used for the other fields. VB treats Nothing as "" here.
                        If dr.Desc > "" Then
                            .Parameters.AddWithValue("@Description", dr.Desc)
                            sqlFields = sqlFields & ",Description"
                            sqlValues = sqlValues & ",@Description"
                        End If

                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            sqlFields = sqlFields & ",ARAccountRef_ListID"
                            sqlValues = sqlValues & ",@ARAccountRef_ListID"
                        End If

                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            sqlFields = sqlFields & ",ARAccountRef_FullName"
                            sqlValues = sqlValues & ",@ARAccountRef_FullName"
                        End If

                        If dr.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                            sqlFields = sqlFields & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",@ClassRef_ListID"
                        End If

                        If dr.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                            sqlFields = sqlFields & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",@ClassRef_FullName"
                        End If

                        If dr.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", Convert.ToDateTime(dr.BilledDate))
                            sqlFields = sqlFields & ",BilledDate"
                            sqlValues = sqlValues & ",@BilledDate"
                        End If

                        If dr.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dr.DueDate))
                            sqlFields = sqlFields & ",DueDate"
                            sqlValues = sqlValues & ",@DueDate"
                        End If

                        If dr.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            sqlFields = sqlFields & ",IsPaid"
                            sqlValues = sqlValues & ",@IsPaid"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlFields = sqlFields & ",ExternalGUID"
                            sqlValues = sqlValues & ",@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If

                        ' Example: a charge with only TxnID and Amount set gives "INSERT INTO
                        ' charge ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        sql = sql & sqlFields & " ) VALUES ( " & sqlValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    ' The added and updated counters are kept apart, but both feed the progress
                    ' total below.
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress is reported as rows written so far against gtotalRecord. Failed records
                ' do not advance it.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)


                ' This line is reached only after a successful write, so the linked transactions
                ' of a failed charge are not counted in the total, although they are still written
                ' in the second pass.
                ctr3 = ctr3 + dr.linkedTxnList.Count

            Catch ex As Exception
                ' The log entry holds the TxnID and the SQL text with placeholders but not the
                ' bound values. NewError files the failure under TableNameQB for this record.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & sql & " " & ex.Message, gMyName, False)

                NewError(TableNameQB, "Populating MySQL server db", ex.Message, dr.TxnID)
            End Try

        Next

        ' The child pass runs only after every parent charge has been attempted, as a separate
        ' loop over the same list.
        If gSupportSubTablesPopulate Then

            For Each dr In _chargeList

                ' Charges with no linked transactions are skipped. Nothing is done to any
                ' linkedtxnret rows that already exist for them.
                If dr.linkedTxnList.Count > 0 Then

                    ' Exit For leaves only this second loop. The method then returns, since
                    ' nothing follows the loop.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit For
                    End If

                    ' Runs once per charge, before that charge's inserts, passing the child table
                    ' name and the parent's TxnID. Each link below is then inserted as a new row.
                    Call DeleteChildRecordFromDB("linkedtxnret", dr.TxnID)

                    'Linked Txns
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' ctr2 restarts at 0 for each charge while ctr3 stays the overall total. For
                    ' example, with 7 links in all and 3 on the first charge, the events report
                    ' 1/7, 2/7, 3/7, then 1/7 again for the next charge.
                    Dim ctr2 As Long = 0

                    ' Each link gets its own Try, so a bad link is logged and the rest of this
                    ' charge's links are still attempted.
                    For Each dr2 As LinkedTxn In dr.linkedTxnList

                        Try
                            ctr2 = ctr2 + 1
                            RaiseEvent ChildRecordEvent(ctr2, ctr3)

                            sqlFields = ""
                            sqlValues = ""

                            sql = "INSERT INTO linkedtxnret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL

                                .Parameters.Clear()

                                ' This TxnID is the linked transaction's own id, not the parent
                                ' charge's id. PARENT_IDKEY is written separately below.
                                If dr2.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", dr2.TxnID)
                                    sqlFields = sqlFields & "TxnID"
                                    sqlValues = sqlValues & "@TxnID"
                                End If

                                If dr2.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", dr2.TxnType)
                                    sqlFields = sqlFields & ",TxnType"
                                    sqlValues = sqlValues & ",@TxnType"
                                End If

                                If dr2.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr2.TxnDate))
                                    sqlFields = sqlFields & ",TxnDate"
                                    sqlValues = sqlValues & ",@TxnDate"
                                End If

                                If dr2.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", dr2.RefNumber)
                                    sqlFields = sqlFields & ",RefNumber"
                                    sqlValues = sqlValues & ",@RefNumber"
                                End If

                                If dr2.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", dr2.LinkType)
                                    sqlFields = sqlFields & ",LinkType"
                                    sqlValues = sqlValues & ",@LinkType"
                                End If

                                ' The link Amount goes through Convert.ToDecimal, so an
                                ' unparseable value throws and only this link is skipped.
                                If dr2.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr2.Amount))
                                    sqlFields = sqlFields & ",Amount"
                                    sqlValues = sqlValues & ",@Amount"
                                End If

                                If dr2.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dr2.PARENT_IDKEY)
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out. Any other value is bound as its string form.
                                If dr2.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", dr2.SeqNum.ToString())
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' Built the same way as the parent INSERT: only non-empty fields
                                ' appear, and TxnID leads without a comma.
                                sql = sql & sqlFields & " ) VALUES ( " & sqlValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql

                            End With

                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Catch ex As Exception

                            ' The error is logged with the link's own TxnID and filed under
                            ' "LinkedTxn" rather than the parent table name.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr2.TxnID & ". " & sql & " " & ex.Message, gMyName, False)

                            NewError("LinkedTxn", "Populating MySQL server db", ex.Message, dr2.TxnID)

                        End Try

                    Next

                    ' Sending an empty name marks the end of this charge's child-table work before
                    ' the next charge begins.
                    RaiseEvent ChildTableEvent("")

                End If
            Next
        End If

    End Sub
End Class
