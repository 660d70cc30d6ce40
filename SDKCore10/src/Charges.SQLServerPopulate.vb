Imports EDI.Constant
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Partial Public Class Charges

#Region "Populate to SQL Server db"
    ''' <summary>
    ''' Writes each charge to the charge table, updating the row whose TxnID already exists and
    ''' inserting one otherwise. When child tables are enabled, it then rewrites each charge's
    ''' linked transactions in linkedtxnret. A failure on one charge or linked row is logged and
    ''' recorded, and processing moves on to the next.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _chargeList As List(Of Charge))

        Dim sqlstmt2 As String = ""
        ' sqlstmt holds the UPDATE or INSERT text being built, and both Catch blocks log it, so an
        ' error entry shows the statement as far as it had been assembled when the exception was
        ' raised.
        Dim sqlstmt As String = ""
        ' sqlFooter and updateFooter hold the INSERT column list and its matching parameter list.
        ' They grow in step, one column name and one @name for each present field, so position n
        ' in one always pairs with position n in the other.
        Dim sqlFooter As String = ""
        Dim updateFooter As String = ""
        ' Typed Object because ExecuteScalar returns Object. The If below compares the boxed count
        ' with 0 through late binding, which the language allows only with Option Strict Off.
        Dim chargeCount As Object = 0
        ' Sums the linked-transaction counts of charges whose own write succeeded. It only grows
        ' during the first pass, and the second pass uses its final value as the progress total.
        Dim chargeLineCount As Long = 0

        ' Each charge gets its own Try, so a failure costs only that charge. An empty list writes
        ' nothing and leaves the second pass with nothing to do.
        For Each dr In _chargeList
            Try
                ' Raised for each charge before the cancel test, so a listener sees this status
                ' even for a charge that is then cancelled.
                RaiseEvent StatusEvent("Sending to database: Charge")
                ' Checked before each charge. Charges already sent stay written, and exiting here
                ' also skips the linked-transaction pass.
                If gCancel Then
                    ' Listeners learn of the stop before the method returns. Leaving with Exit Sub
                    ' from inside the Try does not run the Catch.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The existence check runs only when one of these three settings holds. Without
                ' it, chargeCount is not updated for this charge.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The TxnID is bound as a parameter instead of being joined into the text, so
                    ' quotes or other characters in the ID cannot change the query.
                    sqlstmt2 = "SELECT COUNT(*) FROM charge WHERE TxnID = @TxnID"
                    ' commandSQL is reassigned here rather than declared in this method, so this
                    ' query and the UPDATE or INSERT that follows use the same variable in turn on
                    ' oConnSQL.
                    commandSQL = New SqlClient.SqlCommand(sqlstmt2, oConnSQL)
                    ' Mapping Nothing to "" keeps the parameter bound to a value. A parameter
                    ' added with Nothing would be sent without one.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    ' COUNT(*) returns one row with one value, so ExecuteScalar yields an integer
                    ' here, 0 when no row has this TxnID.
                    chargeCount = commandSQL.ExecuteScalar
                End If

                ' A count of 1 picks the UPDATE and 0 picks the INSERT. A count of 2 also picks
                ' the UPDATE, and its WHERE on TxnID then changes both matching rows.
                If chargeCount > 0 Then
                    ' The SET list is built one piece at a time below. SQL Server does not care
                    ' about column order in it, but it does depend on the separators, as the
                    ' TimeCreated comment explains.
                    sqlstmt = "UPDATE charge Set "
                    ' A new command for each charge, so parameters bound for an earlier charge
                    ' never carry into this statement.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' In VB a string that is Nothing compares equal to "", so every field test
                        ' here treats a missing value and an empty one alike.
                        If Not dr.TimeCreated = "" Then
                            ' Convert.ToDateTime, Convert.ToDecimal and Integer.Parse use the
                            ' current culture. Text they cannot parse throws before
                            ' ExecuteNonQuery, which sends this charge to the Catch below and
                            ' leaves its row unchanged.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' This is the only SET entry added without a leading comma. Every
                            ' later entry begins with one, so when TimeCreated is empty the column
                            ' is set to itself and its stored value is kept.
                            sqlstmt = sqlstmt & "TimeCreated=@TimeCreated"
                        Else
                            sqlstmt = sqlstmt & "TimeCreated=TimeCreated"
                        End If
                        ' Like the other optional fields, an absent TimeModified adds no SET
                        ' entry, so the column keeps its stored value.
                        If Not dr.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlstmt = sqlstmt & ",TimeModified=@TimeModified"
                        End If
                        ' Sent as text with no conversion, so any string is accepted.
                        If Not dr.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlstmt = sqlstmt & ",EditSequence=@EditSequence"
                        End If
                        If Not dr.TxnNumber = "" Then
                            ' Integer.Parse allows surrounding spaces and a leading sign, so " -7
                            ' " becomes -7. Text such as "7.0" or "1,000", or a value outside the
                            ' Int32 range, throws and the charge is skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sqlstmt = sqlstmt & ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference and text columns are always written and set to NULL when the
                        ' source is empty, so a value cleared in the source clears the row. Dates,
                        ' numbers, flags, EditSequence, ExternalGUID and UserData are only written
                        ' when present, so the stored value is kept otherwise.
                        If Not dr.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            ' Binding DBNull.Value makes SQL Server store NULL, which is how the
                            ' reference and text columns get cleared.
                            .Parameters.AddWithValue("@CustomerRef_ListID", System.Convert.DBNull)
                        End If
                        ' Appended after the If/Else, so this SET entry is present whether a value
                        ' or DBNull was bound. The same holds for each reference and text column
                        ' below.
                        sqlstmt = sqlstmt & ",CustomerRef_ListID=@CustomerRef_ListID"
                        If Not dr.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",CustomerRef_FullName=@CustomerRef_FullName"
                        If Not dr.TxnDate = "" Then
                            ' Uses the same date conversion as TimeCreated. Text that does not
                            ' read as a date in the current culture throws before any SQL is sent
                            ' for this charge.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlstmt = sqlstmt & ",TxnDate=@TxnDate"
                        End If
                        If Not dr.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",RefNumber=@RefNumber"

                        If Not dr.ItemRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ItemRef_ListID=@ItemRef_ListID"
                        If Not dr.ItemRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ItemRef_FullName=@ItemRef_FullName"
                        If Not dr.InvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If Not dr.InvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        If Not dr.InvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If Not dr.InvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        If Not dr.Quantity = "" Then
                            ' Parsed with the current culture's separators, so the same text can
                            ' give a different number, or throw, when the process runs under
                            ' another culture.
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            sqlstmt = sqlstmt & ",Quantity=@Quantity"
                        End If
                        If Not dr.UnitOfMeasure = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                        Else
                            .Parameters.AddWithValue("@UnitOfMeasure", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",UnitOfMeasure=@UnitOfMeasure"
                        If Not dr.OverrideUOMSetRef_ListID = "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"
                        If Not dr.OverrideUOMSetRef_FullName = "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                        Else
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",OverrideUOMSetRef_FullName=@OverrideUOMSetRef_FullName"
                        If Not dr.Rate = "" Then
                            ' Rate, Amount and BalanceRemaining follow the Quantity rule: they are
                            ' converted to Decimal and written only when present.
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dr.Rate))
                            sqlstmt = sqlstmt & ",Rate=@Rate"
                        End If
                        If Not dr.Amount = "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sqlstmt = sqlstmt & ",Amount=@Amount"
                        End If
                        If Not dr.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(dr.BalanceRemaining))
                            sqlstmt = sqlstmt & ",BalanceRemaining=@BalanceRemaining"
                        End If

                        ' DESC is a reserved word in T-SQL, so the column name is bracketed.
                        If Not dr.Desc = "" Then
                            ' The parameter name does not have to match the column. It only has to
                            ' match the @FooDesc written into the SET text just below.
                            .Parameters.AddWithValue("@FooDesc", dr.Desc)
                        Else
                            .Parameters.AddWithValue("@FooDesc", System.Convert.DBNull)
                        End If
                        ' Appended unconditionally, so a cleared description sets [Desc] to NULL.
                        sqlstmt = sqlstmt & ",[Desc]=@FooDesc"
                        If Not dr.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If Not dr.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        If Not dr.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ClassRef_ListID=@ClassRef_ListID"
                        If Not dr.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        sqlstmt = sqlstmt & ",ClassRef_FullName=@ClassRef_FullName"
                        If Not dr.BilledDate = "" Then
                            ' BilledDate and DueDate are optional dates written only when present,
                            ' so an empty value leaves the stored date unchanged.
                            .Parameters.AddWithValue("@BilledDate", Convert.ToDateTime(dr.BilledDate))
                            sqlstmt = sqlstmt & ",BilledDate=@BilledDate"
                        End If

                        If Not dr.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dr.DueDate))
                            sqlstmt = sqlstmt & ",DueDate=@DueDate"
                        End If
                        If Not dr.IsPaid = "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case. "1", "0" or any other text throws.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            sqlstmt = sqlstmt & ",IsPaid=@IsPaid"
                        End If
                        If Not dr.ExternalGUID = "" Then
                            ' Sent as the raw string. Any conversion to the column's type happens
                            ' on the server.
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlstmt = sqlstmt & ",ExternalGUID=@ExternalGUID"
                        End If
                        If Not dr.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlstmt = sqlstmt & ",UserData=@UserData"
                        End If
                        ' The row is matched on TxnID, the same key used by the existence check
                        ' above.
                        If Not dr.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' Appended last, after every SET entry, because the statement text is
                            ' built in one pass from left to right.
                            sqlstmt = sqlstmt & " WHERE TxnID=@TxnID"
                        End If

                        ' Connection, type and text are set only after all parameters are bound.
                        ' Nothing reaches the server until ExecuteNonQuery.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' Any conversion error in the fields above has already thrown by this point,
                    ' so the statement is sent only when every present field converted.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted only after ExecuteNonQuery returns without throwing.
                    gRowsUpdated += 1
                Else
                    ' Unlike the UPDATE, empty fields are left out of the column list entirely, so
                    ' those columns get whatever the table supplies for omitted columns.
                    sqlFooter = ""
                    ' Both lists live outside the loop, so they are reset for each charge. Without
                    ' this, columns from the previous charge's INSERT would carry into this one.
                    updateFooter = ""
                    ' Columns and parameters are gathered first and joined to this header only at
                    ' the end, once it is known which fields are present.
                    sqlstmt = "INSERT INTO charge ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only column listed without a leading comma, so each later
                        ' column relies on it being first. Example: with only TxnID and Amount
                        ' present, the statement is "INSERT INTO charge ( TxnID,Amount ) VALUES (
                        ' @TxnID,@Amount )".
                        If Not dr.TxnID = "" Then
                            ' This is the key the existence check looks up, so a later run that
                            ' performs that check finds this row and takes the UPDATE branch.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlFooter = sqlFooter & "TxnID"
                            updateFooter = updateFooter & "@TxnID"
                        End If
                        If Not dr.TimeCreated = "" Then
                            ' The conversions match the UPDATE branch. A date, number or flag that
                            ' fails to parse throws here, before the INSERT is sent, and no row is
                            ' added.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlFooter = sqlFooter & ",TimeCreated"
                            updateFooter = updateFooter & ",@TimeCreated"
                        End If
                        If Not dr.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlFooter = sqlFooter & ",TimeModified"
                            updateFooter = updateFooter & ",@TimeModified"
                        End If
                        If Not dr.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlFooter = sqlFooter & ",EditSequence"
                            updateFooter = updateFooter & ",@EditSequence"
                        End If
                        If Not dr.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sqlFooter = sqlFooter & ",TxnNumber"
                            updateFooter = updateFooter & ",@TxnNumber"
                        End If
                        If Not dr.CustomerRef_ListID = "" Then
                            ' Unlike the UPDATE, an empty reference is not bound as DBNull. The
                            ' column is simply left out.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            sqlFooter = sqlFooter & ",CustomerRef_ListID"
                            updateFooter = updateFooter & ",@CustomerRef_ListID"
                        End If
                        If Not dr.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            sqlFooter = sqlFooter & ",CustomerRef_FullName"
                            updateFooter = updateFooter & ",@CustomerRef_FullName"
                        End If
                        If Not dr.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlFooter = sqlFooter & ",TxnDate"
                            updateFooter = updateFooter & ",@TxnDate"
                        End If
                        If Not dr.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sqlFooter = sqlFooter & ",RefNumber"
                            updateFooter = updateFooter & ",@RefNumber"
                        End If

                        If Not dr.ItemRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", dr.ItemRef_ListID)
                            sqlFooter = sqlFooter & ",ItemRef_ListID"
                            updateFooter = updateFooter & ",@ItemRef_ListID"
                        End If
                        If Not dr.ItemRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", dr.ItemRef_FullName)
                            sqlFooter = sqlFooter & ",ItemRef_FullName"
                            updateFooter = updateFooter & ",@ItemRef_FullName"
                        End If
                        If Not dr.InvSiteRef_ListID = "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", dr.InvSiteRef_ListID)
                            sqlFooter = sqlFooter & ",InvSiteRef_ListID"
                            updateFooter = updateFooter & ",@InvSiteRef_ListID"
                        End If
                        If Not dr.InvSiteRef_FullName = "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", dr.InvSiteRef_FullName)
                            sqlFooter = sqlFooter & ",InvSiteRef_FullName"
                            updateFooter = updateFooter & ",@InvSiteRef_FullName"
                        End If
                        If Not dr.InvSiteLocRef_ListID = "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", dr.InvSiteLocRef_ListID)
                            sqlFooter = sqlFooter & ",InvSiteLocRef_ListID"
                            updateFooter = updateFooter & ",@InvSiteLocRef_ListID"
                        End If
                        If Not dr.InvSiteLocRef_FullName = "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", dr.InvSiteLocRef_FullName)
                            sqlFooter = sqlFooter & ",InvSiteLocRef_FullName"
                            updateFooter = updateFooter & ",@InvSiteLocRef_FullName"
                        End If
                        If Not dr.Quantity = "" Then
                            ' Quantity, Rate, Amount and BalanceRemaining go through
                            ' Convert.ToDecimal under the current culture, as in the UPDATE.
                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dr.Quantity))
                            sqlFooter = sqlFooter & ",Quantity"
                            updateFooter = updateFooter & ",@Quantity"
                        End If
                        If Not dr.UnitOfMeasure = "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", dr.UnitOfMeasure)
                            sqlFooter = sqlFooter & ",UnitOfMeasure"
                            updateFooter = updateFooter & ",@UnitOfMeasure"
                        End If
                        If Not dr.OverrideUOMSetRef_ListID = "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dr.OverrideUOMSetRef_ListID)
                            sqlFooter = sqlFooter & ",OverrideUOMSetRef_ListID"
                            updateFooter = updateFooter & ",@OverrideUOMSetRef_ListID"
                        End If
                        If Not dr.OverrideUOMSetRef_FullName = "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dr.OverrideUOMSetRef_FullName)
                            sqlFooter = sqlFooter & ",OverrideUOMSetRef_FullName"
                            updateFooter = updateFooter & ",@OverrideUOMSetRef_FullName"
                        End If
                        If Not dr.Rate = "" Then
                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dr.Rate))
                            sqlFooter = sqlFooter & ",Rate"
                            updateFooter = updateFooter & ",@Rate"
                        End If
                        If Not dr.Amount = "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sqlFooter = sqlFooter & ",Amount"
                            updateFooter = updateFooter & ",@Amount"
                        End If
                        If Not dr.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(dr.BalanceRemaining))
                            sqlFooter = sqlFooter & ",BalanceRemaining"
                            updateFooter = updateFooter & ",@BalanceRemaining"
                        End If

                        ' Any non-empty string sorts after "", and Nothing compares as "", so this
                        ' test matches the Not ... = "" checks used for the other fields.
                        If dr.Desc > "" Then
                            ' The column name keeps its brackets in the INSERT list as well,
                            ' because DESC is reserved there too.
                            .Parameters.AddWithValue("@FooDesc", dr.Desc)
                            sqlFooter = sqlFooter & ",[Desc]"
                            updateFooter = updateFooter & ",@FooDesc"
                        End If
                        If Not dr.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            sqlFooter = sqlFooter & ",ARAccountRef_ListID"
                            updateFooter = updateFooter & ",@ARAccountRef_ListID"
                        End If
                        If Not dr.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            sqlFooter = sqlFooter & ",ARAccountRef_FullName"
                            updateFooter = updateFooter & ",@ARAccountRef_FullName"
                        End If
                        If Not dr.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dr.ClassRef_ListID)
                            sqlFooter = sqlFooter & ",ClassRef_ListID"
                            updateFooter = updateFooter & ",@ClassRef_ListID"
                        End If
                        If Not dr.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dr.ClassRef_FullName)
                            sqlFooter = sqlFooter & ",ClassRef_FullName"
                            updateFooter = updateFooter & ",@ClassRef_FullName"
                        End If

                        If Not dr.BilledDate = "" Then
                            .Parameters.AddWithValue("@BilledDate", Convert.ToDateTime(dr.BilledDate))
                            sqlFooter = sqlFooter & ",BilledDate"
                            updateFooter = updateFooter & ",@BilledDate"
                        End If
                        If Not dr.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dr.DueDate))
                            sqlFooter = sqlFooter & ",DueDate"
                            updateFooter = updateFooter & ",@DueDate"
                        End If
                        If Not dr.IsPaid = "" Then
                            ' Only "True" or "False", in any case, convert. Any other text throws
                            ' and the charge is not inserted.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(dr.IsPaid))
                            sqlFooter = sqlFooter & ",IsPaid"
                            updateFooter = updateFooter & ",@IsPaid"
                        End If
                        If Not dr.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlFooter = sqlFooter & ",ExternalGUID"
                            updateFooter = updateFooter & ",@ExternalGUID"
                        End If
                        If Not dr.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlFooter = sqlFooter & ",UserData"
                            updateFooter = updateFooter & ",@UserData"
                        End If

                        ' With TxnID, Amount and IsPaid present, the text becomes "INSERT INTO
                        ' charge ( TxnID,Amount,IsPaid ) VALUES ( @TxnID,@Amount,@IsPaid )". With
                        ' TxnID empty the column list opens with a comma, and with no field
                        ' present it is empty. SQL Server rejects either text and the charge goes
                        ' to the Catch.
                        sqlstmt = sqlstmt & sqlFooter & " ) VALUES ( " & updateFooter & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With
                    ' The affected-row count is not checked. The insert counts as done once
                    ' ExecuteNonQuery returns.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' This method increments gRowsAdded and gRowsUpdated but never resets them, so
                    ' the progress figure below counts up from whatever they held on entry.
                    gRowsAdded += 1
                End If

                ' Reports charges written so far against the overall total. Charges that failed
                ' are not counted.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Counts linked transactions only for charges whose own write succeeded. This sum
                ' is the total passed to ChildRecordEvent below.
                chargeLineCount += dr.linkedTxnList.Count

            Catch e As Exception
                ' The logged text is the SQL built so far, without parameter values. The loop then
                ' continues with the next charge.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & dr.TxnID & ". " & sqlstmt & " " & e.Message, gMyName, False)
                ' Recorded under TableNameQB with the charge's TxnID, alongside the log entry
                ' above, so each failed charge appears in both places.
                NewError(TableNameQB, "Populating Sql server db", e.Message, dr.TxnID)
            End Try
        Next

        ' Runs only after every charge has been processed. It covers the whole list again,
        ' including charges whose own write failed in the first pass.
        If gSupportSubTablesPopulate Then
            ' Walks the same list in the same order as the first pass.
            For Each dr In _chargeList
                ' A nonzero count converts to True. Charges with no linked transactions are
                ' skipped here, so their existing child rows are not touched.
                If dr.linkedTxnList.Count Then
                    ' Tested only for charges that have linked rows. Stopping here leaves the
                    ' linked rows of earlier charges already rewritten.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Called before any insert for this charge, so the rows written below take the
                    ' place of its earlier linked rows rather than adding to them.
                    DeleteChildRecordFromDB("linkedtxnret", dr.TxnID)
                    ' Announces the child table before its rows are written. The matching call
                    ' with an empty name after the inner loop closes it.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' Reset for each charge, so progress restarts at 1 for every charge. For two
                    ' charges with 2 and 3 linked rows the total is 5, and the events are (1,5),
                    ' (2,5), then (1,5), (2,5), (3,5).
                    Dim count As Long = 0
                    For Each lField In dr.linkedTxnList
                        Try
                            ' Incremented at the top of the Try, so a row that fails still
                            ' advances the progress count.
                            count += 1
                            ' Progress is the position within this charge's linked list, reported
                            ' against the total gathered in the first pass.
                            RaiseEvent ChildRecordEvent(count, chargeLineCount)
                            ' Uses the same column and parameter list scheme as the charge INSERT,
                            ' reset for every linked row.
                            sqlFooter = ""
                            updateFooter = ""
                            sqlstmt = "INSERT INTO linkedtxnret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                If Not lField.TxnID = "" Then
                                    ' The first column again has no leading comma. A linked row
                                    ' without a TxnID therefore gives a list that starts with a
                                    ' comma, SQL Server rejects it, and the row is logged as
                                    ' failed.
                                    .Parameters.AddWithValue("@TxnID", lField.TxnID)
                                    sqlFooter = sqlFooter & "TxnID"
                                    updateFooter = updateFooter & "@TxnID"
                                End If
                                If Not lField.TxnType = "" Then
                                    .Parameters.AddWithValue("@TxnType", lField.TxnType)
                                    sqlFooter = sqlFooter & ",TxnType"
                                    updateFooter = updateFooter & ",@TxnType"
                                End If
                                If Not lField.TxnDate = "" Then
                                    ' Converted under the current culture. Text that fails throws
                                    ' before the INSERT, and only this linked row is lost.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lField.TxnDate))
                                    sqlFooter = sqlFooter & ",TxnDate"
                                    updateFooter = updateFooter & ",@TxnDate"
                                End If
                                If Not lField.RefNumber = "" Then
                                    .Parameters.AddWithValue("@RefNumber", lField.RefNumber)
                                    sqlFooter = sqlFooter & ",RefNumber"
                                    updateFooter = updateFooter & ",@RefNumber"
                                End If
                                If Not lField.LinkType = "" Then
                                    .Parameters.AddWithValue("@LinkType", lField.LinkType)
                                    sqlFooter = sqlFooter & ",LinkType"
                                    updateFooter = updateFooter & ",@LinkType"
                                End If
                                If Not lField.Amount = "" Then
                                    ' Converted with Convert.ToDecimal under the current culture,
                                    ' as in the charge statements.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lField.Amount))
                                    sqlFooter = sqlFooter & ",Amount"
                                    updateFooter = updateFooter & ",@Amount"
                                End If
                                ' The parent key is taken from the linked record itself, not from
                                ' dr.TxnID.
                                If Not lField.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lField.PARENT_IDKEY)
                                    sqlFooter = sqlFooter & ",PARENT_IDKEY"
                                    updateFooter = updateFooter & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number. Any other value is sent as
                                ' text, and SQL Server converts it to the column type.
                                If Not lField.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", lField.SeqNum.ToString)
                                    sqlFooter = sqlFooter & ",SeqNum"
                                    updateFooter = updateFooter & ",@SeqNum"
                                End If

                                ' With TxnID, TxnType and a SeqNum of 0 present, the text becomes
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@SeqNum )".
                                sqlstmt = sqlstmt & sqlFooter & " ) VALUES ( " & updateFooter & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlstmt
                            End With
                            ' Each linked row is its own statement. The old rows were deleted
                            ' before this loop, so a row that fails here is simply missing
                            ' afterwards while the other rows are still inserted.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Catch ex As Exception
                            ' Logged with the linked record's TxnID, not the charge's, and the
                            ' loop moves on to the next linked row.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & lField.TxnID & ". " & sqlstmt & " " & ex.Message, gMyName, False)
                            ' Recorded under the fixed name "LinkedTxn" rather than TableNameQB,
                            ' which keeps linked-row failures apart from charge failures.
                            NewError("LinkedTxn", "Populating Sql server db", ex.Message, lField.TxnID)
                        End Try
                    Next
                    ' Sent after the inner loop whether or not any row failed, since each failure
                    ' is caught inside it.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If

    End Sub

#End Region

End Class
