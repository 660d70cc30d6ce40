Imports System.Data.SqlClient

Partial Public Class Checks

    ''' <summary>
    ''' Writes each cheque in the list to the [check] table, updating existing rows and inserting
    ''' new ones. If sub-table population is on, it then rewrites the cheque's linked transactions,
    ''' expense lines, item lines and item group lines. Every row is written in its own Try, so a
    ''' bad value or SQL error is logged and the loop moves on. Each statement runs on its own, and
    ''' nothing here rolls back rows already written when a later step fails or the user cancels.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _checkList As List(Of Check))
        ' Holds the existence query for the current cheque. It is assigned only on the branch that
        ' checks for a stored row, and it is read only to build the command that follows, so
        ' nothing from one cheque's query is consulted for the next.
        Dim sCountSql As String = ""
        ' Shared text buffer for every statement this method builds, whether for the cheque row or
        ' any child table. Each statement assigns a fresh prefix before appending, and every Catch
        ' logs the buffer's current contents. A log entry therefore shows the last statement
        ' assembled before the failure. If a conversion threw midway through an UPDATE, that text
        ' is only partly built; for an INSERT it is still just the prefix, because the column
        ' lists are joined in only at the end.
        Dim sSql As String = ""
        ' Column-name half of an INSERT. It is emptied before every insert, cheque or child, and
        ' grows by one entry per present field. For example, a cheque carrying only TxnID,
        ' RefNumber and Amount gives "TxnID,RefNumber,Amount".
        Dim sInsertStr As String = ""
        ' Placeholder half of an INSERT, kept position for position with sInsertStr. For the same
        ' three fields it reads "@TxnID,@RefNumber,@Amount". The two halves meet only when the
        ' final statement text is joined, so neither can be changed alone.
        Dim sInsertValuesStr As String = ""
        ' Declared as Object because ExecuteScalar returns Object. The later "iCount > 0"
        ' comparison is late-bound, which needs Option Strict Off for this file.
        Dim iCount As Object = 0
        ' Total of linked transactions over cheques whose own row was written. It is passed as the
        ' second argument of ChildRecordEvent during the linked-transaction pass. Example: stored
        ' cheques with 2, 0 and 1 linked transactions give a total of 3.
        Dim iLinkedTxnCount As Long = 0
        ' Same kind of total for expense lines. It is summed from each stored cheque's expense
        ' list before any expense row is inserted, so it also counts lines whose insert later
        ' fails.
        Dim iExpenseLineRetCount As Long = 0
        ' Total of item lines taken from each cheque's own itemLineRetList. The item lines held
        ' inside each group line's list are not added to it.
        Dim iItemLineRetCount As Long = 0
        ' Total of group lines across stored cheques. It is the denominator of progress in the
        ' last child pass, one per group line however many nested lines each holds.
        Dim iItemGroupLineRetCount As Long = 0

        '   Plug values into sql and insert into the database
        For Each element As Check In _checkList
            ' One Try per cheque: a parse or SQL error anywhere in this block skips only this
            ' cheque. The counters and the progress event that follow the write are not reached
            ' for it.
            Try

                '    Advise status
                RaiseEvent StatusEvent("Sending to database: Check")

                ' Cancel is checked before any database work for each cheque. Returning here also
                ' skips the whole child phase, so cheques already written keep their old child
                ' rows.
                If gCancel = True Then   '   user hit cancel, so return
                    ' Raised before leaving, so listeners learn that the run stopped even though
                    ' this cheque has not been touched in the database.
                    RaiseEvent CancelEvent()
                    ' This Return inside the Try leaves the method at once without passing through
                    ' the Catch. No error is logged, and neither row counter moves for this
                    ' cheque.
                    Return
                End If

                ' The existence query is skipped only when all three hold: user data is not
                ' supported, gAppendData is not empty, and the table had no records. In every
                ' other case the COUNT decides between UPDATE and INSERT. COUNT(*) always returns
                ' one row, so when it runs, ExecuteScalar yields a boxed Integer of zero or more,
                ' never Nothing.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then  '    if table doesn't have records no need to check for existing record
                    '    Check for existing record
                    sCountSql = "SELECT COUNT(*) FROM [check] WHERE TxnID = @TxnID"
                    ' Each cheque gets a new command on the shared oConnSQL connection. That
                    ' connection has to be open already, because this method neither opens nor
                    ' closes it. The command is replaced, not reused, when the UPDATE or INSERT
                    ' command is created below.
                    commandSQL = New SqlClient.SqlCommand(sCountSql, oConnSQL)
                    ' A parameter whose value is Nothing is treated by SqlClient as not supplied,
                    ' which makes the query fail. Nothing is therefore replaced with an empty
                    ' string, and the COUNT then simply matches no row.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(element.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' count. Example: one stored row with this TxnID yields 1 and the UPDATE
                    ' branch runs, while 0 sends the cheque to the INSERT branch. Nothing in this
                    ' method changes the three flags tested above, so when the COUNT is skipped
                    ' for the first cheque, iCount stays at its starting 0 and the cheques in this
                    ' call go to the INSERT branch.
                    iCount = commandSQL.ExecuteScalar
                End If
                ' A positive count means a row with this TxnID is already stored, so its columns
                ' are overwritten in place.
                If iCount > 0 Then
                    '   this record already exists
                    sSql = "UPDATE [check] Set "
                    ' A second, separate command is built for the UPDATE. Its text and connection
                    ' are set only after the SET list is complete. Parameters and SQL text
                    ' therefore grow together and are attached in one step at the end of the With
                    ' block.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET item written without a leading comma. Every
                        ' later item starts with ",", so this one has to stay first in the list.
                        ' When it is empty, that comma is removed before the WHERE is appended.
                        If element.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text it
                            ' cannot parse raises FormatException, which the Catch below turns
                            ' into a log entry. The whole cheque is then skipped, and none of its
                            ' fields are written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            ' With a TimeCreated value the text now reads "UPDATE [check] Set
                            ' TimeCreated=@TimeCreated". Every later item is appended after it
                            ' with its own comma.
                            sSql &= "TimeCreated=@TimeCreated"
                        End If

                        If element.TimeModified <> "" Then
                            ' TimeModified is converted the same way as TimeCreated. When it is
                            ' empty, the stored modification time stays as it was rather than
                            ' being cleared.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            sSql &= ",TimeModified=@TimeModified"
                        End If

                        If element.EditSequence <> "" Then
                            ' EditSequence is passed as the raw string without conversion, so any
                            ' text value is accepted and no parse error can arise from it.
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            sSql &= ",EditSequence=@EditSequence"
                        End If

                        If element.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-digits and on values outside the Int32
                            ' range. Either case abandons this cheque through the Catch below.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(element.TxnNumber))
                            sSql &= ",TxnNumber=@TxnNumber"
                        End If

                        ' In this UPDATE, references, RefNumber, Memo and the address fields are
                        ' always written: an empty source value is sent as Convert.DBNull and
                        ' clears the column. Dates, amounts, TxnNumber, the boolean flags, sales
                        ' tax code, ExternalGUID and UserData are added only when present. When
                        ' any of those is empty, the stored value is left as it was.
                        If element.AccountRef_ListID <> "" Then
                            ' AddWithValue takes the parameter type from the .NET value. A String
                            ' here becomes a text parameter, while the Convert.DBNull branch below
                            ' sends a database NULL.
                            .Parameters.AddWithValue("@AccountRef_ListID", element.AccountRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value. Unlike Nothing, it counts as a
                            ' supplied value, so the statement runs and the column is set to NULL.
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' Appended outside the If, so this SET item is present in every UPDATE
                        ' whatever the field holds. The parameter is also added on both branches,
                        ' which keeps the statement text and the parameter collection matched one
                        ' for one.
                        sSql &= ",AccountRef_ListID=@AccountRef_ListID"

                        If element.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", element.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        ' Same always-written pattern as the ListID above. A cheque returned with
                        ' no account name clears the stored account name.
                        sSql &= ",AccountRef_FullName=@AccountRef_FullName"

                        If element.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", element.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' Payee references follow the same rule. A cheque that comes back without
                        ' a payee has both payee columns set to NULL, not left at their stored
                        ' values.
                        sSql &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"

                        If element.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", element.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"

                        If element.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", element.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' RefNumber is always in the SET list, so an empty reference number blanks
                        ' the stored one rather than keeping it.
                        sSql &= ",RefNumber=@RefNumber"

                        If element.TxnDate <> "" Then
                            ' Only a non-empty TxnDate is converted. A date string the current
                            ' culture cannot read throws here, and the whole cheque is abandoned,
                            ' just as with TimeCreated.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(element.TxnDate))
                            sSql &= ",TxnDate=@TxnDate"
                        End If

                        ' Convert.ToDecimal uses the current culture's decimal and group
                        ' separators. The same text can therefore give different amounts on
                        ' machines with different regional settings.
                        If element.Amount <> "" Then
                            ' Amount becomes a decimal parameter. Example: "1234.50" is read as
                            ' 1234.5 where "." is the decimal separator, but where "." is the
                            ' group separator the same text may come out as 123450.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(element.Amount))
                            sSql &= ",Amount=@Amount"
                        End If

                        If element.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", element.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        ' Currency references are always written, so a cheque returned without a
                        ' currency clears the stored currency reference. ExchangeRate and
                        ' AmountInHomeCurrency below are optional instead, and an empty value
                        ' leaves what is stored.
                        sSql &= ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If element.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", element.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If element.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as a decimal with the current culture. When
                            ' it is empty it is not in the SET list at all, so the stored rate
                            ' survives the update.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(element.ExchangeRate))
                            sSql &= ",ExchangeRate=@ExchangeRate"
                        End If

                        If element.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(element.AmountInHomeCurrency))
                            ' AmountInHomeCurrency follows the same optional rule. An unparseable
                            ' value throws before the statement runs, so the cheque is skipped
                            ' with none of its columns changed.
                            sSql &= ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' The parameter is named @FooMemo while the column is [Memo]. The same
                        ' pairing is used in the INSERT below and in the expense line insert, so a
                        ' rename has to change all of them together.
                        If element.Memo <> "" Then
                            ' The name @FooMemo only has to match the placeholder in the SET item
                            ' two lines below. SqlClient binds parameters by name, not by position
                            ' in the collection.
                            .Parameters.AddWithValue("@FooMemo", element.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Because the Else branch sends NULL, an empty memo blanks a stored memo
                        ' on this update path.
                        sSql &= ",[Memo]=@FooMemo"

                        If element.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", element.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        ' The five address lines, city, state, postal code, country and note are
                        ' all always written. An address returned with fewer lines therefore
                        ' clears the higher-numbered lines stored before. Example: a stored
                        ' three-line address updated with two lines leaves Address_Addr3 NULL.
                        sSql &= ",Address_Addr1=@Address_Addr1"

                        If element.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", element.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sSql &= ",Address_Addr2=@Address_Addr2"

                        If element.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", element.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sSql &= ",Address_Addr3=@Address_Addr3"

                        If element.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", element.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sSql &= ",Address_Addr4=@Address_Addr4"

                        If element.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", element.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sSql &= ",Address_Addr5=@Address_Addr5"

                        If element.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", element.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sSql &= ",Address_City=@Address_City"

                        If element.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", element.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sSql &= ",Address_State=@Address_State"

                        If element.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", element.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sSql &= ",Address_PostalCode=@Address_PostalCode"

                        If element.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", element.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sSql &= ",Address_Country=@Address_Country"

                        If element.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", element.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        ' Address_Note is the last always-written item. Every item after it is
                        ' optional, and since each one starts with a comma, their order can change
                        ' freely as long as TimeCreated stays first.
                        sSql &= ",Address_Note=@Address_Note"

                        If element.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Text such as "1" or "yes" throws, and this cheque is
                            ' skipped.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(element.IsToBePrinted))
                            ' With "True" sent, the parameter becomes a Boolean, which SqlClient
                            ' passes to the server as a bit value.
                            sSql &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If element.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded uses the same string-to-Boolean conversion. An empty
                            ' value leaves the stored flag unchanged, because the SET item is then
                            ' left out.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(element.IsTaxIncluded))
                            sSql &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If element.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", element.SalesTaxCodeRef_ListID)
                            ' The two sales tax code fields are added independently, so one half
                            ' of the reference can be updated while the other keeps its stored
                            ' value.
                            sSql &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If element.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", element.SalesTaxCodeRef_FullName)
                            sSql &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If element.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", element.ExternalGUID)
                            ' ExternalGUID is sent as text, not converted to a Guid, so whatever
                            ' string was returned is what reaches the column.
                            sSql &= ",ExternalGUID=@ExternalGUID"
                        End If

                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            ' UserData is the last SET item. Only a non-empty value is written, so
                            ' a refresh that carries no user data leaves the stored value as it
                            ' was.
                            sSql &= ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified present, the text
                        ' starts "UPDATE [check] Set ,TimeModified=@TimeModified", and this
                        ' Replace turns it into "UPDATE [check] Set TimeModified=@TimeModified".
                        ' The pattern must match the prefix exactly, including "Set" and its
                        ' single spaces, so changing the prefix where the UPDATE text begins means
                        ' changing this pattern too.
                        sSql = sSql.Replace("UPDATE [check] Set ,", "UPDATE [check] Set ")


                        ' The row is matched on TxnID, the same key the COUNT query above used to
                        ' decide that it exists.
                        If element.TxnID <> "" Then
                            ' The key parameter is added after all the SET parameters. Its place
                            ' in the collection does not matter, only that the placeholder in the
                            ' WHERE text has a matching entry.
                            .Parameters.AddWithValue("@TxnID", element.TxnID)
                            sSql &= " WHERE TxnID=@TxnID"
                        End If

                        ' The shared connection is attached only once the statement is complete.
                        ' The same oConnSQL serves the COUNT, this UPDATE and every insert in the
                        ' method.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' Example: with TimeCreated, TxnID and only the always-written fields
                        ' present, the final text is "UPDATE [check] Set
                        ' TimeCreated=@TimeCreated,AccountRef_ListID=@AccountRef_ListID,...,Address_Note=@Address_Note
                        ' WHERE TxnID=@TxnID".
                        .CommandText = sSql
                    End With

                    '    Execute the update sql
                    commandSQL.ExecuteNonQuery()
                    ' Reached only when the update succeeded. The same holds for the gRowsUpdated
                    ' increment below, so that counter never includes a failed update.
                    commandSQL.Dispose()

                    ' Counts rows updated across the run; it is added to gRowsAdded for the
                    ' progress event below.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    '   this record doesn't exist yet, so insert it
                    sInsertStr = ""
                    sInsertValuesStr = ""
                    ' The prefix ends with "( " so that the column list can follow directly. The
                    ' closing parenthesis and the VALUES clause are added only after every field
                    ' has been checked.
                    sSql = "INSERT INTO [check] ( "
                    ' A fresh command for the insert, so none of the parameters from the COUNT
                    ' query are carried into it.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' The INSERT builds two lists in step: each present field appends its
                        ' column name to sInsertStr and its placeholder to sInsertValuesStr, in
                        ' the same position. TxnID is the only entry without a leading comma.
                        ' Unlike the UPDATE, empty fields are left out of the statement entirely,
                        ' so those columns get their table default or NULL.
                        If element.TxnID <> "" Then
                            ' The cheque's TxnID is its row key here. It is also the value every
                            ' child pass later hands to DeleteChildRecordFromDB when clearing this
                            ' cheque's linked, expense, item and group rows.
                            .Parameters.AddWithValue("@TxnID", element.TxnID)
                            sInsertStr &= "TxnID"
                            sInsertValuesStr &= "@TxnID"
                        End If

                        If element.TimeCreated <> "" Then
                            ' A bad timestamp throws before ExecuteNonQuery is reached, so no
                            ' partial row is inserted for this cheque.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            sInsertStr &= ",TimeCreated"
                            sInsertValuesStr &= ",@TimeCreated"
                        End If

                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            sInsertStr &= ",TimeModified"
                            sInsertValuesStr &= ",@TimeModified"
                        End If

                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            sInsertStr &= ",EditSequence"
                            sInsertValuesStr &= ",@EditSequence"
                        End If

                        If element.TxnNumber <> "" Then
                            ' TxnNumber is sent as an Int32. Text above 2147483647 raises
                            ' OverflowException, and the cheque is logged and skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(element.TxnNumber))
                            sInsertStr &= ",TxnNumber"
                            sInsertValuesStr &= ",@TxnNumber"
                        End If

                        If element.AccountRef_ListID <> "" Then
                            ' Unlike the UPDATE branch, no Convert.DBNull is sent. An empty
                            ' AccountRef_ListID removes the column and its placeholder from both
                            ' lists together.
                            .Parameters.AddWithValue("@AccountRef_ListID", element.AccountRef_ListID)
                            sInsertStr &= ",AccountRef_ListID"
                            sInsertValuesStr &= ",@AccountRef_ListID"
                        End If

                        If element.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", element.AccountRef_FullName)
                            sInsertStr &= ",AccountRef_FullName"
                            sInsertValuesStr &= ",@AccountRef_FullName"
                        End If

                        If element.PayeeEntityRef_ListID <> "" Then
                            ' Payee references are optional here as well. A new row gets no payee
                            ' columns from this statement when both halves are empty.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", element.PayeeEntityRef_ListID)
                            sInsertStr &= ",PayeeEntityRef_ListID"
                            sInsertValuesStr &= ",@PayeeEntityRef_ListID"
                        End If

                        If element.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", element.PayeeEntityRef_FullName)
                            sInsertStr &= ",PayeeEntityRef_FullName"
                            sInsertValuesStr &= ",@PayeeEntityRef_FullName"
                        End If

                        If element.RefNumber <> "" Then
                            ' RefNumber stays a string, so values with leading zeros or letters
                            ' are stored exactly as received.
                            .Parameters.AddWithValue("@RefNumber", element.RefNumber)
                            sInsertStr &= ",RefNumber"
                            sInsertValuesStr &= ",@RefNumber"
                        End If

                        If element.TxnDate <> "" Then
                            ' TxnDate is converted with the current culture just as in the UPDATE
                            ' branch, so the same text gives the same date on both paths.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(element.TxnDate))
                            sInsertStr &= ",TxnDate"
                            sInsertValuesStr &= ",@TxnDate"
                        End If

                        If element.Amount <> "" Then
                            ' Amount parsing matches the UPDATE branch, so an amount text that
                            ' would make an update fail also makes this insert fail.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(element.Amount))
                            sInsertStr &= ",Amount"
                            sInsertValuesStr &= ",@Amount"
                        End If

                        If element.CurrencyRef_ListID <> "" Then
                            ' Currency ListID and FullName are each optional. One may be stored
                            ' while the other is left out of the statement.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", element.CurrencyRef_ListID)
                            sInsertStr &= ",CurrencyRef_ListID"
                            sInsertValuesStr &= ",@CurrencyRef_ListID"
                        End If

                        If element.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", element.CurrencyRef_FullName)
                            sInsertStr &= ",CurrencyRef_FullName"
                            sInsertValuesStr &= ",@CurrencyRef_FullName"
                        End If

                        If element.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(element.ExchangeRate))
                            sInsertStr &= ",ExchangeRate"
                            sInsertValuesStr &= ",@ExchangeRate"
                        End If

                        If element.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(element.AmountInHomeCurrency))
                            sInsertStr &= ",AmountInHomeCurrency"
                            sInsertValuesStr &= ",@AmountInHomeCurrency"
                        End If

                        If element.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", element.Memo)
                            ' The column keeps its brackets in the column list and pairs with
                            ' @FooMemo, the parameter added just above.
                            sInsertStr &= ",[Memo]"
                            sInsertValuesStr &= ",@FooMemo"
                        End If

                        If element.Address_Addr1 <> "" Then
                            ' Each present address part adds exactly one column and one
                            ' placeholder, for example ",Address_City" and ",@Address_City", so
                            ' the two lists stay the same length.
                            .Parameters.AddWithValue("@Address_Addr1", element.Address_Addr1)
                            sInsertStr &= ",Address_Addr1"
                            sInsertValuesStr &= ",@Address_Addr1"
                        End If

                        If element.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", element.Address_Addr2)
                            sInsertStr &= ",Address_Addr2"
                            sInsertValuesStr &= ",@Address_Addr2"
                        End If

                        If element.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", element.Address_Addr3)
                            sInsertStr &= ",Address_Addr3"
                            sInsertValuesStr &= ",@Address_Addr3"
                        End If

                        If element.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", element.Address_Addr4)
                            sInsertStr &= ",Address_Addr4"
                            sInsertValuesStr &= ",@Address_Addr4"
                        End If

                        If element.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", element.Address_Addr5)
                            sInsertStr &= ",Address_Addr5"
                            sInsertValuesStr &= ",@Address_Addr5"
                        End If

                        If element.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", element.Address_City)
                            sInsertStr &= ",Address_City"
                            sInsertValuesStr &= ",@Address_City"
                        End If

                        If element.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", element.Address_State)
                            sInsertStr &= ",Address_State"
                            sInsertValuesStr &= ",@Address_State"
                        End If

                        If element.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", element.Address_PostalCode)
                            sInsertStr &= ",Address_PostalCode"
                            sInsertValuesStr &= ",@Address_PostalCode"
                        End If

                        If element.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", element.Address_Country)
                            sInsertStr &= ",Address_Country"
                            sInsertValuesStr &= ",@Address_Country"
                        End If

                        If element.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", element.Address_Note)
                            sInsertStr &= ",Address_Note"
                            sInsertValuesStr &= ",@Address_Note"
                        End If

                        If element.IsToBePrinted <> "" Then
                            ' A "true" or "False" string becomes a Boolean, which SqlClient passes
                            ' as a bit value.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(element.IsToBePrinted))
                            sInsertStr &= ",IsToBePrinted"
                            sInsertValuesStr &= ",@IsToBePrinted"
                        End If

                        If element.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(element.IsTaxIncluded))
                            sInsertStr &= ",IsTaxIncluded"
                            sInsertValuesStr &= ",@IsTaxIncluded"
                        End If

                        If element.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", element.SalesTaxCodeRef_ListID)
                            sInsertStr &= ",SalesTaxCodeRef_ListID"
                            sInsertValuesStr &= ",@SalesTaxCodeRef_ListID"
                        End If

                        If element.SalesTaxCodeRef_FullName <> "" Then
                            ' Sales tax code fields are written only when present, the same as in
                            ' the UPDATE branch.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", element.SalesTaxCodeRef_FullName)
                            sInsertStr &= ",SalesTaxCodeRef_FullName"
                            sInsertValuesStr &= ",@SalesTaxCodeRef_FullName"
                        End If

                        If element.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", element.ExternalGUID)
                            sInsertStr &= ",ExternalGUID"
                            sInsertValuesStr &= ",@ExternalGUID"
                        End If

                        If element.UserData <> "" Then
                            ' UserData is the last pair. The statement is finished straight after
                            ' it by joining the two lists.
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            sInsertStr &= ",UserData"
                            sInsertValuesStr &= ",@UserData"
                        End If


                        ' For example, with only TxnID and Amount present, this gives "INSERT INTO
                        ' [check] ( TxnID,Amount ) VALUES ( @TxnID,@Amount )". Adding a field to
                        ' one list without the other misaligns every value after it.
                        sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                        ' The shared connection is attached only once the full text is ready. It
                        ' is the same connection the COUNT query used.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' Whatever the mix of fields, this text carries as many placeholders as
                        ' the parameter collection holds entries, because each If adds both
                        ' together.
                        .CommandText = sSql
                    End With

                    '    Execute the insert sql
                    commandSQL.ExecuteNonQuery()
                    ' Disposed only after the insert succeeds. The next cheque creates its own
                    ' command.
                    commandSQL.Dispose()

                    ' Counts only inserts that completed; a failed insert jumps to the Catch
                    ' first.
                    GlobalVariable.gRowsAdded += 1

                End If

                ' Failed cheques add to neither counter, so the reported position can finish below
                ' gtotalRecord when some records fail.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' Child totals grow only for cheques whose own write succeeded, because these
                ' lines sit after the write inside the Try. They serve as the second argument of
                ' ChildRecordEvent in the child passes.
                iLinkedTxnCount += element.linkedTxnList.Count
                ' Expense lines are counted from the cheque's list before any expense row is
                ' tried, so this total includes lines whose insert later fails.
                iExpenseLineRetCount += element.expenseLineRetList.Count
                ' Only the cheque's own item line list is counted. The item lines held inside each
                ' group line are not added here.
                iItemLineRetCount += element.itemLineRetList.Count
                ' Group lines are counted one per entry, regardless of how many nested item lines
                ' each contains.
                iItemGroupLineRetCount += element.itemGroupLineRetList.Count
            Catch ex As Exception
                '   log error and continue
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & element.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                ' The error is recorded twice: once in the log with the statement text, and once
                ' through NewError against this table and TxnID. The logged SQL carries
                ' placeholders only, because every value travels as a parameter.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, element.TxnID)
            End Try
        Next

        ' The child phase starts only after every cheque in the list has been tried, and it runs
        ' even for cheques whose own insert or update failed above. Their child rows are still
        ' deleted and rewritten against a TxnID that may have no parent row. The four passes below
        ' each walk the whole list in a fixed order: linked transactions, expense lines, item
        ' lines, then item groups with their nested item lines.
        If gSupportSubTablesPopulate = True Then   ' Only saving child tables if populate is enabled

            ' First of the four child passes. It walks the list from the start again and writes
            ' only to the linkedtxnret table, clearing each cheque's rows by its TxnID.
            For Each element As Check In _checkList
                ' Old child rows are removed only when the cheque brings at least one child of
                ' this kind. A cheque whose list is empty keeps whatever linkedtxnret rows it
                ' already had. When rows are replaced, the delete happens once, before any insert.
                ' Each insert below then succeeds or fails on its own, so a failed insert leaves
                ' that row missing.
                If element.linkedTxnList.Count > 0 Then
                    ' In the child passes, cancel is checked once per cheque, before its delete. A
                    ' cancel raised while a cheque's child rows are being inserted takes effect at
                    ' the next cheque that has children.
                    If gCancel = True Then   '   user hit cancel, so return
                        RaiseEvent CancelEvent()
                        ' Leaving here means the expense, item and group passes do not run, so
                        ' those tables are neither cleared nor rewritten for any cheque in this
                        ' call.
                        Return
                    End If
                    '   populate the table
                    DeleteChildRecordFromDB("linkedtxnret", element.TxnID)  '  need to delete all child records before repopulating
                    ' ChildTableEvent names the table before its rows are inserted. Listeners see
                    ' "LinkedTxn" here and an empty name once this cheque's rows are done.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    '    Advise status
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' i counts rows attempted, not rows stored. It is raised before the insert, so
                    ' a row that then fails has already been reported as progress.
                    Dim i As Long = 0   '  child record counter
                    ' Rows are inserted in list order, each in its own Try, so one bad row does
                    ' not stop the rest of this cheque's linked transactions.
                    For Each iitem As LinkedTxn In element.linkedTxnList
                        Try
                            i += 1
                            ' Progress is reported before the insert is attempted.
                            RaiseEvent ChildRecordEvent(i, iLinkedTxnCount)
                            sInsertStr = ""
                            sInsertValuesStr = ""
                            ' Each child insert starts from a new prefix and empty lists, so
                            ' nothing carries over from the previous row or from the cheque
                            ' insert.
                            sSql = "INSERT INTO linkedtxnret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' Column and placeholder lists are built in step, as for the
                                ' cheque insert. TxnID must remain the only entry without a
                                ' leading comma.
                                If iitem.TxnID <> "" Then
                                    ' This TxnID belongs to the linked transaction itself. It is
                                    ' the same value the Catch below uses to identify the row in
                                    ' its log and error entries.
                                    .Parameters.AddWithValue("@TxnID", iitem.TxnID)
                                    sInsertStr &= "TxnID"
                                    sInsertValuesStr &= "@TxnID"
                                End If

                                If iitem.TxnType <> "" Then
                                    ' TxnType is stored as text exactly as returned.
                                    .Parameters.AddWithValue("@TxnType", iitem.TxnType)
                                    sInsertStr &= ",TxnType"
                                    sInsertValuesStr &= ",@TxnType"
                                End If

                                If iitem.TxnDate <> "" Then
                                    ' The linked date is converted with the current culture. A
                                    ' failure here skips only this linked row.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(iitem.TxnDate))
                                    sInsertStr &= ",TxnDate"
                                    sInsertValuesStr &= ",@TxnDate"
                                End If

                                If iitem.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", iitem.RefNumber)
                                    sInsertStr &= ",RefNumber"
                                    sInsertValuesStr &= ",@RefNumber"
                                End If

                                If iitem.LinkType <> "" Then
                                    ' LinkType is stored as text, and no value is checked against
                                    ' a fixed set before it is sent.
                                    .Parameters.AddWithValue("@LinkType", iitem.LinkType)
                                    sInsertStr &= ",LinkType"
                                    sInsertValuesStr &= ",@LinkType"
                                End If

                                If iitem.Amount <> "" Then
                                    ' A linked amount that cannot be parsed abandons just this
                                    ' row, not the cheque or its other linked transactions.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iitem.Amount))
                                    sInsertStr &= ",Amount"
                                    sInsertValuesStr &= ",@Amount"
                                End If

                                ' PARENT_IDKEY ties this row to its owning record. Like every
                                ' other column here, it is written only when present.
                                If iitem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iitem.PARENT_IDKEY)
                                    sInsertStr &= ",PARENT_IDKEY"
                                    sInsertValuesStr &= ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an unset SeqNum. Other values are sent as text, for
                                ' example 3 as "3", and SQL Server converts them to the column's
                                ' type on insert.
                                If iitem.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", iitem.SeqNum.ToString)
                                    sInsertStr &= ",SeqNum"
                                    sInsertValuesStr &= ",@SeqNum"
                                End If

                                ' Built the same way as the cheque insert: "INSERT INTO
                                ' linkedtxnret ( " followed by the column list, " ) VALUES ( " and
                                ' the placeholder list.
                                sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                                ' Same shared connection as the cheque statements.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With

                            '    Execute the insert sql
                            commandSQL.ExecuteNonQuery()
                            ' Disposed only on success. Every row builds its own command.
                            commandSQL.Dispose()


                        Catch ex As Exception
                            '   log error and continue
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & iitem.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' Recorded under "LinkedTxn" with the child's own TxnID. The cheque's
                            ' TxnID does not appear in this error entry.
                            NewError("LinkedTxn", "Populating Sql server db", ex.Message, iitem.TxnID)
                        End Try
                    Next
                    ' An empty name tells listeners that no child table is in progress any more.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
            ' Zeroed once every cheque's linked transactions have been handled. The next pass uses
            ' its own total.
            iLinkedTxnCount = 0  '   reset the field value

            ' Second pass: expense lines, written to expenselineret and cleared by the cheque's
            ' TxnID.
            For Each element As Check In _checkList
                ' Expense lines follow the same rule as linked transactions. Existing
                ' expenselineret rows are cleared only for a cheque that brings at least one
                ' expense line, and the clear runs once, before any insert.
                If element.expenseLineRetList.Count > 0 Then
                    ' Checked once per cheque that has expense lines, before its old rows are
                    ' removed.
                    If gCancel = True Then   '   user hit cancel, so return
                        RaiseEvent CancelEvent()
                        ' Returning here leaves the item and group passes unrun, while the
                        ' linked-transaction pass has already completed for the whole list.
                        Return
                    End If
                    '   populate the table
                    DeleteChildRecordFromDB("expenselineret", element.TxnID)  '  need to delete all child records before repopulating
                    ' Listeners receive "ExpenseLineRet" while this cheque's expense rows are
                    ' inserted.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    '    Advise status
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    Dim i As Long = 0   '  child record counter
                    ' Lines are inserted in list order. Each has its own Try and is logged
                    ' separately on failure.
                    For Each iitem As ExpenseLineRet In element.expenseLineRetList
                        Try
                            i += 1
                            ' Example: with stored cheques holding 3 and 2 expense lines, the
                            ' total is 5. Because i restarts per cheque, the second cheque reports
                            ' 1 of 5 and then 2 of 5.
                            RaiseEvent ChildRecordEvent(i, iExpenseLineRetCount)
                            sInsertStr = ""
                            sInsertValuesStr = ""
                            ' Fresh prefix for each expense line; the column and placeholder lists
                            ' were emptied just above.
                            sSql = "INSERT INTO expenselineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column written without a leading comma, so
                                ' it must stay first in the list.
                                If iitem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iitem.TxnLineID)
                                    sInsertStr &= "TxnLineID"
                                    sInsertValuesStr &= "@TxnLineID"
                                End If

                                If iitem.AccountRef_ListID <> "" Then
                                    ' The account reference on an expense line is optional. When
                                    ' both halves are empty, this statement gives the row no
                                    ' account columns.
                                    .Parameters.AddWithValue("@AccountRef_ListID", iitem.AccountRef_ListID)
                                    sInsertStr &= ",AccountRef_ListID"
                                    sInsertValuesStr &= ",@AccountRef_ListID"
                                End If

                                If iitem.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", iitem.AccountRef_FullName)
                                    sInsertStr &= ",AccountRef_FullName"
                                    sInsertValuesStr &= ",@AccountRef_FullName"
                                End If

                                If iitem.Amount <> "" Then
                                    ' Expense amounts are parsed with the current culture, like
                                    ' the cheque amount.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iitem.Amount))
                                    sInsertStr &= ",Amount"
                                    sInsertValuesStr &= ",@Amount"
                                End If

                                If iitem.Memo <> "" Then
                                    ' The expense memo reuses the @FooMemo name. Each command has
                                    ' its own parameter collection, so it does not clash with the
                                    ' cheque's.
                                    .Parameters.AddWithValue("@FooMemo", iitem.Memo)
                                    sInsertStr &= ",[Memo]"
                                    sInsertValuesStr &= ",@FooMemo"
                                End If

                                If iitem.CustomerRef_ListID <> "" Then
                                    ' Customer, class, sales tax code and sales rep references are
                                    ' each stored as an optional ListID and FullName pair.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", iitem.CustomerRef_ListID)
                                    sInsertStr &= ",CustomerRef_ListID"
                                    sInsertValuesStr &= ",@CustomerRef_ListID"
                                End If

                                If iitem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", iitem.CustomerRef_FullName)
                                    sInsertStr &= ",CustomerRef_FullName"
                                    sInsertValuesStr &= ",@CustomerRef_FullName"
                                End If

                                If iitem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", iitem.ClassRef_ListID)
                                    sInsertStr &= ",ClassRef_ListID"
                                    sInsertValuesStr &= ",@ClassRef_ListID"
                                End If

                                If iitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", iitem.ClassRef_FullName)
                                    sInsertStr &= ",ClassRef_FullName"
                                    sInsertValuesStr &= ",@ClassRef_FullName"
                                End If

                                If iitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", iitem.SalesTaxCodeRef_ListID)
                                    sInsertStr &= ",SalesTaxCodeRef_ListID"
                                    sInsertValuesStr &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If iitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", iitem.SalesTaxCodeRef_FullName)
                                    sInsertStr &= ",SalesTaxCodeRef_FullName"
                                    sInsertValuesStr &= ",@SalesTaxCodeRef_FullName"
                                End If

                                If iitem.BillableStatus <> "" Then
                                    ' BillableStatus is stored as text exactly as returned.
                                    .Parameters.AddWithValue("@BillableStatus", iitem.BillableStatus)
                                    sInsertStr &= ",BillableStatus"
                                    sInsertValuesStr &= ",@BillableStatus"
                                End If

                                If iitem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", iitem.SalesRepRef_ListID)
                                    sInsertStr &= ",SalesRepRef_ListID"
                                    sInsertValuesStr &= ",@SalesRepRef_ListID"
                                End If

                                If iitem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", iitem.SalesRepRef_FullName)
                                    sInsertStr &= ",SalesRepRef_FullName"
                                    sInsertValuesStr &= ",@SalesRepRef_FullName"
                                End If

                                If iitem.CustomField1 <> "" Then
                                    ' The fifteen custom fields are each written only when
                                    ' non-empty, in numeric order. All are strings, so none of
                                    ' them can cause a conversion failure.
                                    .Parameters.AddWithValue("@CustomField1", iitem.CustomField1)
                                    sInsertStr &= ",CustomField1"
                                    sInsertValuesStr &= ",@CustomField1"
                                End If

                                If iitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iitem.CustomField2)
                                    sInsertStr &= ",CustomField2"
                                    sInsertValuesStr &= ",@CustomField2"
                                End If

                                If iitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iitem.CustomField3)
                                    sInsertStr &= ",CustomField3"
                                    sInsertValuesStr &= ",@CustomField3"
                                End If

                                If iitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iitem.CustomField4)
                                    sInsertStr &= ",CustomField4"
                                    sInsertValuesStr &= ",@CustomField4"
                                End If

                                If iitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iitem.CustomField5)
                                    sInsertStr &= ",CustomField5"
                                    sInsertValuesStr &= ",@CustomField5"
                                End If

                                If iitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iitem.CustomField6)
                                    sInsertStr &= ",CustomField6"
                                    sInsertValuesStr &= ",@CustomField6"
                                End If

                                If iitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iitem.CustomField7)
                                    sInsertStr &= ",CustomField7"
                                    sInsertValuesStr &= ",@CustomField7"
                                End If

                                If iitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iitem.CustomField8)
                                    sInsertStr &= ",CustomField8"
                                    sInsertValuesStr &= ",@CustomField8"
                                End If

                                If iitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iitem.CustomField9)
                                    sInsertStr &= ",CustomField9"
                                    sInsertValuesStr &= ",@CustomField9"
                                End If

                                If iitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iitem.CustomField10)
                                    sInsertStr &= ",CustomField10"
                                    sInsertValuesStr &= ",@CustomField10"
                                End If

                                If iitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iitem.CustomField11)
                                    sInsertStr &= ",CustomField11"
                                    sInsertValuesStr &= ",@CustomField11"
                                End If

                                If iitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iitem.CustomField12)
                                    sInsertStr &= ",CustomField12"
                                    sInsertValuesStr &= ",@CustomField12"
                                End If

                                If iitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iitem.CustomField13)
                                    sInsertStr &= ",CustomField13"
                                    sInsertValuesStr &= ",@CustomField13"
                                End If

                                If iitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iitem.CustomField14)
                                    sInsertStr &= ",CustomField14"
                                    sInsertValuesStr &= ",@CustomField14"
                                End If

                                If iitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iitem.CustomField15)
                                    sInsertStr &= ",CustomField15"
                                    sInsertValuesStr &= ",@CustomField15"
                                End If

                                If iitem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is optional here, as it is on linked
                                    ' transactions.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iitem.PARENT_IDKEY)
                                    sInsertStr &= ",PARENT_IDKEY"
                                    sInsertValuesStr &= ",@PARENT_IDKEY"
                                End If

                                If iitem.SeqNum <> -1 Then
                                    ' SeqNum follows the same -1 rule as on linked transactions.
                                    .Parameters.AddWithValue("@SeqNum", iitem.SeqNum.ToString)
                                    sInsertStr &= ",SeqNum"
                                    sInsertValuesStr &= ",@SeqNum"
                                End If

                                sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With

                            '    Execute the insert sql
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()


                        Catch ex As Exception
                            '   log error and continue
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & iitem.TxnLineID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' Filed under "ExpenseLineRet" and keyed by the line's TxnLineID
                            ' rather than the cheque's TxnID.
                            NewError("ExpenseLineRet", "Populating Sql server db", ex.Message, iitem.TxnLineID)
                        End Try
                    Next
                    ' Sent after this cheque's expense lines, whether or not every insert
                    ' succeeded.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
            ' Zeroed after the expense pass ends.
            iExpenseLineRetCount = 0  '   reset the field value

            ' Third pass: the cheque's own item lines into itemlineret, cleared by the cheque's
            ' TxnID.
            For Each element As Check In _checkList
                ' Item lines follow the same rule. A cheque's itemlineret rows are cleared only
                ' when it brings at least one item line. Nested lines belonging to item groups are
                ' cleared separately in the group pass below, by group line ID.
                If element.itemLineRetList.Count > 0 Then
                    If gCancel = True Then   '   user hit cancel, so return
                        RaiseEvent CancelEvent()
                        ' Returning here skips the group pass, so group rows and their nested item
                        ' lines are left untouched for every cheque.
                        Return
                    End If
                    '   populate the table
                    DeleteChildRecordFromDB("itemlineret", element.TxnID)  '  need to delete all child records before repopulating
                    ' Listeners receive "ItemLineRet" while this cheque's item lines are inserted.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    '    Advise status
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim i As Long = 0   '  child record counter
                    For Each iitem As ItemLineRet In element.itemLineRetList
                        Try
                            i += 1
                            ' Progress uses the item line total collected in the cheque loop,
                            ' which covers only each cheque's own item lines.
                            RaiseEvent ChildRecordEvent(i, iItemLineRetCount)
                            sInsertStr = ""
                            sInsertValuesStr = ""
                            sSql = "INSERT INTO itemlineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID heads the item line column list as the only entry
                                ' without a leading comma.
                                If iitem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iitem.TxnLineID)
                                    sInsertStr &= "TxnLineID"
                                    sInsertValuesStr &= "@TxnLineID"
                                End If

                                If iitem.ItemRef_ListID <> "" Then
                                    ' The refresh in this class collects these same ItemRef_ListID
                                    ' values into gTxnLineItemIDKEY. Here the value is written
                                    ' only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", iitem.ItemRef_ListID)
                                    sInsertStr &= ",ItemRef_ListID"
                                    sInsertValuesStr &= ",@ItemRef_ListID"
                                End If

                                If iitem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", iitem.ItemRef_FullName)
                                    sInsertStr &= ",ItemRef_FullName"
                                    sInsertValuesStr &= ",@ItemRef_FullName"
                                End If

                                If iitem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", iitem.SalesRepRef_ListID)
                                    sInsertStr &= ",SalesRepRef_ListID"
                                    sInsertValuesStr &= ",@SalesRepRef_ListID"
                                End If

                                If iitem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", iitem.SalesRepRef_FullName)
                                    sInsertStr &= ",SalesRepRef_FullName"
                                    sInsertValuesStr &= ",@SalesRepRef_FullName"
                                End If

                                If iitem.InvSiteRef_ListID <> "" Then
                                    ' Inventory site and site location references are optional
                                    ' ListID and FullName pairs, like the other references.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", iitem.InvSiteRef_ListID)
                                    sInsertStr &= ",InvSiteRef_ListID"
                                    sInsertValuesStr &= ",@InvSiteRef_ListID"
                                End If

                                If iitem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", iitem.InvSiteRef_FullName)
                                    sInsertStr &= ",InvSiteRef_FullName"
                                    sInsertValuesStr &= ",@InvSiteRef_FullName"
                                End If

                                If iitem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", iitem.InvSiteLocRef_ListID)
                                    sInsertStr &= ",InvSiteLocRef_ListID"
                                    sInsertValuesStr &= ",@InvSiteLocRef_ListID"
                                End If

                                If iitem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", iitem.InvSiteLocRef_FullName)
                                    sInsertStr &= ",InvSiteLocRef_FullName"
                                    sInsertValuesStr &= ",@InvSiteLocRef_FullName"
                                End If

                                If iitem.SerialNumber <> "" Then
                                    ' Serial and lot numbers are stored as text without
                                    ' conversion.
                                    .Parameters.AddWithValue("@SerialNumber", iitem.SerialNumber)
                                    sInsertStr &= ",SerialNumber"
                                    sInsertValuesStr &= ",@SerialNumber"
                                End If

                                If iitem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", iitem.LotNumber)
                                    sInsertStr &= ",LotNumber"
                                    sInsertValuesStr &= ",@LotNumber"
                                End If

                                ' DESC is a T-SQL keyword, so this column must stay bracketed. Its
                                ' parameter is named @FooDesc for the same pairing reason as
                                ' @FooMemo.
                                If iitem.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", iitem.Desc)
                                    sInsertStr &= ",[Desc]"
                                    sInsertValuesStr &= ",@FooDesc"
                                End If

                                ' Quantity and Cost are parsed with the current culture, like the
                                ' cheque amounts. Unparseable text abandons only this line.
                                If iitem.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(iitem.Quantity))
                                    sInsertStr &= ",Quantity"
                                    sInsertValuesStr &= ",@Quantity"
                                End If

                                If iitem.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text. Only Quantity, Cost and
                                    ' Amount in this block are converted to decimals.
                                    .Parameters.AddWithValue("@UnitOfMeasure", iitem.UnitOfMeasure)
                                    sInsertStr &= ",UnitOfMeasure"
                                    sInsertValuesStr &= ",@UnitOfMeasure"
                                End If

                                If iitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", iitem.OverrideUOMSetRef_ListID)
                                    sInsertStr &= ",OverrideUOMSetRef_ListID"
                                    sInsertValuesStr &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If iitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", iitem.OverrideUOMSetRef_FullName)
                                    sInsertStr &= ",OverrideUOMSetRef_FullName"
                                    sInsertValuesStr &= ",@OverrideUOMSetRef_FullName"
                                End If

                                If iitem.Cost <> "" Then
                                    ' Cost uses the same culture-dependent parse as Quantity.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(iitem.Cost))
                                    sInsertStr &= ",Cost"
                                    sInsertValuesStr &= ",@Cost"
                                End If

                                If iitem.Amount <> "" Then
                                    ' An item line amount is parsed the same way, and a failure
                                    ' skips only this line.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iitem.Amount))
                                    sInsertStr &= ",Amount"
                                    sInsertValuesStr &= ",@Amount"
                                End If

                                If iitem.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", iitem.CustomerRef_ListID)
                                    sInsertStr &= ",CustomerRef_ListID"
                                    sInsertValuesStr &= ",@CustomerRef_ListID"
                                End If

                                If iitem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", iitem.CustomerRef_FullName)
                                    sInsertStr &= ",CustomerRef_FullName"
                                    sInsertValuesStr &= ",@CustomerRef_FullName"
                                End If

                                If iitem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", iitem.ClassRef_ListID)
                                    sInsertStr &= ",ClassRef_ListID"
                                    sInsertValuesStr &= ",@ClassRef_ListID"
                                End If

                                If iitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", iitem.ClassRef_FullName)
                                    sInsertStr &= ",ClassRef_FullName"
                                    sInsertValuesStr &= ",@ClassRef_FullName"
                                End If

                                If iitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", iitem.SalesTaxCodeRef_ListID)
                                    sInsertStr &= ",SalesTaxCodeRef_ListID"
                                    sInsertValuesStr &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If iitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", iitem.SalesTaxCodeRef_FullName)
                                    sInsertStr &= ",SalesTaxCodeRef_FullName"
                                    sInsertValuesStr &= ",@SalesTaxCodeRef_FullName"
                                End If

                                If iitem.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", iitem.BillableStatus)
                                    sInsertStr &= ",BillableStatus"
                                    sInsertValuesStr &= ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are stored as plain text
                                ' columns; nothing here checks that the referenced transaction
                                ' exists.
                                If iitem.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", iitem.LinkedTxnID)
                                    sInsertStr &= ",LinkedTxnID"
                                    sInsertValuesStr &= ",@LinkedTxnID"
                                End If

                                If iitem.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", iitem.LinkedTxnLineID)
                                    sInsertStr &= ",LinkedTxnLineID"
                                    sInsertValuesStr &= ",@LinkedTxnLineID"
                                End If

                                If iitem.CustomField1 <> "" Then
                                    ' Item lines carry the same fifteen optional text custom
                                    ' fields as expense lines.
                                    .Parameters.AddWithValue("@CustomField1", iitem.CustomField1)
                                    sInsertStr &= ",CustomField1"
                                    sInsertValuesStr &= ",@CustomField1"
                                End If

                                If iitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iitem.CustomField2)
                                    sInsertStr &= ",CustomField2"
                                    sInsertValuesStr &= ",@CustomField2"
                                End If

                                If iitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iitem.CustomField3)
                                    sInsertStr &= ",CustomField3"
                                    sInsertValuesStr &= ",@CustomField3"
                                End If

                                If iitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iitem.CustomField4)
                                    sInsertStr &= ",CustomField4"
                                    sInsertValuesStr &= ",@CustomField4"
                                End If

                                If iitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iitem.CustomField5)
                                    sInsertStr &= ",CustomField5"
                                    sInsertValuesStr &= ",@CustomField5"
                                End If

                                If iitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iitem.CustomField6)
                                    sInsertStr &= ",CustomField6"
                                    sInsertValuesStr &= ",@CustomField6"
                                End If

                                If iitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iitem.CustomField7)
                                    sInsertStr &= ",CustomField7"
                                    sInsertValuesStr &= ",@CustomField7"
                                End If

                                If iitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iitem.CustomField8)
                                    sInsertStr &= ",CustomField8"
                                    sInsertValuesStr &= ",@CustomField8"
                                End If

                                If iitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iitem.CustomField9)
                                    sInsertStr &= ",CustomField9"
                                    sInsertValuesStr &= ",@CustomField9"
                                End If

                                If iitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iitem.CustomField10)
                                    sInsertStr &= ",CustomField10"
                                    sInsertValuesStr &= ",@CustomField10"
                                End If

                                If iitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iitem.CustomField11)
                                    sInsertStr &= ",CustomField11"
                                    sInsertValuesStr &= ",@CustomField11"
                                End If

                                If iitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iitem.CustomField12)
                                    sInsertStr &= ",CustomField12"
                                    sInsertValuesStr &= ",@CustomField12"
                                End If

                                If iitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iitem.CustomField13)
                                    sInsertStr &= ",CustomField13"
                                    sInsertValuesStr &= ",@CustomField13"
                                End If

                                If iitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iitem.CustomField14)
                                    sInsertStr &= ",CustomField14"
                                    sInsertValuesStr &= ",@CustomField14"
                                End If

                                If iitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iitem.CustomField15)
                                    sInsertStr &= ",CustomField15"
                                    sInsertValuesStr &= ",@CustomField15"
                                End If

                                If iitem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is optional here too.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iitem.PARENT_IDKEY)
                                    sInsertStr &= ",PARENT_IDKEY"
                                    sInsertValuesStr &= ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY appears only on item lines. It is written only
                                ' when present, and when set it links a nested line to its group
                                ' line.
                                If iitem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", iitem.GroupPARENT_IDKEY)
                                    sInsertStr &= ",GroupPARENT_IDKEY"
                                    sInsertValuesStr &= ",@GroupPARENT_IDKEY"
                                End If

                                If iitem.SeqNum <> -1 Then
                                    ' SeqNum uses the same -1 marker for unset.
                                    .Parameters.AddWithValue("@SeqNum", iitem.SeqNum.ToString)
                                    sInsertStr &= ",SeqNum"
                                    sInsertValuesStr &= ",@SeqNum"
                                End If

                                sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With

                            '    Execute the insert sql
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()


                        Catch ex As Exception
                            '   log error and continue
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & iitem.TxnLineID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' Filed under "ItemLineRet" by the line's TxnLineID.
                            NewError("ItemLineRet", "Populating Sql server db", ex.Message, iitem.TxnLineID)
                        End Try
                    Next
                    ' Sent after each cheque's item lines, whatever their outcome.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
            ' Zeroed after the item pass ends.
            iItemLineRetCount = 0  '   reset the field value

            ' Fourth and last pass. It writes group rows to itemgrouplineret and their nested
            ' lines to itemlineret.
            For Each element As Check In _checkList
                ' Runs last, after the item line pass. Each group line first gets its own row,
                ' then its nested item lines are rewritten in itemlineret under the group's
                ' TxnLineID.
                If element.itemGroupLineRetList.Count > 0 Then
                    If gCancel = True Then   '   user hit cancel, so return
                        RaiseEvent CancelEvent()
                        ' Returning here leaves the group rows and nested lines of this and all
                        ' later cheques untouched.
                        Return
                    End If
                    '   populate the table
                    DeleteChildRecordFromDB("itemgrouplineret", element.TxnID)  '  need to delete all child records before repopulating
                    ' Listeners receive "ItemGroupLine" while this cheque's group lines and their
                    ' nested lines are written.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    '    Advise status
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim i As Long = 0   '  child record counter
                    ' Unlike the other passes, each group line and all its nested lines share one
                    ' Try.
                    For Each iitem As ItemGroupLineRet In element.itemGroupLineRetList
                        Try
                            ' i counts group lines only.
                            i += 1
                            ' Only group lines are counted here. The nested item lines inserted
                            ' further down do not advance this progress.
                            RaiseEvent ChildRecordEvent(i, iItemGroupLineRetCount)
                            sInsertStr = ""
                            sInsertValuesStr = ""
                            sSql = "INSERT INTO itemgrouplineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column written without a leading comma, so
                                ' it must stay first in the group line's column list.
                                If iitem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iitem.TxnLineID)
                                    sInsertStr &= "TxnLineID"
                                    sInsertValuesStr &= "@TxnLineID"
                                End If

                                If iitem.ItemRef_ListID <> "" Then
                                    ' The group row stores both an item reference and an item
                                    ' group reference, each an optional ListID and FullName pair.
                                    .Parameters.AddWithValue("@ItemRef_ListID", iitem.ItemRef_ListID)
                                    sInsertStr &= ",ItemRef_ListID"
                                    sInsertValuesStr &= ",@ItemRef_ListID"
                                End If

                                If iitem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", iitem.ItemRef_FullName)
                                    sInsertStr &= ",ItemRef_FullName"
                                    sInsertValuesStr &= ",@ItemRef_FullName"
                                End If

                                If iitem.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", iitem.ItemGroupRef_ListID)
                                    sInsertStr &= ",ItemGroupRef_ListID"
                                    sInsertValuesStr &= ",@ItemGroupRef_ListID"
                                End If

                                If iitem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", iitem.ItemGroupRef_FullName)
                                    sInsertStr &= ",ItemGroupRef_FullName"
                                    sInsertValuesStr &= ",@ItemGroupRef_FullName"
                                End If

                                If iitem.Desc <> "" Then
                                    ' Desc uses the bracketed column and @FooDesc here too.
                                    .Parameters.AddWithValue("@FooDesc", iitem.Desc)
                                    sInsertStr &= ",[Desc]"
                                    sInsertValuesStr &= ",@FooDesc"
                                End If

                                If iitem.Quantity <> "" Then
                                    ' Quantity on a group line is parsed with the current culture.
                                    ' A failure skips the group row and all its nested lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(iitem.Quantity))
                                    sInsertStr &= ",Quantity"
                                    sInsertValuesStr &= ",@Quantity"
                                End If

                                If iitem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", iitem.UnitOfMeasure)
                                    sInsertStr &= ",UnitOfMeasure"
                                    sInsertValuesStr &= ",@UnitOfMeasure"
                                End If

                                If iitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", iitem.OverrideUOMSetRef_ListID)
                                    sInsertStr &= ",OverrideUOMSetRef_ListID"
                                    sInsertValuesStr &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If iitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", iitem.OverrideUOMSetRef_FullName)
                                    sInsertStr &= ",OverrideUOMSetRef_FullName"
                                    sInsertValuesStr &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount is parsed like the other amounts, using the current
                                ' culture.
                                If iitem.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(iitem.TotalAmount))
                                    sInsertStr &= ",TotalAmount"
                                    sInsertValuesStr &= ",@TotalAmount"
                                End If

                                If iitem.CustomField1 <> "" Then
                                    ' Same fifteen optional text custom fields as the other line
                                    ' types.
                                    .Parameters.AddWithValue("@CustomField1", iitem.CustomField1)
                                    sInsertStr &= ",CustomField1"
                                    sInsertValuesStr &= ",@CustomField1"
                                End If

                                If iitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iitem.CustomField2)
                                    sInsertStr &= ",CustomField2"
                                    sInsertValuesStr &= ",@CustomField2"
                                End If

                                If iitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iitem.CustomField3)
                                    sInsertStr &= ",CustomField3"
                                    sInsertValuesStr &= ",@CustomField3"
                                End If

                                If iitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iitem.CustomField4)
                                    sInsertStr &= ",CustomField4"
                                    sInsertValuesStr &= ",@CustomField4"
                                End If

                                If iitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iitem.CustomField5)
                                    sInsertStr &= ",CustomField5"
                                    sInsertValuesStr &= ",@CustomField5"
                                End If

                                If iitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iitem.CustomField6)
                                    sInsertStr &= ",CustomField6"
                                    sInsertValuesStr &= ",@CustomField6"
                                End If

                                If iitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iitem.CustomField7)
                                    sInsertStr &= ",CustomField7"
                                    sInsertValuesStr &= ",@CustomField7"
                                End If

                                If iitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iitem.CustomField8)
                                    sInsertStr &= ",CustomField8"
                                    sInsertValuesStr &= ",@CustomField8"
                                End If

                                If iitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iitem.CustomField9)
                                    sInsertStr &= ",CustomField9"
                                    sInsertValuesStr &= ",@CustomField9"
                                End If

                                If iitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iitem.CustomField10)
                                    sInsertStr &= ",CustomField10"
                                    sInsertValuesStr &= ",@CustomField10"
                                End If

                                If iitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iitem.CustomField11)
                                    sInsertStr &= ",CustomField11"
                                    sInsertValuesStr &= ",@CustomField11"
                                End If

                                If iitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iitem.CustomField12)
                                    sInsertStr &= ",CustomField12"
                                    sInsertValuesStr &= ",@CustomField12"
                                End If

                                If iitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iitem.CustomField13)
                                    sInsertStr &= ",CustomField13"
                                    sInsertValuesStr &= ",@CustomField13"
                                End If

                                If iitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iitem.CustomField14)
                                    sInsertStr &= ",CustomField14"
                                    sInsertValuesStr &= ",@CustomField14"
                                End If

                                If iitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iitem.CustomField15)
                                    sInsertStr &= ",CustomField15"
                                    sInsertValuesStr &= ",@CustomField15"
                                End If

                                If iitem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is optional on group rows as well.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iitem.PARENT_IDKEY)
                                    sInsertStr &= ",PARENT_IDKEY"
                                    sInsertValuesStr &= ",@PARENT_IDKEY"
                                End If

                                If iitem.SeqNum <> -1 Then
                                    ' SeqNum uses the same -1 marker for unset.
                                    .Parameters.AddWithValue("@SeqNum", iitem.SeqNum.ToString)
                                    sInsertStr &= ",SeqNum"
                                    sInsertValuesStr &= ",@SeqNum"
                                End If

                                sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                                ' The same shared connection as every other statement in the
                                ' method.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With

                            '    Execute the insert sql
                            commandSQL.ExecuteNonQuery()
                            ' The group row is now stored; what follows deals only with this group
                            ' line's nested item lines.
                            commandSQL.Dispose()

                            ' Nested item lines of a group line go into the same itemlineret table
                            ' as ordinary item lines, but they are cleared by the group line's
                            ' TxnLineID rather than by the cheque's TxnID. This runs only after
                            ' the group row insert above has succeeded; if that insert throws, the
                            ' nested lines of this group are neither deleted nor written.
                            DeleteChildRecordFromDB("itemlineret", iitem.TxnLineID)

                            ' save child
                            For Each item2 As ItemLineRet In iitem.itemLineRetList
                                ' This nested loop shares the group line's Try block. The first
                                ' nested line that fails skips all later nested lines of the same
                                ' group. That error is logged under the group's TxnLineID and
                                ' recorded as "ItemGroupLine", not "ItemLineRet". No
                                ' ChildRecordEvent is raised here, so progress counts group lines
                                ' only, never their nested lines.
                                sInsertStr = ""
                                ' Both lists are reset for each nested line. sSql is reset too, so
                                ' the group statement text is replaced by the nested line's.
                                sInsertValuesStr = ""
                                sSql = "INSERT INTO itemlineret ( "
                                ' Each nested line gets its own command.
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    If item2.TxnLineID <> "" Then
                                        ' The nested line's TxnLineID is its own. The clear before
                                        ' this loop used the group line's TxnLineID instead.
                                        .Parameters.AddWithValue("@TxnLineID", item2.TxnLineID)
                                        sInsertStr &= "TxnLineID"
                                        sInsertValuesStr &= "@TxnLineID"
                                    End If

                                    If item2.ItemRef_ListID <> "" Then
                                        ' Nested lines carry the same item fields as top-level
                                        ' item lines, in the same column order.
                                        .Parameters.AddWithValue("@ItemRef_ListID", item2.ItemRef_ListID)
                                        sInsertStr &= ",ItemRef_ListID"
                                        sInsertValuesStr &= ",@ItemRef_ListID"
                                    End If

                                    If item2.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", item2.ItemRef_FullName)
                                        sInsertStr &= ",ItemRef_FullName"
                                        sInsertValuesStr &= ",@ItemRef_FullName"
                                    End If

                                    If item2.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", item2.SalesRepRef_ListID)
                                        sInsertStr &= ",SalesRepRef_ListID"
                                        sInsertValuesStr &= ",@SalesRepRef_ListID"
                                    End If

                                    If item2.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", item2.SalesRepRef_FullName)
                                        sInsertStr &= ",SalesRepRef_FullName"
                                        sInsertValuesStr &= ",@SalesRepRef_FullName"
                                    End If

                                    If item2.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", item2.InvSiteRef_ListID)
                                        sInsertStr &= ",InvSiteRef_ListID"
                                        sInsertValuesStr &= ",@InvSiteRef_ListID"
                                    End If

                                    If item2.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", item2.InvSiteRef_FullName)
                                        sInsertStr &= ",InvSiteRef_FullName"
                                        sInsertValuesStr &= ",@InvSiteRef_FullName"
                                    End If

                                    If item2.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", item2.InvSiteLocRef_ListID)
                                        sInsertStr &= ",InvSiteLocRef_ListID"
                                        sInsertValuesStr &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If item2.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", item2.InvSiteLocRef_FullName)
                                        sInsertStr &= ",InvSiteLocRef_FullName"
                                        sInsertValuesStr &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If item2.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", item2.SerialNumber)
                                        sInsertStr &= ",SerialNumber"
                                        sInsertValuesStr &= ",@SerialNumber"
                                    End If

                                    If item2.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", item2.LotNumber)
                                        sInsertStr &= ",LotNumber"
                                        sInsertValuesStr &= ",@LotNumber"
                                    End If

                                    If item2.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", item2.Desc)
                                        sInsertStr &= ",[Desc]"
                                        sInsertValuesStr &= ",@FooDesc"
                                    End If

                                    If item2.Quantity <> "" Then
                                        ' A Quantity parse failure here ends the nested loop for
                                        ' this group. Nested lines already inserted before it stay
                                        ' stored.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(item2.Quantity))
                                        sInsertStr &= ",Quantity"
                                        sInsertValuesStr &= ",@Quantity"
                                    End If

                                    If item2.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", item2.UnitOfMeasure)
                                        sInsertStr &= ",UnitOfMeasure"
                                        sInsertValuesStr &= ",@UnitOfMeasure"
                                    End If

                                    If item2.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", item2.OverrideUOMSetRef_ListID)
                                        sInsertStr &= ",OverrideUOMSetRef_ListID"
                                        sInsertValuesStr &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If item2.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", item2.OverrideUOMSetRef_FullName)
                                        sInsertStr &= ",OverrideUOMSetRef_FullName"
                                        sInsertValuesStr &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If item2.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(item2.Cost))
                                        sInsertStr &= ",Cost"
                                        sInsertValuesStr &= ",@Cost"
                                    End If

                                    If item2.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(item2.Amount))
                                        sInsertStr &= ",Amount"
                                        sInsertValuesStr &= ",@Amount"
                                    End If

                                    If item2.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", item2.CustomerRef_ListID)
                                        sInsertStr &= ",CustomerRef_ListID"
                                        sInsertValuesStr &= ",@CustomerRef_ListID"
                                    End If

                                    If item2.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", item2.CustomerRef_FullName)
                                        sInsertStr &= ",CustomerRef_FullName"
                                        sInsertValuesStr &= ",@CustomerRef_FullName"
                                    End If

                                    If item2.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", item2.ClassRef_ListID)
                                        sInsertStr &= ",ClassRef_ListID"
                                        sInsertValuesStr &= ",@ClassRef_ListID"
                                    End If

                                    If item2.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", item2.ClassRef_FullName)
                                        sInsertStr &= ",ClassRef_FullName"
                                        sInsertValuesStr &= ",@ClassRef_FullName"
                                    End If

                                    If item2.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item2.SalesTaxCodeRef_ListID)
                                        sInsertStr &= ",SalesTaxCodeRef_ListID"
                                        sInsertValuesStr &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If item2.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item2.SalesTaxCodeRef_FullName)
                                        sInsertStr &= ",SalesTaxCodeRef_FullName"
                                        sInsertValuesStr &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If item2.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", item2.BillableStatus)
                                        sInsertStr &= ",BillableStatus"
                                        sInsertValuesStr &= ",@BillableStatus"
                                    End If

                                    If item2.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", item2.LinkedTxnID)
                                        sInsertStr &= ",LinkedTxnID"
                                        sInsertValuesStr &= ",@LinkedTxnID"
                                    End If

                                    If item2.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", item2.LinkedTxnLineID)
                                        sInsertStr &= ",LinkedTxnLineID"
                                        sInsertValuesStr &= ",@LinkedTxnLineID"
                                    End If

                                    If item2.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", item2.CustomField1)
                                        sInsertStr &= ",CustomField1"
                                        sInsertValuesStr &= ",@CustomField1"
                                    End If

                                    If item2.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", item2.CustomField2)
                                        sInsertStr &= ",CustomField2"
                                        sInsertValuesStr &= ",@CustomField2"
                                    End If

                                    If item2.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", item2.CustomField3)
                                        sInsertStr &= ",CustomField3"
                                        sInsertValuesStr &= ",@CustomField3"
                                    End If

                                    If item2.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", item2.CustomField4)
                                        sInsertStr &= ",CustomField4"
                                        sInsertValuesStr &= ",@CustomField4"
                                    End If

                                    If item2.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", item2.CustomField5)
                                        sInsertStr &= ",CustomField5"
                                        sInsertValuesStr &= ",@CustomField5"
                                    End If

                                    If item2.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", item2.CustomField6)
                                        sInsertStr &= ",CustomField6"
                                        sInsertValuesStr &= ",@CustomField6"
                                    End If

                                    If item2.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", item2.CustomField7)
                                        sInsertStr &= ",CustomField7"
                                        sInsertValuesStr &= ",@CustomField7"
                                    End If

                                    If item2.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", item2.CustomField8)
                                        sInsertStr &= ",CustomField8"
                                        sInsertValuesStr &= ",@CustomField8"
                                    End If

                                    If item2.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", item2.CustomField9)
                                        sInsertStr &= ",CustomField9"
                                        sInsertValuesStr &= ",@CustomField9"
                                    End If

                                    If item2.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", item2.CustomField10)
                                        sInsertStr &= ",CustomField10"
                                        sInsertValuesStr &= ",@CustomField10"
                                    End If

                                    If item2.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", item2.CustomField11)
                                        sInsertStr &= ",CustomField11"
                                        sInsertValuesStr &= ",@CustomField11"
                                    End If

                                    If item2.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", item2.CustomField12)
                                        sInsertStr &= ",CustomField12"
                                        sInsertValuesStr &= ",@CustomField12"
                                    End If

                                    If item2.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", item2.CustomField13)
                                        sInsertStr &= ",CustomField13"
                                        sInsertValuesStr &= ",@CustomField13"
                                    End If

                                    If item2.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", item2.CustomField14)
                                        sInsertStr &= ",CustomField14"
                                        sInsertValuesStr &= ",@CustomField14"
                                    End If

                                    If item2.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", item2.CustomField15)
                                        sInsertStr &= ",CustomField15"
                                        sInsertValuesStr &= ",@CustomField15"
                                    End If

                                    If item2.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", item2.PARENT_IDKEY)
                                        sInsertStr &= ",PARENT_IDKEY"
                                        sInsertValuesStr &= ",@PARENT_IDKEY"
                                    End If

                                    If item2.GroupPARENT_IDKEY <> "" Then
                                        ' On nested lines the group link is written only when
                                        ' present, as for top-level item lines.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", item2.GroupPARENT_IDKEY)
                                        sInsertStr &= ",GroupPARENT_IDKEY"
                                        sInsertValuesStr &= ",@GroupPARENT_IDKEY"
                                    End If

                                    If item2.SeqNum <> -1 Then
                                        ' SeqNum uses the same -1 marker for unset.
                                        .Parameters.AddWithValue("@SeqNum", item2.SeqNum.ToString)
                                        sInsertStr &= ",SeqNum"
                                        sInsertValuesStr &= ",@SeqNum"
                                    End If

                                    ' Built the same way as the item line insert above, so the two
                                    ' column lists must stay identical for rows in the same table.
                                    sSql &= sInsertStr & " ) VALUES ( " & sInsertValuesStr & " )"

                                    ' The same shared connection as every other statement in the
                                    ' method.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSql
                                End With

                                '    Execute the insert sql
                                commandSQL.ExecuteNonQuery()
                                ' Disposed after each nested insert, and the group's Try then
                                ' continues with the next nested line.
                                commandSQL.Dispose()

                            Next
                        Catch ex As Exception
                            '   log error and continue
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & iitem.TxnLineID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' Covers failures in both the group row and any of its nested item
                            ' lines. The logged SQL is whichever statement was built last, which
                            ' may belong to a nested line.
                            NewError("ItemGroupLine", "Populating Sql server db", ex.Message, iitem.TxnLineID)
                        End Try
                    Next
                    ' Clears the child table name once every cheque's group lines have been
                    ' processed.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
            ' Zeroed after the last pass, just before the method ends.
            iItemGroupLineRetCount = 0  '   reset the field value

        End If


    End Sub
End Class
