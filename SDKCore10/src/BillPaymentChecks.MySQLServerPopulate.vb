' Copies a list of bill payment check records into MySQL in two passes over the same list. The
' first pass writes each parent row to billpaymentcheck. It uses an UPDATE when a count query
' finds rows with the same TxnID and an INSERT otherwise, and it adds up the child counts of
' parents that were written. The second pass runs when sub-table population is enabled: for each
' parent with children it calls DeleteChildRecordFromDB for appliedtotxnret and then inserts each
' child. Every statement runs on the shared oConnMySQL connection through the shared commandMySQL
' field, while events, the global row counters, glog and NewError report progress, cancellation
' and failures.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Partial Public Class BillPaymentChecks

    ''' <summary>
    ''' Field values arrive as strings, and an empty string is treated as an absent value. All
    ''' parents are written before any child, and the second pass iterates the whole list again. A
    ''' parent whose write failed and was only logged still has its children processed there.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _billPaymentCheckList As List(Of BillPaymentCheck))

        ' Holds the INSERT column list, and also the text of the existence query, so it is cleared
        ' before each INSERT column list is built.
        Dim fieldStr As String = ""
        ' Statement text being built; it is declared outside the Try so the catch handlers can log
        ' the SQL that was being run when the failure happened.
        Dim q As String = ""
        ' Parameter-name list that runs parallel to fieldStr, one "@Name" entry per column, in the
        ' same order.
        Dim addStr As String = ""
        Dim valuesStr As String = ""
        ' Result of the COUNT(*) query, held as Object because ExecuteScalar returns a boxed
        ' value; its starting 0 selects the INSERT branch while no count has been read.
        Dim idKey As Object = 0
        ' Running total of child records over all parents written in the first pass; the second
        ' pass uses it as the denominator of ChildRecordEvent.
        Dim totalChildrecs As Int64 = 0
        ' Position of the current child within its own parent's list, used as the ChildRecordEvent
        ' numerator.
        Dim totChildren As Int64 = 0
        'object to iterate thru
        For Each dr In _billPaymentCheckList
            'Write out main table record
            Try

                RaiseEvent StatusEvent("Sending to database: BillPaymentCheck")
                ' gCancel is polled once per parent record. Exit Sub skips the remaining parents
                ' and the entire second pass, while rows already executed stay in the database.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Check for existence
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count runs when at least one of three global conditions holds: user-data
                    ' support, an empty gAppendData, or a table already known to hold rows.
                    ' Otherwise idKey is not reassigned for this record.
                    fieldStr = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(fieldStr, oConnMySQL)
                    ' TxnID is bound as a parameter rather than concatenated into the text, so its
                    ' content is sent as a value and never parsed as SQL.
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' COUNT(*) gives 0 for a TxnID not yet stored and 1 or more when rows match;
                    ' any positive count selects the UPDATE path below.
                    idKey = commandMySQL.ExecuteScalar
                End If

                'Update
                If idKey > 0 Then
                    ' In this SET list only TimeCreated has no leading comma, so it has to stay
                    ' the first clause. Each later clause starts with ",", and the comma left
                    ' first by an empty TimeCreated is removed before the WHERE is added.
                    q = "UPDATE billpaymentcheck Set "

                    ' A new command is created for each statement so no parameters from the
                    ' previous record are carried over; the single commandMySQL field is reused by
                    ' every statement in this method.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()


                        ' Dates, numbers, the boolean, EditSequence, TxnNumber, ExternalGUID and
                        ' UserData join the SET list only when non-empty, so an empty value leaves
                        ' the stored column as it is. Convert.ToDateTime throws on text it cannot
                        ' parse, sending the record to the catch handler with nothing updated.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            q = q & "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            q = q & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            q = q & ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers within the Int32 range;
                            ' other text throws FormatException or OverflowException, and the
                            ' record is skipped and logged.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            q = q & ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference, address, RefNumber and Memo columns are always part of the
                        ' SET list: an empty source value is bound as DBNull, so the UPDATE clears
                        ' the stored value to NULL instead of keeping it, unlike TxnDate or Amount
                        ' which are left untouched when empty.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        q = q & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        q = q & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        q = q & ",APAccountRef_ListID=@APAccountRef_ListID"
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        q = q & ",APAccountRef_FullName=@APAccountRef_FullName"
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            q = q & ",TxnDate=@TxnDate"
                        End If
                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", Convert.DBNull)
                        End If
                        q = q & ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", Convert.DBNull)
                        End If
                        q = q & ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        If dr.Amount <> "" Then
                            ' Convert.ToDecimal parses with the current culture, so the decimal
                            ' separator in the text has to match the machine's culture settings or
                            ' the conversion throws.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            q = q & ",Amount=@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        q = q & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        q = q & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            q = q & ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            q = q & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        q = q & ",RefNumber=@RefNumber"
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        q = q & ",Memo=@Memo"
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        q = q & ",Address_Addr1=@Address_Addr1"
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        q = q & ",Address_Addr2=@Address_Addr2"
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        q = q & ",Address_Addr3=@Address_Addr3"
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        q = q & ",Address_Addr4=@Address_Addr4"
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        q = q & ",Address_Addr5=@Address_Addr5"
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        q = q & ",Address_City=@Address_City"
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        q = q & ",Address_State=@Address_State"
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        q = q & ",Address_PostalCode=@Address_PostalCode"
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        q = q & ",Address_Country=@Address_Country"
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        q = q & ",Address_Note=@Address_Note"
                        If dr.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space; text such as "1" or "Y"
                            ' throws and the record is skipped.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            q = q & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            q = q & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' Like the dates and numbers, UserData is set only when present, so an
                        ' update that carries no user data keeps what the row already holds.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            q = q & ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified present the text reads
                        ' "UPDATE billpaymentcheck Set
                        ' ,TimeModified=@TimeModified,PayeeEntityRef_ListID=...", and after this
                        ' replacement it begins "Set TimeModified=@TimeModified".
                        q = q.Replace("Set ,", "Set ")

                        ' The WHERE clause matches rows by this record's TxnID, the same key the
                        ' existence count used to choose this branch.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            q = q & " WHERE TxnID=@TxnID"
                        End If

                        ' Connection, type and text are assigned after all parameters are added;
                        ' they only need to be in place before ExecuteNonQuery runs.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = q
                    End With

                    'Time to fire the query in the db
                    commandMySQL.ExecuteNonQuery()

                    ' Reached only when ExecuteNonQuery returned without an exception, so a failed
                    ' update does not count.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    ' fieldStr may still hold the existence query text, so it is emptied before
                    ' the column list is built.
                    fieldStr = ""
                    addStr = ""
                    q = "INSERT INTO billpaymentcheck ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma, so it has to
                        ' stay first; each later column starts with ",". Example: a record with
                        ' only TxnID "T1" and Amount "12.50" yields "INSERT INTO billpaymentcheck
                        ' ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            fieldStr &= "TxnID"
                            addStr &= "@TxnID"
                        End If

                        ' Unlike the UPDATE branch, an empty reference or text value is left out
                        ' of the INSERT altogether, so that column takes whatever default the
                        ' table defines instead of an explicit NULL.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            fieldStr &= ",TimeCreated"
                            addStr &= ",@TimeCreated"
                        End If


                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            fieldStr &= ",TimeModified"
                            addStr &= ",@TimeModified"
                        End If


                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            fieldStr &= ",EditSequence"
                            addStr &= ",@EditSequence"
                        End If


                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            fieldStr &= ",TxnNumber"
                            addStr &= ",@TxnNumber"
                        End If


                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            fieldStr &= ",PayeeEntityRef_ListID"
                            addStr &= ",@PayeeEntityRef_ListID"
                        End If


                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            fieldStr &= ",PayeeEntityRef_FullName"
                            addStr &= ",@PayeeEntityRef_FullName"
                        End If


                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                            fieldStr &= ",APAccountRef_ListID"
                            addStr &= ",@APAccountRef_ListID"
                        End If


                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                            fieldStr &= ",APAccountRef_FullName"
                            addStr &= ",@APAccountRef_FullName"
                        End If


                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            fieldStr &= ",TxnDate"
                            addStr &= ",@TxnDate"
                        End If


                        If dr.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", dr.BankAccountRef_ListID)
                            fieldStr &= ",BankAccountRef_ListID"
                            addStr &= ",@BankAccountRef_ListID"
                        End If


                        If dr.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", dr.BankAccountRef_FullName)
                            fieldStr &= ",BankAccountRef_FullName"
                            addStr &= ",@BankAccountRef_FullName"
                        End If


                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            fieldStr &= ",Amount"
                            addStr &= ",@Amount"
                        End If


                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            fieldStr &= ",CurrencyRef_ListID"
                            addStr &= ",@CurrencyRef_ListID"
                        End If


                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            fieldStr &= ",CurrencyRef_FullName"
                            addStr &= ",@CurrencyRef_FullName"
                        End If


                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            fieldStr &= ",ExchangeRate"
                            addStr &= ",@ExchangeRate"
                        End If


                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            fieldStr &= ",AmountInHomeCurrency"
                            addStr &= ",@AmountInHomeCurrency"
                        End If


                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            fieldStr &= ",RefNumber"
                            addStr &= ",@RefNumber"
                        End If


                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            fieldStr &= ",Memo"
                            addStr &= ",@Memo"
                        End If


                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            fieldStr &= ",Address_Addr1"
                            addStr &= ",@Address_Addr1"
                        End If


                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            fieldStr &= ",Address_Addr2"
                            addStr &= ",@Address_Addr2"
                        End If


                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            fieldStr &= ",Address_Addr3"
                            addStr &= ",@Address_Addr3"
                        End If


                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            fieldStr &= ",Address_Addr4"
                            addStr &= ",@Address_Addr4"
                        End If


                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            fieldStr &= ",Address_Addr5"
                            addStr &= ",@Address_Addr5"
                        End If


                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            fieldStr &= ",Address_City"
                            addStr &= ",@Address_City"
                        End If


                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            fieldStr &= ",Address_State"
                            addStr &= ",@Address_State"
                        End If


                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            fieldStr &= ",Address_PostalCode"
                            addStr &= ",@Address_PostalCode"
                        End If


                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            fieldStr &= ",Address_Country"
                            addStr &= ",@Address_Country"
                        End If


                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            fieldStr &= ",Address_Note"
                            addStr &= ",@Address_Note"
                        End If


                        If dr.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dr.IsToBePrinted))
                            fieldStr &= ",IsToBePrinted"
                            addStr &= ",@IsToBePrinted"
                        End If


                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            fieldStr &= ",ExternalGUID"
                            addStr &= ",@ExternalGUID"
                        End If


                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            fieldStr &= ",UserData"
                            addStr &= ",@UserData"
                        End If

                        ' Every block above adds exactly one entry to fieldStr and one to addStr,
                        ' so the column list and the value list always have the same count and
                        ' order.
                        q &= fieldStr & " ) VALUES ( " & addStr & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = q
                    End With

                    'Time to fire the query in the db
                    commandMySQL.ExecuteNonQuery()

                    ' Reached only after the INSERT succeeds; a record that throws adds to neither
                    ' gRowsAdded nor gRowsUpdated.
                    GlobalVariable.gRowsAdded += 1
                End If

                ' Progress is reported as parents written so far, counting both inserts and
                ' updates, against gtotalRecord; records that failed add to neither counter, so
                ' the reported value can stay below gtotalRecord.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)


                ' Placed after the write so only parents that were stored contribute to
                ' totalChildrecs. Example: three stored parents with 2, 0 and 3 applied
                ' transactions give a total of 5.
                totalChildrecs += dr.appliedToTxnRetList.Count
            Catch ex As Exception
                'log error 
                'Make error entry
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & q & " " & ex.Message, gMyName, False)
                ' The log entry carries the parent TxnID, the SQL text built so far and the
                ' exception message; NewError records the failure against this table, and the loop
                ' moves on to the next record.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, dr.TxnID)
            End Try

        Next

        'Iterate list of transactions
        For Each dr In _billPaymentCheckList


            'Write out child records
            'Run Delete on Child table for all lines for current TxnID
            If gSupportSubTablesPopulate = True Then
                ' Parents with no applied transactions are skipped entirely, so no delete is
                ' issued for their TxnID.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Cancellation is polled again once per parent that has children; stopping
                    ' here leaves every later parent's children unwritten.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Runs before any child of this parent is inserted. It sits outside any Try,
                    ' so an exception from this call leaves the method and stops all remaining
                    ' child writes.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                    ' The table name is raised while its rows are written, and an empty string is
                    ' raised after the last child of this parent.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' Reset per parent, so the numerator restarts while the denominator stays
                    ' fixed. Example: with totalChildrecs at 5, a parent with 2 children reports 1
                    ' of 5 and 2 of 5, then a parent with 3 reports 1, 2 and 3 of 5.
                    totChildren = 0

                    For Each child In dr.appliedToTxnRetList
                        Try
                            totChildren += 1
                            ' CInt narrows the Int64 counters and throws OverflowException above
                            ' the Int32 range, which the catch below would log as a failed child.
                            RaiseEvent ChildRecordEvent(CInt(totChildren), CInt(totalChildrecs))
                            fieldStr = ""
                            addStr = ""
                            ' Each child gets its own INSERT built the same way as the parent
                            ' INSERT: TxnID first with no comma, then each present value appended
                            ' with a leading ",".
                            q = "INSERT INTO appliedtotxnret ( "

                            ' A new command per child keeps parameters from one child out of the
                            ' next.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If child.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", child.TxnID)
                                    fieldStr &= "TxnID"
                                    addStr &= "@TxnID"

                                End If

                                If child.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", child.TxnType)
                                    fieldStr &= ",TxnType"
                                    addStr &= ",@TxnType"

                                End If

                                If child.TxnDate <> "" Then
                                    ' An unparseable date throws here, and only this child is
                                    ' skipped; its siblings are still inserted.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(child.TxnDate))
                                    fieldStr &= ",TxnDate"
                                    addStr &= ",@TxnDate"

                                End If

                                If child.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", child.RefNumber)
                                    fieldStr &= ",RefNumber"
                                    addStr &= ",@RefNumber"

                                End If

                                If child.BalanceRemaining <> "" Then
                                    ' Convert.ToDecimal uses the current culture, as in the parent
                                    ' record, so the same separator rule applies to every money
                                    ' column of the child.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(child.BalanceRemaining))
                                    fieldStr &= ",BalanceRemaining"
                                    addStr &= ",@BalanceRemaining"

                                End If

                                If child.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(child.CreditRemaining))
                                    fieldStr &= ",CreditRemaining"
                                    addStr &= ",@CreditRemaining"

                                End If

                                If child.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(child.CreditRemainingInHomeCurrency))
                                    fieldStr &= ",CreditRemainingInHomeCurrency"
                                    addStr &= ",@CreditRemainingInHomeCurrency"

                                End If

                                If child.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(child.RefundAmountInHomeCurrency))
                                    fieldStr &= ",RefundAmountInHomeCurrency"
                                    addStr &= ",@RefundAmountInHomeCurrency"

                                End If

                                If child.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(child.Amount))
                                    fieldStr &= ",Amount"
                                    addStr &= ",@Amount"

                                End If

                                If child.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(child.DiscountAmount))
                                    fieldStr &= ",DiscountAmount"
                                    addStr &= ",@DiscountAmount"

                                End If

                                If child.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", child.DiscountAccountRef_ListID)
                                    fieldStr &= ",DiscountAccountRef_ListID"
                                    addStr &= ",@DiscountAccountRef_ListID"

                                End If

                                If child.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", child.DiscountAccountRef_FullName)
                                    fieldStr &= ",DiscountAccountRef_FullName"
                                    addStr &= ",@DiscountAccountRef_FullName"

                                End If

                                If child.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", child.DiscountClassRef_ListID)
                                    fieldStr &= ",DiscountClassRef_ListID"
                                    addStr &= ",@DiscountClassRef_ListID"

                                End If

                                If child.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", child.DiscountClassRef_FullName)
                                    fieldStr &= ",DiscountClassRef_FullName"
                                    addStr &= ",@DiscountClassRef_FullName"

                                End If

                                ' PARENT_IDKEY is written only when non-empty; this method never
                                ' assigns it, so the value comes from the child list as supplied.
                                If child.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", child.PARENT_IDKEY)
                                    fieldStr &= ",PARENT_IDKEY"
                                    addStr &= ",@PARENT_IDKEY"

                                End If

                                ' SeqNum is numeric, unlike the other child fields; -1 is treated
                                ' as absent and the column is left out, and any other value is
                                ' bound as its string form.
                                If child.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", child.SeqNum.ToString)
                                    fieldStr &= ",SeqNum"
                                    addStr &= ",@SeqNum"

                                End If

                                ' Example: a child with TxnID, TxnType and Amount present yields
                                ' "INSERT INTO appliedtotxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                q &= fieldStr & " ) VALUES ( " & addStr & " )"

                                ' The connection and text are set after the parameters, as in the
                                ' parent statements, and must be in place before ExecuteNonQuery.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = q
                            End With

                            'Time to fire the query in the db
                            commandMySQL.ExecuteNonQuery()


                        Catch ex As Exception
                            'log error 
                            'Make error entry
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & child.TxnID & ". " & q & " " & ex.Message, gMyName, False)
                            ' A failed child is logged with its own TxnID and recorded under the
                            ' AppliedToTxnRet table name, and the loop continues with the next
                            ' child of the same parent.
                            NewError("AppliedToTxnRet", "Populating MySQL server db", ex.Message, child.TxnID)
                        End Try
                    Next
                    ' Raised once per parent with children, after its last child, whether or not
                    ' any of those inserts failed.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next

    End Sub


End Class
