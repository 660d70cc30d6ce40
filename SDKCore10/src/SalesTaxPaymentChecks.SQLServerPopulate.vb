'Imports Interop.QBFC16
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class SalesTaxPaymentChecks


#Region "Events"


#End Region

#Region "Database - SQL Server"

    ''' <summary>
    ''' Writes a list of sales tax payment checks to SQL Server in two passes over the same list.
    ''' The first pass adds or updates one main-table row per check. The second pass, run only when
    ''' gSupportSubTablesPopulate is set, deletes and re-inserts each check's line rows. It relies
    ''' on the shared open connection oConnSQL and the shared commandSQL field, and it reports
    ''' progress through StatusEvent, RecordEvent, ChildTableEvent and ChildRecordEvent. Checking
    ''' gCancel between records lets a caller stop the run part way.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        ' Holds only the existence query, so that strSQL keeps the statement being built. The
        ' Catch blocks write strSQL to the log.
        Dim strSQLx As String = ""
        ' Shared by the UPDATE, INSERT and child INSERT builders and reset before each use. After
        ' a failure it still holds whatever statement text had been built so far.
        Dim strSQL As String = ""
        Dim strName As String = ""
        Dim strValues As String = ""

        ' Declared as Object because ExecuteScalar returns Object. It lives outside the loop and
        ' starts at 0, so when no existence query runs for the first record, that record goes down
        ' the INSERT branch. When the query is skipped for a later record, the comparison uses the
        ' value left from earlier.
        Dim iCount As Object = 0

        ' Sums the line counts of every check whose main row was written without error. The second
        ' pass passes this sum to ChildRecordEvent as the total.
        Dim totalCount As Long = 0

        'Populate Main table -----------------------------------------------------------------
        For Each dr As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            ' Each record has its own Try, so a bad value or a failed statement logs an error for
            ' that TxnID and the loop moves on to the next check.
            Try
                ' Checked at the start of every record. Exit Sub leaves the rest of the main
                ' records unwritten and also skips the whole sub-table pass.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Cleared so that, if the existence query throws, the error log shows no statement
                ' text left over from the previous record.
                strSQL = ""
                RaiseEvent StatusEvent("Sending to database: " + TableNameQB)
                'Check to see if we are supporting UserData and if we are appending data
                'If we only look for an update, we are doing a full update, therefore we can assume it is inserted
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then

                    ' Counts the rows already stored under this TxnID. The value is passed as a
                    ' parameter rather than joined into the text.
                    strSQLx = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(strSQLx, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' ExecuteScalar returns the COUNT(*) as a boxed integer. The comparison on the
                    ' next line works through late binding on the Object.
                    iCount = commandSQL.ExecuteScalar()
                End If
                ' A count of 1 or more takes the UPDATE path. A count of 0 takes the INSERT path.
                ' For example, a TxnID already stored once gives 1 and is updated in place.
                If iCount > 0 Then
                    'Update the records as it already exists
                    strSQL = "UPDATE salestaxpaymentcheck" + " Set "
                    ' A fresh command with no connection yet. The connection, type and text are
                    ' set at the end of the With block, after the SQL string is complete.
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET item written without a leading comma. When
                        ' it is empty, the text starts with "Set ,", and the Replace below strips
                        ' that comma.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            strSQL = strSQL + "TimeCreated=@TimeCreated"
                        End If

                        ' Date and number columns are only added to SET when the source string is
                        ' non-empty. An empty value leaves the stored column as it was. A string
                        ' that cannot be converted throws and is handled by the record's Catch.
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            strSQL = strSQL + ",TimeModified=@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            strSQL = strSQL + ",EditSequence=@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            ' Int32.Parse throws on any non-integer text, such as a decimal point
                            ' or a blank with spaces. That throw sends the record to the Catch
                            ' without writing it.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            strSQL = strSQL + ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference columns are always part of SET. An empty source value writes
                        ' DBNull, so clearing a value at the source clears the column too. Because
                        ' these columns are always present, SET never ends up empty.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If

                        ' Added outside the If on purpose, since the parameter exists in both
                        ' branches.
                        strSQL = strSQL + ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"

                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            strSQL = strSQL + ",TxnDate=@TxnDate"
                        End If

                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",BankAccountRef_ListID=@BankAccountRef_ListID"

                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",BankAccountRef_FullName=@BankAccountRef_FullName"

                        ' Convert.ToDecimal uses the current culture, so the Amount text must
                        ' match the thread's decimal separator.
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            strSQL = strSQL + ",Amount=@Amount"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",RefNumber=@RefNumber"

                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",[Memo]=@FooMemo"

                        ' The same always-set-or-null pattern is used for all nine address
                        ' columns, from Addr1 through Note.
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Addr1=@Address_Addr1"

                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Addr2=@Address_Addr2"

                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Addr3=@Address_Addr3"

                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Addr4=@Address_Addr4"

                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Addr5=@Address_Addr5"

                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_City=@Address_City"

                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_State=@Address_State"

                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_PostalCode=@Address_PostalCode"

                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Country=@Address_Country"

                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If

                        strSQL = strSQL + ",Address_Note=@Address_Note"

                        ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                        ' letter case. Text such as "1" or "yes" throws, and the record is then
                        ' skipped by the Catch.
                        If dr.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            strSQL = strSQL + ",IsToBePrinted=@IsToBePrinted"
                        End If

                        ' ExternalGUID and UserData follow the date-and-number pattern: they are
                        ' left out of SET when empty, so an existing stored value is never cleared
                        ' here.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            strSQL = strSQL + ",ExternalGUID=@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            strSQL = strSQL + ",UserData=@UserData"
                        End If

                        strSQL = strSQL.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        ' Limits the update to the row with the same TxnID that the existence
                        ' query counted.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            strSQL = strSQL + " WHERE TxnID=@TxnID"
                        End If

                        ' The command is linked to the shared connection only here, after every
                        ' parameter and the text are ready.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counts one per UPDATE statement executed, not per row affected. RecordEvent
                    ' uses this counter.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'Insert the records as it does not exists
                    strName = ""
                    ' The column list and value list grow in lockstep, so the nth column name
                    ' always lines up with the nth parameter placeholder.
                    strValues = ""
                    strSQL = "INSERT INTO salestaxpaymentcheck" + " ( "

                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the first column and is written without a comma. Every later
                        ' column adds ",name" to one list and ",@name" to the other.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            strName = strName + "TxnID"
                            strValues = strValues + "@TxnID"
                        End If

                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            strName = strName + ",TimeCreated"
                            strValues = strValues + ",@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            strName = strName + ",TimeModified"
                            strValues = strValues + ",@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            strName = strName + ",EditSequence"
                            strValues = strValues + ",@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            strName = strName + ",TxnNumber"
                            strValues = strValues + ",@TxnNumber"
                        End If

                        ' Unlike the UPDATE branch, an empty reference or address value is simply
                        ' left out of the INSERT. The column then gets whatever the table supplies
                        ' for omitted columns.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            strName = strName + ",PayeeEntityRef_ListID"
                            strValues = strValues + ",@PayeeEntityRef_ListID"
                        End If

                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            strName = strName + ",PayeeEntityRef_FullName"
                            strValues = strValues + ",@PayeeEntityRef_FullName"
                        End If

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            strName = strName + ",TxnDate"
                            strValues = strValues + ",@TxnDate"
                        End If

                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                            strName = strName + ",BankAccountRef_ListID"
                            strValues = strValues + ",@BankAccountRef_ListID"
                        End If

                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                            strName = strName + ",BankAccountRef_FullName"
                            strValues = strValues + ",@BankAccountRef_FullName"
                        End If

                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            strName = strName + ",Amount"
                            strValues = strValues + ",@Amount"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            strName = strName + ",RefNumber"
                            strValues = strValues + ",@RefNumber"
                        End If

                        ' The same @FooMemo and [Memo] pairing as in the UPDATE branch, so that
                        ' both statements bind the memo the same way.
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            strName = strName + ",[Memo]"
                            strValues = strValues + ",@FooMemo"
                        End If

                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            strName = strName + ",Address_Addr1"
                            strValues = strValues + ",@Address_Addr1"
                        End If

                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            strName = strName + ",Address_Addr2"
                            strValues = strValues + ",@Address_Addr2"
                        End If

                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            strName = strName + ",Address_Addr3"
                            strValues = strValues + ",@Address_Addr3"
                        End If

                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            strName = strName + ",Address_Addr4"
                            strValues = strValues + ",@Address_Addr4"
                        End If

                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            strName = strName + ",Address_Addr5"
                            strValues = strValues + ",@Address_Addr5"
                        End If

                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            strName = strName + ",Address_City"
                            strValues = strValues + ",@Address_City"
                        End If

                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            strName = strName + ",Address_State"
                            strValues = strValues + ",@Address_State"
                        End If

                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            strName = strName + ",Address_PostalCode"
                            strValues = strValues + ",@Address_PostalCode"
                        End If

                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            strName = strName + ",Address_Country"
                            strValues = strValues + ",@Address_Country"
                        End If

                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            strName = strName + ",Address_Note"
                            strValues = strValues + ",@Address_Note"
                        End If

                        ' The same "True"/"False" rule applies here. Any other text throws before
                        ' the row is inserted.
                        If dr.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            strName = strName + ",IsToBePrinted"
                            strValues = strValues + ",@IsToBePrinted"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            strName = strName + ",ExternalGUID"
                            strValues = strValues + ",@ExternalGUID"
                        End If

                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            strName = strName + ",UserData"
                            strValues = strValues + ",@UserData"
                        End If

                        ' For example, a check with only TxnID and Amount gives "INSERT INTO
                        ' salestaxpaymentcheck ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        strSQL = strSQL + strName + " ) VALUES ( " + strValues + " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counts one per INSERT executed. It is added to gRowsUpdated for the progress
                    ' total.
                    GlobalVariable.gRowsAdded += 1
                End If


                ' Reports the running sum of added and updated rows against gtotalRecord. It fires
                ' only after a record's statement has succeeded.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                ' Reached only on success. A check whose main row failed still has its lines
                ' written in the second pass, but those lines are not counted in totalCount.
                totalCount += dr.salesTaxPaymentCheckLineRetList.Count
            Catch ex As Exception
                ' The log line carries the TxnID and the statement text built so far, so a failing
                ' column or value can be traced back to its record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + dr.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                ' Also records the failure through NewError under TableNameQB, alongside the log
                ' entry.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                ' Moves on to the next check. The remaining records and the sub-table pass still
                ' run.
                Continue For
            End Try

        Next

        'Populate Sub-Table(s) -----------------------------------------------------------------
        If gSupportSubTablesPopulate = True Then

            ' The second pass walks the same list again, independent of whether each main row
            ' succeeded in the first pass.
            For Each dr As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                ' Checks with no lines are skipped entirely. Any child rows already stored for
                ' them are not deleted.
                If dr.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    Try
                        ' Cancellation is checked per check that has lines, not per line, so the
                        ' lines of the current check always finish first.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete only related sub-table as we will re-insert them again
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", dr.TxnID)
                        ' Runs after this check's existing child rows were deleted by TxnID.
                        ' Re-inserting the full line list therefore replaces the old lines instead
                        ' of adding duplicates.
                        RaiseEvent ChildTableEvent("SalesTaxPaymentCheckLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")

                        ' Restarts at 0 for each check, while totalCount covers every check. For
                        ' example, two checks with 3 and 4 lines report 1 to 3 of 7, then 1 to 4
                        ' of 7.
                        Dim lineCount As Long = 0
                        For Each drLine As SalesTaxPaymentCheckLineRet In dr.salesTaxPaymentCheckLineRetList
                            lineCount += 1
                            RaiseEvent ChildRecordEvent(CInt(lineCount), CInt(totalCount))

                            strName = ""
                            strValues = ""
                            strSQL = "INSERT INTO salestaxpaymentchecklineret" + " ( "

                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()


                                ' TxnLineID is the first column without a comma, using the same
                                ' lockstep column and value building as the main INSERT.
                                If drLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", drLine.TxnLineID)
                                    strName = strName + "TxnLineID"
                                    strValues = strValues + "@TxnLineID"
                                End If

                                If drLine.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", drLine.ItemSalesTaxRef_ListID)
                                    strName = strName + ",ItemSalesTaxRef_ListID"
                                    strValues = strValues + ",@ItemSalesTaxRef_ListID"
                                End If

                                If drLine.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", drLine.ItemSalesTaxRef_FullName)
                                    strName = strName + ",ItemSalesTaxRef_FullName"
                                    strValues = strValues + ",@ItemSalesTaxRef_FullName"
                                End If

                                If drLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(drLine.Amount))
                                    strName = strName + ",Amount"
                                    strValues = strValues + ",@Amount"
                                End If

                                If drLine.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(drLine.TaxAmount))
                                    strName = strName + ",TaxAmount"
                                    strValues = strValues + ",@TaxAmount"
                                End If

                                ' The parent link comes from the line object's own PARENT_IDKEY,
                                ' not from dr.TxnID, and is left out when empty.
                                If drLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", drLine.PARENT_IDKEY)
                                    strName = strName + ",PARENT_IDKEY"
                                    strValues = strValues + ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other number is sent
                                ' as its string form, and the server converts it to the column's
                                ' type.
                                If drLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", drLine.SeqNum.ToString())
                                    strName = strName + ",SeqNum"
                                    strValues = strValues + ",@SeqNum"
                                End If

                                ' For example, a line with a TxnLineID, an Amount and a SeqNum
                                ' gives "INSERT INTO salestaxpaymentchecklineret (
                                ' TxnLineID,Amount,SeqNum ) VALUES ( @TxnLineID,@Amount,@SeqNum
                                ' )".
                                strSQL = strSQL + strName + " ) VALUES ( " + strValues + " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' Each line is its own statement. If one throws, control jumps to the
                            ' Catch: lines already inserted for this check stay, and the remaining
                            ' lines are not written.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next

                        ' An empty name signals that this check's child table work is finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Child failures are logged the same way as main-row failures, with the
                        ' parent TxnID and the last line's statement text.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + dr.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        ' Moves on to the next check's lines, so one bad line affects only its own
                        ' check.
                        Continue For
                    End Try
                End If
            Next
        End If
    End Sub

#End Region

End Class
