' Writes a batch of SalesTaxPaymentCheck objects to MySQL one record at a time, as an upsert keyed
' on TxnID. A COUNT query chooses between a parameterized UPDATE and a parameterized INSERT, and
' the INSERT's column list holds only the non-empty fields. Every command runs on the shared
' connection oConnMySQL through the shared commandMySQL field, and the added and updated totals
' live in GlobalVariable so progress events can report them. When gSupportSubTablesPopulate is
' set, a second pass walks the same list and inserts each check's line items into
' salestaxpaymentchecklineret. gCancel is polled before each parent record and each child batch,
' and a failure on one record is logged and reported without stopping the loop.
Option Explicit On

Imports System.IO.Path
Imports LSSchedulerServerController
Imports LSEmailNotification

Partial Public Class SalesTaxPaymentChecks

    ''' <summary>
    ''' Takes the already-parsed list, where every string field uses the empty string to mean
    ''' absent, which decides whether a column is written, nulled or left out. Nothing is returned.
    ''' The caller sees the outcome only through the StatusEvent, RecordEvent, ChildTableEvent,
    ''' ChildRecordEvent and CancelEvent events and the GlobalVariable counters.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))

        ' Holds only the COUNT query text, kept apart from the write statement that the error
        ' handlers log.
        Dim lSQLString As String = ""
        ' Accumulates the UPDATE or INSERT text for the current record or line. The error handlers
        ' log it, which is why it is reset before each record.
        Dim lSubSQLString As String = ""

        ' Comma-separated column list for an INSERT, built in step with tableFieldValues so the
        ' Nth column lines up with the Nth @parameter.
        Dim tableFieldName As String = ""
        Dim tableFieldValues As String = ""

        ' Typed Object because ExecuteScalar returns one. It is declared outside the loop, so when
        ' the COUNT query is skipped it keeps the previous record's value, starting at 0 for the
        ' first record.
        Dim lRecCnt As Object = 0
        ' Running total of child lines over the records that got through the first pass without an
        ' exception. It is used as the total in ChildRecordEvent.
        Dim lChildRecCnt As Long = 0

        ' First pass over the parent records, each inside its own Try, so a bad value loses only
        ' that record.
        For Each dr As SalesTaxPaymentCheck In _salesTaxPaymentCheckList

            Try

                ' Checked before any SQL for this record. Cancelling leaves earlier records
                ' written and skips the remaining records and the whole child pass, because Exit
                ' Sub leaves the method.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' check to see if already there
                lSubSQLString = ""

                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")

                ' The existence check runs only when one of these three conditions holds.
                ' Otherwise no lookup happens, and the record is inserted unless an earlier record
                ' left lRecCnt above zero. A first record with all three false is therefore always
                ' inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    lSQLString = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"

                    ' TxnID is bound as a parameter rather than concatenated into the text, so its
                    ' characters reach the WHERE clause as data.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(lSQLString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' COUNT(*) yields zero or more. The Object result is compared with 0 later
                    ' without an explicit conversion, relying on late binding.
                    lRecCnt = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                ' Any number of matching rows, one or several, selects the UPDATE. Zero selects
                ' the INSERT.
                If lRecCnt > 0 Then
                    'update
                    lSubSQLString = "UPDATE salestaxpaymentcheck Set "

                    ' --------------- update
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only assignment written without a leading comma, and
                        ' every later one starts with one, so it has to stay first. When it is
                        ' empty, the leading comma after "Set" is removed before the WHERE.
                        If Not dr.TimeCreated = "" Then
                            ' Convert.ToDateTime parses with the current culture and throws on
                            ' text it cannot read. The Catch below then logs the record and moves
                            ' on without writing it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            lSubSQLString = lSubSQLString & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified, EditSequence and TxnNumber are assigned only when present,
                        ' so an empty value leaves the stored column unchanged rather than
                        ' clearing it.
                        If Not dr.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            lSubSQLString = lSubSQLString & ",TimeModified=@TimeModified"
                        End If
                        If Not dr.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            lSubSQLString = lSubSQLString & ",EditSequence=@EditSequence"
                        End If
                        If Not dr.TxnNumber = "" Then
                            ' Int32.Parse throws on decimals, non-numeric text or values outside
                            ' the Int32 range, which also abandons the whole record.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            lSubSQLString = lSubSQLString & ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference, RefNumber, Memo and address columns are always in the SET
                        ' list. An empty value binds DBNull, so a field that is now blank is
                        ' cleared in the row, unlike the conditional columns, which keep their old
                        ' value.
                        If Not dr.PayeeEntityRef_ListID = "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If Not dr.PayeeEntityRef_FullName = "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' TxnDate follows the conditional rule: an empty date leaves the stored
                        ' date as it was.
                        If Not dr.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            lSubSQLString = lSubSQLString & ",TxnDate=@TxnDate"
                        End If
                        If Not dr.BankAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        If Not dr.BankAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        ' Amount is parsed as Decimal, so "12.50" is stored as 12.5. An empty
                        ' Amount leaves the stored amount unchanged.
                        If Not dr.Amount = "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            lSubSQLString = lSubSQLString & ",Amount=@Amount"
                        End If
                        If Not dr.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",RefNumber=@RefNumber"
                        If Not dr.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Memo=@Memo"
                        ' Each of the five address lines, and city, state, postal code, country
                        ' and note below, is always assigned, with NULL standing in for an empty
                        ' value.
                        If Not dr.Address_Addr1 = "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Addr1=@Address_Addr1"
                        If Not dr.Address_Addr2 = "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Addr2=@Address_Addr2"
                        If Not dr.Address_Addr3 = "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Addr3=@Address_Addr3"
                        If Not dr.Address_Addr4 = "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Addr4=@Address_Addr4"
                        If Not dr.Address_Addr5 = "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Addr5=@Address_Addr5"
                        If Not dr.Address_City = "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_City=@Address_City"
                        If Not dr.Address_State = "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_State=@Address_State"
                        If Not dr.Address_PostalCode = "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_PostalCode=@Address_PostalCode"
                        If Not dr.Address_Country = "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Country=@Address_Country"
                        If Not dr.Address_Note = "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", DBNull.Value)
                        End If
                        lSubSQLString = lSubSQLString & ",Address_Note=@Address_Note"
                        ' Convert.ToBoolean accepts only True or False text, ignoring case.
                        ' Anything else, such as "1", throws and the record is skipped.
                        If Not dr.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            lSubSQLString = lSubSQLString & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If Not dr.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            lSubSQLString = lSubSQLString & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is written only when supplied, so an update with no user data
                        ' keeps whatever the row already holds.
                        If Not dr.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            lSubSQLString = lSubSQLString & ",UserData=@UserData"
                        End If
                        ' Worked case: with TimeCreated empty and TimeModified set, the text reads
                        ' "UPDATE salestaxpaymentcheck Set ,TimeModified=..." and this Replace
                        ' turns it into "Set TimeModified=...". The SET list is never empty,
                        ' because the reference columns are appended unconditionally.
                        lSubSQLString = lSubSQLString.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        ' TxnID has to be bound again on this new command, because the parameter
                        ' from the COUNT query belonged to the command already disposed.
                        If Not dr.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            lSubSQLString = lSubSQLString & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is attached only after the text is built. Nothing in this
                        ' method opens it, so it must already be open when the method is called.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = lSubSQLString

                    End With

                    ' The affected-row count returned here is ignored, so gRowsUpdated grows by
                    ' one per record whether or not the row's values changed.
                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()

                    GlobalVariable.gRowsUpdated += 1
                Else
                    'insert
                    tableFieldName = ""
                    ' Both lists are cleared per record because they are declared outside the loop
                    ' and would otherwise carry the previous record's columns.
                    tableFieldValues = ""
                    lSubSQLString = "INSERT INTO salestaxpaymentcheck ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    ' --------------- insert
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only column appended without a leading comma, so it has to
                        ' stay first for the column and value strings to begin correctly.
                        If Not dr.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            tableFieldName = tableFieldName & "TxnID"
                            tableFieldValues = tableFieldValues & "@TxnID"
                        End If
                        ' Unlike the UPDATE, empty fields are left out of the INSERT entirely, so
                        ' the column's default or NULL applies to them.
                        If Not dr.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            tableFieldName = tableFieldName & ",TimeCreated"
                            tableFieldValues = tableFieldValues & ",@TimeCreated"
                        End If
                        If Not dr.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            tableFieldName = tableFieldName & ",TimeModified"
                            tableFieldValues = tableFieldValues & ",@TimeModified"
                        End If
                        If Not dr.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            tableFieldName = tableFieldName & ",EditSequence"
                            tableFieldValues = tableFieldValues & ",@EditSequence"
                        End If
                        If Not dr.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            tableFieldName = tableFieldName & ",TxnNumber"
                            tableFieldValues = tableFieldValues & ",@TxnNumber"
                        End If
                        If Not dr.PayeeEntityRef_ListID = "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            tableFieldName = tableFieldName & ",PayeeEntityRef_ListID"
                            tableFieldValues = tableFieldValues & ",@PayeeEntityRef_ListID"
                        End If
                        If Not dr.PayeeEntityRef_FullName = "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            tableFieldName = tableFieldName & ",PayeeEntityRef_FullName"
                            tableFieldValues = tableFieldValues & ",@PayeeEntityRef_FullName"
                        End If
                        If Not dr.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            tableFieldName = tableFieldName & ",TxnDate"
                            tableFieldValues = tableFieldValues & ",@TxnDate"
                        End If
                        If Not dr.BankAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                            tableFieldName = tableFieldName & ",BankAccountRef_ListID"
                            tableFieldValues = tableFieldValues & ",@BankAccountRef_ListID"
                        End If
                        If Not dr.BankAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                            tableFieldName = tableFieldName & ",BankAccountRef_FullName"
                            tableFieldValues = tableFieldValues & ",@BankAccountRef_FullName"
                        End If
                        If Not dr.Amount = "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            tableFieldName = tableFieldName & ",Amount"
                            tableFieldValues = tableFieldValues & ",@Amount"
                        End If
                        If Not dr.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            tableFieldName = tableFieldName & ",RefNumber"
                            tableFieldValues = tableFieldValues & ",@RefNumber"
                        End If
                        If Not dr.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            tableFieldName = tableFieldName & ",Memo"
                            tableFieldValues = tableFieldValues & ",@Memo"
                        End If
                        If Not dr.Address_Addr1 = "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            tableFieldName = tableFieldName & ",Address_Addr1"
                            tableFieldValues = tableFieldValues & ",@Address_Addr1"
                        End If
                        If Not dr.Address_Addr2 = "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            tableFieldName = tableFieldName & ",Address_Addr2"
                            tableFieldValues = tableFieldValues & ",@Address_Addr2"
                        End If
                        If Not dr.Address_Addr3 = "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            tableFieldName = tableFieldName & ",Address_Addr3"
                            tableFieldValues = tableFieldValues & ",@Address_Addr3"
                        End If
                        If Not dr.Address_Addr4 = "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            tableFieldName = tableFieldName & ",Address_Addr4"
                            tableFieldValues = tableFieldValues & ",@Address_Addr4"
                        End If
                        If Not dr.Address_Addr5 = "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            tableFieldName = tableFieldName & ",Address_Addr5"
                            tableFieldValues = tableFieldValues & ",@Address_Addr5"
                        End If
                        If Not dr.Address_City = "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            tableFieldName = tableFieldName & ",Address_City"
                            tableFieldValues = tableFieldValues & ",@Address_City"
                        End If
                        If Not dr.Address_State = "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            tableFieldName = tableFieldName & ",Address_State"
                            tableFieldValues = tableFieldValues & ",@Address_State"
                        End If
                        If Not dr.Address_PostalCode = "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            tableFieldName = tableFieldName & ",Address_PostalCode"
                            tableFieldValues = tableFieldValues & ",@Address_PostalCode"
                        End If
                        If Not dr.Address_Country = "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            tableFieldName = tableFieldName & ",Address_Country"
                            tableFieldValues = tableFieldValues & ",@Address_Country"
                        End If
                        If Not dr.Address_Note = "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            tableFieldName = tableFieldName & ",Address_Note"
                            tableFieldValues = tableFieldValues & ",@Address_Note"
                        End If
                        If Not dr.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            tableFieldName = tableFieldName & ",IsToBePrinted"
                            tableFieldValues = tableFieldValues & ",@IsToBePrinted"
                        End If
                        If Not dr.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            tableFieldName = tableFieldName & ",ExternalGUID"
                            tableFieldValues = tableFieldValues & ",@ExternalGUID"
                        End If
                        If Not dr.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            tableFieldName = tableFieldName & ",UserData"
                            tableFieldValues = tableFieldValues & ",@UserData"
                        End If
                        ' Worked case: with only TxnID "A1" and Amount "12.50" present, this
                        ' yields "INSERT INTO salestaxpaymentcheck ( TxnID,Amount ) VALUES (
                        ' @TxnID,@Amount )". The + between strings concatenates just as & does.
                        lSubSQLString = lSubSQLString + tableFieldName & " ) VALUES ( " & tableFieldValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = lSubSQLString
                    End With

                    commandMySQL.ExecuteNonQuery()

                    commandMySQL.Dispose()

                    ' Counted once per executed INSERT. Together with gRowsUpdated it drives the
                    ' RecordEvent progress below.
                    GlobalVariable.gRowsAdded += 1
                End If

                ' Reports added plus updated rows against gtotalRecord. These globals are not
                ' reset in this method, so the count continues from whatever they held on entry.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' add up the total number of records expected to be processed for the progress bar on SubTables
                lChildRecCnt += dr.salesTaxPaymentCheckLineRetList.Count

            Catch ex As Exception

                ' Depending on where the failure happened, commandMySQL may still refer to the
                ' COUNT command or to the write command.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()

                ' The logged SQL is the write statement as far as it was built. When the COUNT
                ' query or an early conversion fails, it is empty or only a prefix.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & lSubSQLString & " " & ex.Message, gMyName, False)

                ' Records the failure under TableNameQB. The For Each then continues with the next
                ' record.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

            End Try

        Next

        ' The child pass runs only after every parent has been processed, so no line is inserted
        ' before its check's own write was attempted. It visits every record in the list,
        ' including ones whose parent write failed above.
        If gSupportSubTablesPopulate Then
            For Each dr As SalesTaxPaymentCheck In _salesTaxPaymentCheckList

                ' Checks without lines are skipped entirely, so nothing is done to their child
                ' table rows.
                If dr.salesTaxPaymentCheckLineRetList.Count > 0 Then

                    Try

                        ' Polled once per check, not per line, so a cancel takes effect between
                        ' child batches.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Called with the child table name and the parent's TxnID before any of
                        ' this check's lines are inserted.
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", dr.TxnID)

                        RaiseEvent ChildTableEvent("SalesTaxPaymentCheckLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")

                        ' Per-check counter that restarts at 0 for each check, while lChildRecCnt
                        ' is the total over all checks. The second line of any check is therefore
                        ' reported as 2 of the overall total, for example 2 of 7.
                        Dim lChildRecCount As Long = 0

                        For Each child As SalesTaxPaymentCheckLineRet In dr.salesTaxPaymentCheckLineRetList

                            lChildRecCount += 1
                            ' CInt throws OverflowException for counts above Int32.MaxValue. The
                            ' Catch would then end this check's child batch.
                            RaiseEvent ChildRecordEvent(CInt(lChildRecCount), CInt(lChildRecCnt))

                            tableFieldName = ""
                            tableFieldValues = ""
                            ' Uses the same only-what-is-present scheme as the parent INSERT.
                            ' TxnLineID goes first because it is the one column written without a
                            ' leading comma.
                            lSubSQLString = "INSERT INTO salestaxpaymentchecklineret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            ' --------------- insert
                            With commandMySQL
                                .Parameters.Clear()

                                ' Each line gets a fresh command and fresh lists, so no parameters
                                ' from the previous line remain.
                                If Not child.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", child.TxnLineID)
                                    tableFieldName = tableFieldName & "TxnLineID"
                                    tableFieldValues = tableFieldValues & "@TxnLineID"
                                End If
                                If Not child.ItemSalesTaxRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", child.ItemSalesTaxRef_ListID)
                                    tableFieldName = tableFieldName & ",ItemSalesTaxRef_ListID"
                                    tableFieldValues = tableFieldValues & ",@ItemSalesTaxRef_ListID"
                                End If
                                If Not child.ItemSalesTaxRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", child.ItemSalesTaxRef_FullName)
                                    tableFieldName = tableFieldName & ",ItemSalesTaxRef_FullName"
                                    tableFieldValues = tableFieldValues & ",@ItemSalesTaxRef_FullName"
                                End If
                                If Not child.Amount = "" Then
                                    ' Amount and TaxAmount are parsed as Decimal, and text that
                                    ' cannot be parsed throws and abandons the remaining lines of
                                    ' this check.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(child.Amount))
                                    tableFieldName = tableFieldName & ",Amount"
                                    tableFieldValues = tableFieldValues & ",@Amount"
                                End If
                                If Not child.TaxAmount = "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(child.TaxAmount))
                                    tableFieldName = tableFieldName & ",TaxAmount"
                                    tableFieldValues = tableFieldValues & ",@TaxAmount"
                                End If

                                ' PARENT_IDKEY is taken from the line object as given. This method
                                ' does not fill it from dr.TxnID.
                                If Not child.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", child.PARENT_IDKEY)
                                    tableFieldName = tableFieldName & ",PARENT_IDKEY"
                                    tableFieldValues = tableFieldValues & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is numeric, so -1 rather than an empty string marks it
                                ' absent. Other values are bound in string form, for example 3 as
                                ' "3".
                                If Not child.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", child.SeqNum.ToString)
                                    tableFieldName = tableFieldName & ",SeqNum"
                                    tableFieldValues = tableFieldValues & ",@SeqNum"
                                End If

                                ' Worked case: a line with only TxnLineID and Amount yields
                                ' "INSERT INTO salestaxpaymentchecklineret ( TxnLineID,Amount )
                                ' VALUES ( @TxnLineID,@Amount )".
                                lSubSQLString = lSubSQLString & tableFieldName & " ) VALUES ( " & tableFieldValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = lSubSQLString

                            End With

                            ' Each line is its own INSERT with no surrounding transaction, so if a
                            ' later line fails, the lines already inserted for this check remain.
                            commandMySQL.ExecuteNonQuery()

                            commandMySQL.Dispose()

                        Next

                        ' Signals the end of this check's child batch with an empty table name.
                        ' When a line fails, control jumps to the Catch and this event is not
                        ' raised for that check.
                        RaiseEvent ChildTableEvent("")


                    Catch ex As Exception
                        ' A failing line ends the rest of this check's lines, but the outer loop
                        ' continues with the next check. As in the first pass, the logged SQL is
                        ' the statement for the line that failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & lSubSQLString & " " & ex.Message, gMyName, False)

                        ' Reported under the parent's table name TableNameQB, not the child table,
                        ' with the same wording as a parent failure.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

        End If

    End Sub


End Class
