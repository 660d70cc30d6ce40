' Writes a list of sales tax payment checks into an MS Access database over oConnAccess, one
' parent row per check in salestaxpaymentcheck and, optionally, one row per line in
' salestaxpaymentchecklineret. For each check it counts existing rows with the same TxnID to
' choose between an UPDATE and an INSERT. It builds the SQL text and the OleDb parameter list side
' by side from the check's non-empty string properties, runs the command and bumps the global
' added or updated counter. Progress, status and cancellation are reported through events, and a
' failing record is logged and recorded so the loop carries on. Line rows are written in a second
' pass over the same list, after every parent row has been handled.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Partial Public Class SalesTaxPaymentChecks

#Region "Populate Database"
#Region "MS Access"
    ''' <summary>
    ''' Takes checks whose fields are all strings, apart from the line SeqNum, and converts each
    ''' value to its column type just before binding. Work is done in two passes: parents first,
    ''' then lines. A failure in either pass affects only the current check.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Dim sSQL As String = ""
        Dim sTableAction As String = ""

        Dim sFields As String = ""
        Dim sValues As String = ""
        ' Object-typed because ExecuteScalar returns Object, and Option Strict Off lets the later
        ' "> 0" test compare it late-bound. It starts at 0 and is assigned only by the lookup
        ' below, so it is not reset between checks.
        Dim foundCount As Object = 0
        ' Running total of line rows across all checks, used as the denominator of
        ' ChildRecordEvent in the second pass. Example: checks with 3 and 2 lines give 5, so
        ' progress reads 1..3 of 5 and then 1..2 of 5.
        Dim childRecordCount As Long = 0


        For Each xSalesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            Try
                ' Cancellation is checked once per check, before any SQL runs for it, so rows
                ' already written stay in the database and the line pass is skipped entirely.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Cleared so the error log in the Catch shows only the SQL for this check, not
                ' text left from the previous one.
                sTableAction = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                ' The existence lookup runs only when one of these three flags asks for it. When
                ' none holds, no lookup happens for this check and foundCount is not refreshed.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords = True) Then
                    sSQL = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(sSQL, oConnAccess)
                    ' A Nothing TxnID is passed as an empty string, so the COUNT query always gets
                    ' a value rather than a null parameter.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(xSalesTaxPaymentCheck.TxnID, ""))
                    foundCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' A count of 1 or more takes the UPDATE path. Zero, or no lookup on the first
                ' check, takes the INSERT path.
                If foundCount > 0 Then
                    ' The SET list is built by appending ",Column=@Param" pieces to this prefix.
                    ' Its exact text matters because the Replace further down looks for it to
                    ' remove a leading comma.
                    sTableAction = "UPDATE salestaxpaymentcheck Set "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        ' The OleDb provider binds parameters by position, not by name, when
                        ' CommandType is Text. Parameters must therefore be added in the same
                        ' order their placeholders appear in sTableAction, and every branch below
                        ' appends both together.
                        .Parameters.Clear()

                        ' TimeCreated is the only SET piece without a leading comma. If it is
                        ' empty, the next piece starts with "," and the Replace below strips that
                        ' comma.
                        If xSalesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(xSalesTaxPaymentCheck.TimeCreated))
                            sTableAction &= "TimeCreated=@TimeCreated"
                        End If

                        ' Date, number, EditSequence, flag, ExternalGUID and UserData pieces are
                        ' omitted when empty, so an UPDATE leaves those columns unchanged rather
                        ' than clearing them.
                        If xSalesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(xSalesTaxPaymentCheck.TimeModified))
                            sTableAction &= ",TimeModified=@TimeModified"
                        End If

                        If xSalesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", xSalesTaxPaymentCheck.EditSequence)
                            sTableAction &= ",EditSequence=@EditSequence"
                        End If

                        If xSalesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(xSalesTaxPaymentCheck.TxnNumber))
                            sTableAction &= ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference, RefNumber, Memo and address columns are always in the SET
                        ' list. An empty value binds DBNull, so an update clears any value already
                        ' stored.
                        If xSalesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", xSalesTaxPaymentCheck.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        sTableAction &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"

                        If xSalesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", xSalesTaxPaymentCheck.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sTableAction &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"

                        If xSalesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(xSalesTaxPaymentCheck.TxnDate))
                            sTableAction &= ",TxnDate=@TxnDate"
                        End If

                        If xSalesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", xSalesTaxPaymentCheck.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", Convert.DBNull)
                        End If
                        sTableAction &= ",BankAccountRef_ListID=@BankAccountRef_ListID"

                        If xSalesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", xSalesTaxPaymentCheck.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", Convert.DBNull)
                        End If
                        sTableAction &= ",BankAccountRef_FullName=@BankAccountRef_FullName"

                        If xSalesTaxPaymentCheck.Amount <> "" Then
                            ' Convert.ToDecimal and the other Convert calls parse with the current
                            ' culture. Text that cannot be parsed throws, and the Catch then skips
                            ' this check's parent write.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(xSalesTaxPaymentCheck.Amount))
                            sTableAction &= ",Amount=@Amount"
                        End If

                        If xSalesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", xSalesTaxPaymentCheck.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sTableAction &= ",RefNumber=@RefNumber"

                        If xSalesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", xSalesTaxPaymentCheck.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is bracketed because it is a data type keyword in Access SQL and
                        ' would not parse as a bare column name.
                        sTableAction &= ",[Memo]=@FooMemo"

                        If xSalesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", xSalesTaxPaymentCheck.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Addr1=@Address_Addr1"

                        If xSalesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", xSalesTaxPaymentCheck.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Addr2=@Address_Addr2"

                        If xSalesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", xSalesTaxPaymentCheck.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Addr3=@Address_Addr3"

                        If xSalesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", xSalesTaxPaymentCheck.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Addr4=@Address_Addr4"

                        If xSalesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", xSalesTaxPaymentCheck.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Addr5=@Address_Addr5"

                        If xSalesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", xSalesTaxPaymentCheck.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_City=@Address_City"

                        If xSalesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", xSalesTaxPaymentCheck.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_State=@Address_State"

                        If xSalesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", xSalesTaxPaymentCheck.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_PostalCode=@Address_PostalCode"

                        If xSalesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", xSalesTaxPaymentCheck.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Country=@Address_Country"

                        If xSalesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", xSalesTaxPaymentCheck.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        sTableAction &= ",Address_Note=@Address_Note"

                        If xSalesTaxPaymentCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding whitespace. Any other text, such as
                            ' "1", throws.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(xSalesTaxPaymentCheck.IsToBePrinted))
                            sTableAction &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If xSalesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", xSalesTaxPaymentCheck.ExternalGUID)
                            sTableAction &= ",ExternalGUID=@ExternalGUID"
                        End If

                        If xSalesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", xSalesTaxPaymentCheck.UserData)
                            sTableAction &= ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty and TimeModified set, the text starts
                        ' "UPDATE salestaxpaymentcheck Set ,TimeModified=..." and this turns it
                        ' into "UPDATE salestaxpaymentcheck Set TimeModified=...".
                        sTableAction = sTableAction.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        ' TxnID is added last because its placeholder sits at the very end of the
                        ' statement, keeping the positional binding in step with the text.
                        If xSalesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", xSalesTaxPaymentCheck.TxnID)
                            sTableAction &= " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is attached only after the text is complete. The command
                        ' is built empty at the start of each branch so that nothing from the
                        ' COUNT command carries over.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sTableAction
                    End With

                    ' The number of rows affected is not read; the updated counter goes up
                    ' whenever the statement runs without throwing.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' sFields and sValues are emptied for every check, because they are shared
                    ' across the loop and appended to with &=.
                    sFields = ""
                    sValues = ""
                    sTableAction = "INSERT INTO salestaxpaymentcheck ( "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only INSERT piece without a leading comma. If it is empty,
                        ' the column list begins with "," as it stands.
                        If xSalesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", xSalesTaxPaymentCheck.TxnID)
                            sFields &= "TxnID"
                            sValues &= "@TxnID"
                        End If

                        ' Unlike the UPDATE branch, every INSERT field, including references and
                        ' addresses, is left out when empty. The column then takes whatever the
                        ' table gives it by default.
                        If xSalesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(xSalesTaxPaymentCheck.TimeCreated))
                            sFields &= ",TimeCreated"
                            sValues &= ",@TimeCreated"
                        End If

                        If xSalesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(xSalesTaxPaymentCheck.TimeModified))
                            sFields &= ",TimeModified"
                            sValues &= ",@TimeModified"
                        End If

                        If xSalesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", xSalesTaxPaymentCheck.EditSequence)
                            sFields &= ",EditSequence"
                            sValues &= ",@EditSequence"
                        End If

                        If xSalesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(xSalesTaxPaymentCheck.TxnNumber))
                            sFields &= ",TxnNumber"
                            sValues &= ",@TxnNumber"
                        End If

                        If xSalesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", xSalesTaxPaymentCheck.PayeeEntityRef_ListID)
                            sFields &= ",PayeeEntityRef_ListID"
                            sValues &= ",@PayeeEntityRef_ListID"
                        End If

                        If xSalesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", xSalesTaxPaymentCheck.PayeeEntityRef_FullName)
                            sFields &= ",PayeeEntityRef_FullName"
                            sValues &= ",@PayeeEntityRef_FullName"
                        End If

                        If xSalesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(xSalesTaxPaymentCheck.TxnDate))
                            sFields &= ",TxnDate"
                            sValues &= ",@TxnDate"
                        End If

                        If xSalesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", xSalesTaxPaymentCheck.BankAccountRef_ListID)
                            sFields &= ",BankAccountRef_ListID"
                            sValues &= ",@BankAccountRef_ListID"
                        End If

                        If xSalesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", xSalesTaxPaymentCheck.BankAccountRef_FullName)
                            sFields &= ",BankAccountRef_FullName"
                            sValues &= ",@BankAccountRef_FullName"
                        End If

                        If xSalesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(xSalesTaxPaymentCheck.Amount))
                            sFields &= ",Amount"
                            sValues &= ",@Amount"
                        End If

                        If xSalesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", xSalesTaxPaymentCheck.RefNumber)
                            sFields &= ",RefNumber"
                            sValues &= ",@RefNumber"
                        End If

                        If xSalesTaxPaymentCheck.Memo <> "" Then
                            ' The parameter name has no bearing on binding here, since OleDb
                            ' matches parameters by position. Only its order relative to the other
                            ' placeholders counts.
                            .Parameters.AddWithValue("@FooMemo", xSalesTaxPaymentCheck.Memo)
                            sFields &= ",[Memo]"
                            sValues &= ",@FooMemo"
                        End If

                        If xSalesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", xSalesTaxPaymentCheck.Address_Addr1)
                            sFields &= ",Address_Addr1"
                            sValues &= ",@Address_Addr1"
                        End If

                        If xSalesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", xSalesTaxPaymentCheck.Address_Addr2)
                            sFields &= ",Address_Addr2"
                            sValues &= ",@Address_Addr2"
                        End If

                        If xSalesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", xSalesTaxPaymentCheck.Address_Addr3)
                            sFields &= ",Address_Addr3"
                            sValues &= ",@Address_Addr3"
                        End If

                        If xSalesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", xSalesTaxPaymentCheck.Address_Addr4)
                            sFields &= ",Address_Addr4"
                            sValues &= ",@Address_Addr4"
                        End If

                        If xSalesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", xSalesTaxPaymentCheck.Address_Addr5)
                            sFields &= ",Address_Addr5"
                            sValues &= ",@Address_Addr5"
                        End If

                        If xSalesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", xSalesTaxPaymentCheck.Address_City)
                            sFields &= ",Address_City"
                            sValues &= ",@Address_City"
                        End If

                        If xSalesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", xSalesTaxPaymentCheck.Address_State)
                            sFields &= ",Address_State"
                            sValues &= ",@Address_State"
                        End If

                        If xSalesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", xSalesTaxPaymentCheck.Address_PostalCode)
                            sFields &= ",Address_PostalCode"
                            sValues &= ",@Address_PostalCode"
                        End If

                        If xSalesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", xSalesTaxPaymentCheck.Address_Country)
                            sFields &= ",Address_Country"
                            sValues &= ",@Address_Country"
                        End If

                        If xSalesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", xSalesTaxPaymentCheck.Address_Note)
                            sFields &= ",Address_Note"
                            sValues &= ",@Address_Note"
                        End If

                        If xSalesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(xSalesTaxPaymentCheck.IsToBePrinted))
                            sFields &= ",IsToBePrinted"
                            sValues &= ",@IsToBePrinted"
                        End If

                        If xSalesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", xSalesTaxPaymentCheck.ExternalGUID)
                            sFields &= ",ExternalGUID"
                            sValues &= ",@ExternalGUID"
                        End If

                        If xSalesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", xSalesTaxPaymentCheck.UserData)
                            sFields &= ",UserData"
                            sValues &= ",@UserData"
                        End If

                        ' Example: with only TxnID and Amount set, the text becomes "INSERT INTO
                        ' salestaxpaymentcheck ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        sTableAction &= sFields & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sTableAction
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' The counter goes up only after ExecuteNonQuery returns. A throwing insert
                    ' leaves the counters unchanged, and the Catch records the error instead.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' Reports checks written so far, inserts plus updates, out of gtotalRecord. Checks
                ' that failed are not counted, so the reported figure can stay below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' Line counts are added only for checks whose parent write succeeded, because an
                ' exception earlier in the Try skips this line. The second pass still visits the
                ' lines of every check.
                childRecordCount = childRecordCount + xSalesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count
            Catch ex As Exception
                ' The command field is shared across iterations, so it is disposed here on failure
                ' before the next check creates a new one.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log entry carries the TxnID and the SQL text built so far, which is enough
                ' to reproduce the failing statement.
                glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & xSalesTaxPaymentCheck.TxnID & ". " & sTableAction & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        ' The line pass is opt-in and begins only after every parent row has been attempted, so a
        ' check's lines are written even if its own parent write failed.
        If gSupportSubTablesPopulate Then
            For Each xSalesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                ' Checks without lines are skipped before any delete, event or cancellation check
                ' runs for them.
                If xSalesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' DeleteChildRecordFromDB is called with the line table name and the
                        ' parent TxnID before any line is inserted. Lines are only ever inserted
                        ' here, never updated.
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", xSalesTaxPaymentCheck.TxnID)

                        ' Announces which child table is being filled. It is paired with the
                        ' empty-name call after the loop, and that call is skipped if a line
                        ' throws.
                        RaiseEvent ChildTableEvent("SalesTaxPaymentCheckLineRet")

                        RaiseEvent StatusEvent("Sending to database: " & "SalesTaxPaymentCheckLineRet")

                        ' The per-check counter restarts at zero for each check, while
                        ' childRecordCount stays at the overall total from the first pass.
                        Dim childRecords As Long = 0
                        For Each xSalesTaxPaymentCheckLineRet As SalesTaxPaymentCheckLineRet In xSalesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            childRecords += 1
                            ' Both counts are narrowed to Integer for the event, which throws
                            ' OverflowException if a count exceeds Integer.MaxValue.
                            RaiseEvent ChildRecordEvent(CInt(childRecords), CInt(childRecordCount))

                            ' The same shared builders and the shared command field are reused for
                            ' each line, so they are reset per line, as in the parent INSERT.
                            sFields = ""
                            sValues = ""
                            sTableAction = "INSERT INTO salestaxpaymentchecklineret ( "

                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' The line INSERT follows the same rules as the parent INSERT:
                                ' empty fields are left out, and parameters are added in the same
                                ' order as their placeholders.
                                If xSalesTaxPaymentCheckLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", xSalesTaxPaymentCheckLineRet.TxnLineID)
                                    sFields &= "TxnLineID"
                                    sValues &= "@TxnLineID"
                                End If

                                If xSalesTaxPaymentCheckLineRet.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", xSalesTaxPaymentCheckLineRet.ItemSalesTaxRef_ListID)
                                    sFields &= ",ItemSalesTaxRef_ListID"
                                    sValues &= ",@ItemSalesTaxRef_ListID"
                                End If

                                If xSalesTaxPaymentCheckLineRet.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", xSalesTaxPaymentCheckLineRet.ItemSalesTaxRef_FullName)
                                    sFields &= ",ItemSalesTaxRef_FullName"
                                    sValues &= ",@ItemSalesTaxRef_FullName"
                                End If

                                If xSalesTaxPaymentCheckLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(xSalesTaxPaymentCheckLineRet.Amount))
                                    sFields &= ",Amount"
                                    sValues &= ",@Amount"
                                End If

                                If xSalesTaxPaymentCheckLineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(xSalesTaxPaymentCheckLineRet.TaxAmount))
                                    sFields &= ",TaxAmount"
                                    sValues &= ",@TaxAmount"
                                End If

                                ' PARENT_IDKEY is written from the line object itself, not from
                                ' the check's TxnID, so its value depends on how the line list was
                                ' filled.
                                If xSalesTaxPaymentCheckLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", xSalesTaxPaymentCheckLineRet.PARENT_IDKEY)
                                    sFields &= ",PARENT_IDKEY"
                                    sValues &= ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is an integer where -1 means absent and the column is
                                ' omitted. Any other value is bound as its string form, for
                                ' example 0 becomes "0".
                                If xSalesTaxPaymentCheckLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", xSalesTaxPaymentCheckLineRet.SeqNum.ToString)
                                    sFields &= ",SeqNum"
                                    sValues &= ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, Amount and SeqNum 2 produces
                                ' "INSERT INTO salestaxpaymentchecklineret (
                                ' TxnLineID,Amount,SeqNum ) VALUES ( @TxnLineID,@Amount,@SeqNum
                                ' )".
                                sTableAction &= sFields & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sTableAction
                            End With

                            ' Line inserts do not touch gRowsAdded or gRowsUpdated, so RecordEvent
                            ' totals count parent rows only.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' An empty name signals that this check's lines are finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' One failing line ends the Try for its whole check. The remaining lines
                        ' of that check are not inserted, and the loop moves on to the next check.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. " & "TxnID:" & xSalesTaxPaymentCheck.TxnID & ". " & sTableAction & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
#End Region
#End Region
End Class
