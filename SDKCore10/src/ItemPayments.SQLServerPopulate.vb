' Copies a list of item payment records from memory into a SQL Server table in two passes over the
' same list. The first pass counts the rows that already carry each record's ListID, then builds
' either a parameterized UPDATE or an INSERT column by column. Some columns are added only when
' the record supplies a value, while the reference and custom fields are written as NULL when
' empty. The second pass calls DeleteListRecordFromDB for each ListID in the items table and then
' inserts a short summary row there. Both passes share the open connection oConnSQL, the command
' object commandSQL, the row counters and the gCancel flag, and a failing record is logged and
' skipped rather than ending the run.
Partial Public Class ItemPayments
    ''' <summary>
    ''' Populates local SQL Server DB with this table's recordset
    ''' </summary>
    Private Sub SQLServerPopulate(_itemPaymentList As List(Of ItemPayment))
        ' SQL holds only the ListID lookup query. SQLBuilder carries the UPDATE or INSERT text
        ' being assembled, and both catch blocks append it to the log entry, so a failing record
        ' shows the statement as far as it had been built.
        Dim SQL As String = ""
        Dim SQLBuilder As String = ""
        ' For inserts, the column list and the placeholder list grow side by side in these two
        ' strings, one entry each per written column, so their order must match. They are joined
        ' into SQLBuilder only after every column has been decided.
        Dim SQLBuilderFields As String = ""
        Dim SQLBuilderValues As String = ""
        ' Because it is declared outside the loop, myCount keeps its value from one record to the
        ' next and is refreshed only when the lookup under the flag check runs. ExecuteScalar
        ' returns the COUNT as an Object, so the comparison with 0 further down is late bound.
        Dim myCount As Object = 0
        ' Each record is handled inside its own Try, so one bad value or failed command costs only
        ' that record and the loop carries on with the next.
        For Each rec In _itemPaymentList
            Try
                ' Checked before any work on the record, so a cancel takes effect between records.
                ' Exit Sub leaves the whole method, so a cancel during this pass also means the
                ' items pass below never runs.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                ' Cleared before the lookup so that, if the count query throws, the log entry does
                ' not show the previous record's statement.
                SQLBuilder = ""

                ' Raised once per record, so listeners receive the same status text for every
                ' record in the list.
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)

                ' The existence check runs only when at least one of these three flags holds. When
                ' none does, no query is sent and the branch below uses myCount as it stands,
                ' which is 0 until a lookup has run, so those records take the insert path.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' A table name cannot be passed as a SQL parameter, so it is concatenated into
                    ' the text, while the ListID value is bound through @ListID.
                    SQL = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(SQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", rec.ListID)
                    ' Any count above zero, including several rows that share the ListID, sends
                    ' the record to the UPDATE branch, which then rewrites every row carrying that
                    ' ListID.
                    myCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                ' Example: a ListID already stored once gives a count of 1, so an UPDATE runs and
                ' gRowsUpdated rises by one. A count of 0 builds an INSERT and raises gRowsAdded
                ' instead.
                If myCount > 0 Then
                    '******************************* UPDATE
                    SQLBuilder = "UPDATE " & TableNameDB & " Set "
                    'create sql parameters and values
                    commandSQL = New SqlClient.SqlCommand
                    ' Each SET entry adds its parameter and its text together, so a placeholder
                    ' never appears without a bound value. Every entry after TimeCreated starts
                    ' with a comma because TimeCreated is the only one written without one.
                    With commandSQL
                        .Parameters.Clear()

                        If rec.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the string using the current culture. A
                            ' value it cannot read throws, and the catch below logs the record and
                            ' skips it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
                            SQLBuilder = SQLBuilder & "TimeCreated=@TimeCreated"
                        End If

                        If rec.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
                            SQLBuilder = SQLBuilder & ",TimeModified=@TimeModified"
                        End If

                        ' Fields handled like this one are put in the SET list only when
                        ' non-empty. An empty value therefore leaves the stored column untouched
                        ' rather than blanking it.
                        If rec.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rec.EditSequence)
                            SQLBuilder = SQLBuilder & ",EditSequence=@EditSequence"
                        End If

                        If rec.Name <> "" Then
                            .Parameters.AddWithValue("@Name", rec.Name)
                            SQLBuilder = SQLBuilder & ",Name=@Name"
                        End If

                        If rec.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", rec.BarCodeValue)
                            SQLBuilder = SQLBuilder & ",BarCodeValue=@BarCodeValue"
                        End If

                        If rec.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only the strings True or False, ignoring
                            ' case and surrounding white space. Anything else, such as 1 or yes,
                            ' throws, and the catch skips the record.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(rec.IsActive))
                            SQLBuilder = SQLBuilder & ",IsActive=@IsActive"
                        End If

                        ' The class, description, deposit account, payment method and custom
                        ' fields follow a different rule. They are always in the SET list and are
                        ' bound to DBNull when empty, so an empty value clears the stored column
                        ' to NULL.
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", rec.ClassRef_ListID)

                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If

                        ' Appended outside the If so the column is written in both branches.
                        ' Moving it inside would stop empty values from clearing the column.
                        SQLBuilder = SQLBuilder & ",ClassRef_ListID=@ClassRef_ListID"

                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", rec.ClassRef_FullName)

                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",ClassRef_FullName=@ClassRef_FullName"

                        If rec.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", rec.ItemDesc)

                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",ItemDesc=@ItemDesc"

                        If rec.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", rec.DepositToAccountRef_ListID)

                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"

                        If rec.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", rec.DepositToAccountRef_FullName)

                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"

                        If rec.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", rec.PaymentMethodRef_ListID)

                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"

                        If rec.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", rec.PaymentMethodRef_FullName)

                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"

                        ' ExternalGUID goes back to the conditional rule, so an empty value leaves
                        ' the stored GUID unchanged.
                        If rec.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rec.ExternalGUID)
                            SQLBuilder = SQLBuilder & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' Each of the fifteen custom fields is written unconditionally and set to
                        ' NULL when empty, in the same pattern as the reference fields above.
                        If rec.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", rec.CustomField1)

                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField1=@CustomField1"

                        If rec.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", rec.CustomField2)

                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField2=@CustomField2"

                        If rec.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", rec.CustomField3)

                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField3=@CustomField3"

                        If rec.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", rec.CustomField4)

                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField4=@CustomField4"

                        If rec.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", rec.CustomField5)

                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField5=@CustomField5"

                        If rec.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", rec.CustomField6)

                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField6=@CustomField6"

                        If rec.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", rec.CustomField7)

                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField7=@CustomField7"

                        If rec.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", rec.CustomField8)

                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField8=@CustomField8"

                        If rec.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", rec.CustomField9)

                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField9=@CustomField9"

                        If rec.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", rec.CustomField10)

                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField10=@CustomField10"

                        If rec.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", rec.CustomField11)

                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField11=@CustomField11"

                        If rec.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", rec.CustomField12)

                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField12=@CustomField12"

                        If rec.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", rec.CustomField13)

                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField13=@CustomField13"

                        If rec.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", rec.CustomField14)

                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField14=@CustomField14"

                        If rec.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", rec.CustomField15)

                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If

                        SQLBuilder = SQLBuilder & ",CustomField15=@CustomField15"

                        ' UserData is set only when non-empty, so an empty value keeps whatever
                        ' the database already holds in that column.
                        If rec.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rec.UserData)
                            SQLBuilder = SQLBuilder & ",UserData=@UserData"
                        End If

                        ' When the flag is on, LSData is derived from the two timestamps. Created
                        ' and modified both at 10:00 gives QBAdded, and created 10:00 with
                        ' modified 10:05 gives QBUpdated. A modified time earlier than the created
                        ' time matches neither branch, so LSData is left out. Date.Parse throws on
                        ' an empty or unreadable time, which sends the whole record to the catch.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            'LSData
                            If Date.Parse(rec.TimeCreated) = Date.Parse(rec.TimeModified) Then
                                'Inserted record
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLBuilder = SQLBuilder & ",LSData=@LSData"
                            ElseIf Date.Parse(rec.TimeCreated) < Date.Parse(rec.TimeModified) Then
                                'Updated record
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLBuilder = SQLBuilder & ",LSData=@LSData"
                            End If
                        End If

                        ' Without TimeCreated the SET list would start with a comma.
                        SQLBuilder = SQLBuilder.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")

                        ' The WHERE clause is added only when the record has a ListID. It uses the
                        ' same ListID as the count lookup, so the rows that were counted are the
                        ' ones updated.
                        If rec.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", rec.ListID)
                            SQLBuilder = SQLBuilder & " WHERE ListID=@ListID"
                        End If

                        ' The command was created without a connection, so it is attached here to
                        ' the shared oConnSQL. That connection must already be open, since nothing
                        ' in this method opens it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLBuilder
                    End With

                    'run sql command
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command does not close oConnSQL, which stays open for the next
                    ' record and for the second pass.
                    commandSQL.Dispose()

                    ' Incremented only after ExecuteNonQuery returns, so a failed update is not
                    ' counted. This method never resets the counter.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    '******************************* Insert
                    SQLBuilderFields = ""
                    SQLBuilderValues = ""
                    ' Unlike the update, the insert names only the reference columns that have a
                    ' value. Empty references are left out entirely, so those columns take
                    ' whatever default the table defines, while the custom fields are still
                    ' inserted as explicit NULLs.
                    SQLBuilder = "INSERT INTO " & TableNameDB & " ( "
                    'create sql parameters and values
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' ListID heads both lists and is the only entry written without a leading
                        ' comma, so every later column and placeholder carries its own comma.
                        If rec.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", rec.ListID)
                            SQLBuilderFields = SQLBuilderFields & "ListID"
                            SQLBuilderValues = SQLBuilderValues & "@ListID"
                        End If

                        If rec.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
                            SQLBuilderFields = SQLBuilderFields & ",TimeCreated"
                            SQLBuilderValues = SQLBuilderValues & ",@TimeCreated"
                        End If

                        If rec.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
                            SQLBuilderFields = SQLBuilderFields & ",TimeModified"
                            SQLBuilderValues = SQLBuilderValues & ",@TimeModified"
                        End If

                        If rec.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rec.EditSequence)
                            SQLBuilderFields = SQLBuilderFields & ",EditSequence"
                            SQLBuilderValues = SQLBuilderValues & ",@EditSequence"
                        End If

                        If rec.Name <> "" Then
                            .Parameters.AddWithValue("@Name", rec.Name)
                            SQLBuilderFields = SQLBuilderFields & ",Name"
                            SQLBuilderValues = SQLBuilderValues & ",@Name"
                        End If

                        If rec.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", rec.BarCodeValue)
                            SQLBuilderFields = SQLBuilderFields & ",BarCodeValue"
                            SQLBuilderValues = SQLBuilderValues & ",@BarCodeValue"
                        End If

                        If rec.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(rec.IsActive))
                            SQLBuilderFields = SQLBuilderFields & ",IsActive"
                            SQLBuilderValues = SQLBuilderValues & ",@IsActive"
                        End If

                        ' Here an empty reference field produces neither a column nor a parameter,
                        ' unlike the update branch, which would write NULL.
                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", rec.ClassRef_ListID)
                            SQLBuilderFields = SQLBuilderFields & ",ClassRef_ListID"
                            SQLBuilderValues = SQLBuilderValues & ",@ClassRef_ListID"
                        End If

                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", rec.ClassRef_FullName)
                            SQLBuilderFields = SQLBuilderFields & ",ClassRef_FullName"
                            SQLBuilderValues = SQLBuilderValues & ",@ClassRef_FullName"
                        End If

                        If rec.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", rec.ItemDesc)
                            SQLBuilderFields = SQLBuilderFields & ",ItemDesc"
                            SQLBuilderValues = SQLBuilderValues & ",@ItemDesc"
                        End If

                        If rec.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", rec.DepositToAccountRef_ListID)
                            SQLBuilderFields = SQLBuilderFields & ",DepositToAccountRef_ListID"
                            SQLBuilderValues = SQLBuilderValues & ",@DepositToAccountRef_ListID"
                        End If

                        If rec.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", rec.DepositToAccountRef_FullName)
                            SQLBuilderFields = SQLBuilderFields & ",DepositToAccountRef_FullName"
                            SQLBuilderValues = SQLBuilderValues & ",@DepositToAccountRef_FullName"
                        End If

                        If rec.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", rec.PaymentMethodRef_ListID)
                            SQLBuilderFields = SQLBuilderFields & ",PaymentMethodRef_ListID"
                            SQLBuilderValues = SQLBuilderValues & ",@PaymentMethodRef_ListID"
                        End If

                        If rec.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", rec.PaymentMethodRef_FullName)
                            SQLBuilderFields = SQLBuilderFields & ",PaymentMethodRef_FullName"
                            SQLBuilderValues = SQLBuilderValues & ",@PaymentMethodRef_FullName"
                        End If

                        If rec.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rec.ExternalGUID)
                            SQLBuilderFields = SQLBuilderFields & ",ExternalGUID"
                            SQLBuilderValues = SQLBuilderValues & ",@ExternalGUID"
                        End If

                        ' Custom fields are always listed in both strings, bound to the text or to
                        ' DBNull, so each insert names all fifteen of them.
                        If rec.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", rec.CustomField1)

                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField1"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField1"

                        If rec.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", rec.CustomField2)

                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField2"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField2"

                        If rec.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", rec.CustomField3)

                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField3"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField3"

                        If rec.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", rec.CustomField4)

                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField4"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField4"

                        If rec.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", rec.CustomField5)

                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField5"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField5"

                        If rec.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", rec.CustomField6)

                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField6"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField6"

                        If rec.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", rec.CustomField7)

                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField7"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField7"

                        If rec.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", rec.CustomField8)

                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField8"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField8"

                        If rec.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", rec.CustomField9)

                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField9"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField9"

                        If rec.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", rec.CustomField10)

                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField10"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField10"

                        If rec.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", rec.CustomField11)

                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField11"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField11"

                        If rec.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", rec.CustomField12)

                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField12"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField12"

                        If rec.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", rec.CustomField13)

                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField13"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField13"

                        If rec.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", rec.CustomField14)

                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField14"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField14"

                        If rec.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", rec.CustomField15)

                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If

                        SQLBuilderFields = SQLBuilderFields & ",CustomField15"
                        SQLBuilderValues = SQLBuilderValues & ",@CustomField15"

                        If rec.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rec.UserData)
                            SQLBuilderFields = SQLBuilderFields & ",UserData"
                            SQLBuilderValues = SQLBuilderValues & ",@UserData"
                        End If

                        ' Same LSData rule as in the update branch: equal times give QBAdded, a
                        ' later modified time gives QBUpdated, and otherwise no LSData column is
                        ' inserted.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            'LSData
                            If Date.Parse(rec.TimeCreated) = Date.Parse(rec.TimeModified) Then
                                'Inserted record
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                SQLBuilderFields = SQLBuilderFields & ",LSData"
                                SQLBuilderValues = SQLBuilderValues & ",@LSData"
                            ElseIf Date.Parse(rec.TimeCreated) < Date.Parse(rec.TimeModified) Then
                                'Updated record
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                SQLBuilderFields = SQLBuilderFields & ",LSData"
                                SQLBuilderValues = SQLBuilderValues & ",@LSData"
                            End If
                        End If

                        ' Example: a record with only ListID, TimeCreated and Name, with the flag
                        ' off, yields INSERT INTO t (
                        ' ListID,TimeCreated,Name,CustomField1,…,CustomField15 ) VALUES (
                        ' @ListID,@TimeCreated,@Name,@CustomField1,…,@CustomField15 ), and the
                        ' custom parameters are bound to DBNull.
                        SQLBuilder = SQLBuilder & SQLBuilderFields & " ) VALUES ( " & SQLBuilderValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLBuilder
                    End With

                    'run sql command
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Like the update counter, this is raised only after the statement succeeds
                    ' and is never reset here.
                    GlobalVariable.gRowsAdded += 1
                End If
                ' Progress is reported as the running added-plus-updated total against
                ' gtotalRecord. Records that fail are not counted, so the reported count can end
                ' below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log entry names the ListID and the statement text, and NewError then records
                ' the failure under TableNameQB. Neither call rethrows, so the loop continues with
                ' the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & rec.ListID & ". " & SQLBuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        ' The second pass runs over the same list for every record, including those whose write
        ' failed in the first pass. For each record it writes a row into the items table holding
        ' only its identity fields and the name of the table with the full record.
        For Each row In _itemPaymentList
            Try
                ' The status text is fixed rather than built from TableNameQB, so listeners see
                ' the same message for every record in this pass.
                RaiseEvent StatusEvent("Sending to database: Item")

                ' A cancel here stops the items pass part way, leaving items rows written only for
                ' the records handled so far.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Called before the new items row is built, so the insert below never checks for
                ' an existing row itself. If this call throws, SQLBuilder still holds the previous
                ' record's statement, and that is what the catch logs.
                DeleteListRecordFromDB("items", row.ListID, False)

                SQLBuilderFields = ""
                SQLBuilderValues = ""
                SQLBuilder = "INSERT INTO items ( "
                'create sql parameters and values
                commandSQL = New SqlClient.SqlCommand
                With commandSQL
                    .Parameters.Clear()

                    If row.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", row.ListID)
                        SQLBuilderFields = SQLBuilderFields & "ListID"
                        SQLBuilderValues = SQLBuilderValues & "@ListID"
                    End If

                    If row.Name <> "" Then
                        ' The record's Name is stored in the FullName column of items.
                        .Parameters.AddWithValue("@FullName", row.Name)
                        SQLBuilderFields = SQLBuilderFields & ",FullName"
                        SQLBuilderValues = SQLBuilderValues & ",@FullName"
                    End If

                    ' TableName is always written, tagging each items row with TableNameDB as the
                    ' table that holds the full record.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLBuilderFields = SQLBuilderFields & ",TableName"
                    SQLBuilderValues = SQLBuilderValues & ",@TableName"

                    If row.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", row.BarCodeValue)
                        SQLBuilderFields = SQLBuilderFields & ",BarCodeValue"
                        SQLBuilderValues = SQLBuilderValues & ",@BarCodeValue"
                    End If

                    If row.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", row.ExternalGUID)
                        SQLBuilderFields = SQLBuilderFields & ",ExternalGUID"
                        SQLBuilderValues = SQLBuilderValues & ",@ExternalGUID"
                    End If

                    ' Example: a record with ListID and Name but no bar code or GUID gives INSERT
                    ' INTO items ( ListID,FullName,TableName ) VALUES (
                    ' @ListID,@FullName,@TableName ).
                    SQLBuilder = SQLBuilder & SQLBuilderFields & " ) VALUES ( " & SQLBuilderValues & " )"

                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLBuilder
                End With

                'run sql command
                commandSQL.ExecuteNonQuery()
                ' This pass neither touches the row counters nor raises RecordEvent, so the
                ' progress reported by the first pass is final.
                commandSQL.Dispose()
            Catch ex As Exception
                ' Failures here are logged and recorded the same way as in the first pass, and the
                ' loop moves on to the next record.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & row.ListID & ". " & SQLBuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try

        Next
    End Sub

End Class
