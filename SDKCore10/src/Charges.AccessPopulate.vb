' Copies a list of Charge objects into a local Access database over OLE DB. Each charge becomes
' one row of the charge table and, when child tables are enabled, each of its linked transactions
' becomes a row of linkedtxnret. A first pass counts rows that already carry the charge's TxnID to
' choose between an UPDATE and an INSERT, then builds the statement text and its parameters side
' by side, field by field, so placeholders and values stay in the same order. A second pass, run
' after every charge has been attempted, deletes and re-inserts the linked-transaction rows of
' each charge that has any. Both passes share the class-level commandAccess field and the
' oConnAccess connection, which must already be open, since ExecuteNonQuery needs an open
' connection.
Imports System.Data.OleDb
Partial Public Class Charges

#Region "Populate Local"

#Region "Access"


    ''' <summary>
    ''' Each charge is handled inside its own Try block, so a conversion error or a failed statement
    ''' is logged and the loop moves on to the next charge. Rows already written stay in the
    ''' database. An empty list runs neither pass's body and raises no events.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _chargeList As List(Of Charge))

        ' These strings are reused across iterations and across both passes. Each statement resets
        ' the pieces it uses before building, and sql keeps the latest text so the error log can
        ' show it.
        Dim countSql As String = ""
        Dim sql As String = ""
        Dim insert As String = ""
        Dim insertData As String = ""
        ' Count is declared outside the loop as Object and holds the result of ExecuteScalar. When
        ' the lookup below is skipped it is not reset, so the charge is routed by the value left
        ' from the previous charge. On the first charge that value is the initial 0, which leads
        ' to an INSERT.
        Dim Count As Object = 0
        ' This sums the linked-transaction counts of the charges whose main row was written
        ' without error. The second pass reports it as the total through ChildRecordEvent.
        Dim subTotalRecord As Long = 0
        For Each dr In _chargeList
            Try

                ' The status event is raised once per charge, before the cancel check, so a
                ' cancelled run still announces the charge it stops at.
                RaiseEvent StatusEvent("Sending to database: Charge")
                ' gCancel is checked before each charge. Cancelling raises CancelEvent and returns
                ' at once, skipping the remaining charges and the whole linked-transaction pass.
                ' The Finally block still runs on the way out.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The existence lookup runs when any one of these three settings holds. Or does
                ' not short-circuit, so all three are evaluated every time; none of them has side
                ' effects here.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    countSql = "SELECT COUNT(*) FROM charge WHERE TxnID = ?"
                    commandAccess = New OleDbCommand(countSql, oConnAccess)
                    ' The count query uses a positional ? marker. If(dr.TxnID, "") passes an empty
                    ' string instead of Nothing when the charge has no TxnID, so the count then
                    ' looks for rows whose TxnID is empty.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    Count = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If


                ' Any existing row with the same TxnID selects the UPDATE branch. For example, a
                ' count of 2 still produces a single UPDATE, and its WHERE clause matches both
                ' rows, while a count of 0 builds an INSERT.
                If Count > 0 Then
                    'UPDATE
                    sql = "UPDATE charge Set "

                    ' OLE DB binds parameters by position, not by name. Every AddWithValue call
                    ' below is therefore made in the same order as its placeholder is appended to
                    ' sql, and adding a column in the middle means adding both the parameter and
                    ' the text at the same point.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' VB string comparison treats Nothing as equal to an empty string, so
                        ' absent and empty values are skipped alike. Date, number and flag fields
                        ' are only assigned when present, leaving the stored value unchanged
                        ' otherwise.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime and Convert.ToDecimal parse with the current
                            ' culture. Text they cannot read throws, and the outer Catch then
                            ' abandons this whole charge, not just this field.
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
                            ' Int32.Parse throws on non-numeric or out-of-range text such as
                            ' "3000000000". That exception is caught below and the charge is not
                            ' written.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sql = sql & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference and text fields are always assigned, and an empty value is
                        ' written as DBNull. An UPDATE therefore clears such a column when the
                        ' incoming charge leaves it blank, unlike the date and number fields.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' CustomerRef_ListID is appended unconditionally, so the SET list is never
                        ' empty even when every optional field before it is blank.
                        sql = sql & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sql = sql & ",TxnDate=@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sql = sql & ",RefNumber=@RefNumber"

                        If dr.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ItemRef_ListID=@ItemRef_ListID"


                        If dr.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ItemRef_FullName=@ItemRef_FullName"


                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_ListID=@InvSiteRef_ListID"


                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_FullName=@InvSiteRef_FullName"


                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"


                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"


                        If dr.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            sql = sql & ",Quantity=@Quantity"
                        End If

                        If dr.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasure", Convert.DBNull)
                        End If
                        sql = sql & ",UnitOfMeasure=@UnitOfMeasure"


                        If dr.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"


                        If dr.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", Convert.DBNull)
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

                        If dr.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", dr.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", Convert.DBNull)
                        End If
                        ' Desc is bracketed because DESC is a reserved word in Access SQL. The
                        ' parameter name differs from the column, but only its position matters.
                        sql = sql & ",[Desc]=@FooDesc"

                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ARAccountRef_ListID=@ARAccountRef_ListID"


                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ARAccountRef_FullName=@ARAccountRef_FullName"


                        If dr.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_ListID=@ClassRef_ListID"


                        If dr.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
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

                        If dr.IsPaid <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case,
                            ' ignoring surrounding spaces. Any other text, including "1", throws
                            ' and fails the whole charge.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            sql = sql & ",IsPaid=@IsPaid"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If

                        ' When TimeCreated is blank, the first appended clause starts with a
                        ' comma, as in "UPDATE charge Set ,TimeModified=@TimeModified", and this
                        ' replace drops that comma. It only matches directly after the keyword, so
                        ' the commas between later clauses are untouched.
                        sql = sql.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        ' The TxnID parameter is added last because its placeholder sits in the
                        ' WHERE clause, after all the SET placeholders.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sql = sql & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns, so
                    ' statements that throw are not counted.
                    commandAccess.ExecuteNonQuery()
                    gRowsUpdated += 1
                Else
                    'INSERT
                    insert = ""
                    insertData = ""
                    ' The column list and the value list are built as two parallel strings in
                    ' matching order. Columns whose value is blank are left out entirely, so the
                    ' table's defaults apply to them.
                    sql = "INSERT INTO charge ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column appended without a leading comma, so both lists
                        ' begin cleanly when it is present.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            insert += "TxnID"
                            insertData += "@TxnID"
                        End If

                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            insert += ",TimeCreated"
                            insertData += ",@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            insert += ",TimeModified"
                            insertData += ",@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            insert += ",EditSequence"
                            insertData += ",@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            insert += ",TxnNumber"
                            insertData += ",@TxnNumber"
                        End If

                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            insert += ",CustomerRef_ListID"
                            insertData += ",@CustomerRef_ListID"
                        End If

                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            insert += ",CustomerRef_FullName"
                            insertData += ",@CustomerRef_FullName"
                        End If

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            insert += ",TxnDate"
                            insertData += ",@TxnDate"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            insert += ",RefNumber"
                            insertData += ",@RefNumber"
                        End If

                        If dr.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                            insert += ",ItemRef_ListID"
                            insertData += ",@ItemRef_ListID"
                        End If


                        If dr.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                            insert += ",ItemRef_FullName"
                            insertData += ",@ItemRef_FullName"
                        End If


                        If dr.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                            insert += ",InvSiteRef_ListID"
                            insertData += ",@InvSiteRef_ListID"
                        End If

                        If dr.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                            insert += ",InvSiteRef_FullName"
                            insertData += ",@InvSiteRef_FullName"
                        End If

                        If dr.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                            insert += ",InvSiteLocRef_ListID"
                            insertData += ",@InvSiteLocRef_ListID"
                        End If

                        If dr.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                            insert += ",InvSiteLocRef_FullName"
                            insertData += ",@InvSiteLocRef_FullName"
                        End If

                        If dr.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            insert += ",Quantity"
                            insertData += ",@Quantity"
                        End If


                        If dr.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                            insert += ",UnitOfMeasure"
                            insertData += ",@UnitOfMeasure"
                        End If


                        If dr.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                            insert += ",OverrideUOMSetRef_ListID"
                            insertData += ",@OverrideUOMSetRef_ListID"
                        End If

                        If dr.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                            insert += ",OverrideUOMSetRef_FullName"
                            insertData += ",@OverrideUOMSetRef_FullName"
                        End If

                        If dr.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dr.Rate))
                            insert += ",Rate"
                            insertData += ",@Rate"
                        End If


                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            insert += ",Amount"
                            insertData += ",@Amount"
                        End If

                        If dr.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(dr.BalanceRemaining))
                            insert += ",BalanceRemaining"
                            insertData += ",@BalanceRemaining"
                        End If

                        ' This test uses > rather than <>. For strings, with Nothing treated as
                        ' empty, both tests pass exactly when the text is non-empty.
                        If dr.Desc > "" Then
                            .Parameters.AddWithValue("@FooDesc", dr.Desc)
                            insert += ",[Desc]"
                            insertData += ",@FooDesc"
                        End If


                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            insert += ",ARAccountRef_ListID"
                            insertData += ",@ARAccountRef_ListID"
                        End If

                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            insert += ",ARAccountRef_FullName"
                            insertData += ",@ARAccountRef_FullName"
                        End If

                        If dr.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                            insert += ",ClassRef_ListID"
                            insertData += ",@ClassRef_ListID"
                        End If


                        If dr.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                            insert += ",ClassRef_FullName"
                            insertData += ",@ClassRef_FullName"
                        End If


                        If dr.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", Convert.ToDateTime(dr.BilledDate))
                            insert += ",BilledDate"
                            insertData += ",@BilledDate"
                        End If

                        If dr.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dr.DueDate))
                            insert += ",DueDate"
                            insertData += ",@DueDate"
                        End If

                        If dr.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            insert += ",IsPaid"
                            insertData += ",@IsPaid"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            insert += ",ExternalGUID"
                            insertData += ",@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            insert += ",UserData"
                            insertData += ",@UserData"
                        End If

                        ' For example, a charge with only TxnID, TxnDate and Amount produces
                        ' "INSERT INTO charge ( TxnID,TxnDate,Amount ) VALUES (
                        ' @TxnID,@TxnDate,@Amount )", with three parameters added in that same
                        ' order.
                        sql = sql & insert & " ) VALUES ( " & insertData & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' gRowsAdded, like gRowsUpdated, is a class-level counter that this method
                    ' only ever increments, never resets.
                    gRowsAdded += 1
                End If
                ' This reports the rows written so far, added plus updated, against gtotalRecord.
                ' Charges that failed are not included in the first number.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' This line is reached only when the main row was written, so the linked
                ' transactions of a failed charge are left out of this total. The second pass
                ' still inserts them.
                subTotalRecord = subTotalRecord + dr.linkedTxnList.Count

            Catch ex As Exception
                ' sql holds whatever text had been built when the failure occurred. That can be a
                ' partial statement or, if the count query failed, the previous charge's full
                ' statement.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, dr.TxnID)
            Finally
                ' commandAccess is a class-level field, so this disposes whichever command was
                ' last assigned to it, on the success, error and cancel paths alike.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
            End Try
        Next

        ' The child pass starts only after every charge has been attempted. It walks the full list
        ' again, so charges whose main row failed still get their linked transactions written.
        If gSupportSubTablesPopulate Then
            For Each dr In _chargeList
                If dr.linkedTxnList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Existing linkedtxnret rows for this charge's TxnID are removed first and the
                    ' list is then inserted afresh, so repeating a run does not duplicate them.
                    ' ChildTableEvent announces the table name here and an empty name when the
                    ' charge's rows are done.
                    DeleteChildRecordFromDB("linkedtxnret", dr.TxnID)
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' subCount restarts at zero for each charge, while subTotalRecord covers all
                    ' charges. ChildRecordEvent therefore reports a per-charge position against
                    ' the overall total, such as 3 of 10.
                    Dim subCount As Long = 0
                    For Each lt In dr.linkedTxnList
                        Try

                            subCount += 1
                            RaiseEvent ChildRecordEvent(subCount, subTotalRecord)
                            insert = ""
                            insertData = ""
                            sql = "INSERT INTO linkedtxnret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' The linked-transaction TxnID is the referenced transaction's own
                                ' identifier, not the parent charge's. It is omitted from the
                                ' insert when blank.
                                If lt.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", lt.TxnID)
                                    insert += "TxnID"
                                    insertData += "@TxnID"
                                End If

                                If lt.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", lt.TxnType)
                                    insert += ",TxnType"
                                    insertData += ",@TxnType"
                                End If

                                If lt.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lt.TxnDate))
                                    insert += ",TxnDate"
                                    insertData += ",@TxnDate"
                                End If

                                If lt.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", lt.RefNumber)
                                    insert += ",RefNumber"
                                    insertData += ",@RefNumber"
                                End If

                                If lt.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", lt.LinkType)
                                    insert += ",LinkType"
                                    insertData += ",@LinkType"
                                End If

                                If lt.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lt.Amount))
                                    insert += ",Amount"
                                    insertData += ",@Amount"
                                End If

                                If lt.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lt.PARENT_IDKEY)
                                    insert += ",PARENT_IDKEY"
                                    insertData += ",@PARENT_IDKEY"
                                End If

                                ' SeqNum uses -1 as its marker for an absent value, rather than an
                                ' empty string. When present, it is passed in its string form.
                                If lt.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", lt.SeqNum.ToString)
                                    insert += ",SeqNum"
                                    insertData += ",@SeqNum"
                                End If

                                ' This uses the same parallel-list scheme as the charge INSERT.
                                ' Each linked transaction is its own statement, so a failure skips
                                ' only that row.
                                sql = sql & insert & " ) VALUES ( " & insertData & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()


                        Catch ex As Exception
                            ' Errors here are recorded under the LinkedTxn name with the linked
                            ' transaction's own TxnID, not the parent charge's.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & lt.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            NewError("LinkedTxn", "Populating Access", ex.Message, lt.TxnID)
                        Finally
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        End Try
                    Next
                    ' An empty table name marks the end of this charge's child rows. It is sent
                    ' after the inner loop whether or not every insert succeeded.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If

    End Sub
#End Region

#End Region

End Class
