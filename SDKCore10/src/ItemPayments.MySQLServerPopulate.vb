' Copies a list of ItemPayment records into MySQL over the shared connection oConnMySQL, in two
' passes. The first pass decides per record between a parameterized UPDATE and a parameterized
' INSERT on itempayment. It builds the SQL text and the parameter list together, field by field,
' so each placeholder has a matching parameter. The second pass writes one summary row per record
' into the items table, tagged with TableNameDB. Both passes poll gCancel, raise StatusEvent and
' log per-record failures to glog and NewError without stopping the loop; only the first pass
' updates the row counters and raises RecordEvent.
Imports System.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10.QBWCQueueTable

Partial Public Class ItemPayments

    ''' <summary>
    ''' Each field on an ItemPayment is a string, and an empty string means "not supplied". An empty
    ''' list does nothing. The method returns as soon as gCancel is seen, without finishing the
    ''' current pass or starting the second one.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _itemPaymentList As List(Of ItemPayment))
        Dim query As String = ""
        Dim sql As String = ""
        Dim sCols As String = ""
        Dim sValues As String = ""
        ' Declared once for the whole loop, not per record. It is only reassigned when the lookup
        ' below runs, so when the lookup is skipped it keeps the last value it was given (0 before
        ' any lookup), and that value picks UPDATE or INSERT.
        Dim exist As Object = 0

        ' Each record gets its own Try, so a bad date, a bad boolean or a database error drops
        ' only that record and the loop goes on with the next one.
        For Each oItemPayment As ItemPayment In _itemPaymentList
            Try
                ' Checked at the top of each record, so records already written stay written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Reset per record so the error log below never shows the previous record's
                ' statement; a failure in the lookup logs an empty statement.
                sql = ""

                RaiseEvent StatusEvent("Sending to database: ItemPayment")

                ' The existence lookup runs when any one of the three flags calls for it;
                ' otherwise the branch taken depends on the value exist already holds.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    query = "SELECT COUNT(*) FROM itempayment WHERE ListID = @ListID"
                    ' The command is bound to oConnMySQL, which must already be open; it is not
                    ' opened here.
                    commandMySQL = New Global.MySql.Data.MySqlClient.MySqlCommand(query, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", oItemPayment.ListID)
                    ' COUNT(*) gives the number of stored rows with this ListID, for example 0 for
                    ' a new record and 1 for one written on an earlier run.
                    exist = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                ' Any count above zero takes the UPDATE branch, whose WHERE touches every row with
                ' this ListID; zero takes the INSERT branch.
                If exist > 0 Then
                    sql = "UPDATE itempayment Set "

                    ' A new command is built with no connection or text. Connection, type and text
                    ' are set only once the SQL string is complete, because the text grows with
                    ' each field that has a value.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only SET item written without a leading comma. Every
                        ' later item prepends one, so this must stay first in the list. Without
                        ' TimeCreated the leading comma is removed before the WHERE is added.
                        If oItemPayment.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on a string it cannot parse; the Catch
                            ' then logs the record and nothing is written for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemPayment.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If oItemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemPayment.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If oItemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oItemPayment.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If oItemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oItemPayment.Name)
                            sql &= ",Name=@Name"
                        End If
                        If oItemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", oItemPayment.BarCodeValue)
                            sql &= ",BarCodeValue=@BarCodeValue"
                        End If
                        ' Convert.ToBoolean accepts True or False in any letter case; any other
                        ' text throws and the record is skipped by the Catch.
                        If oItemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oItemPayment.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        ' The reference and description fields are always written, with a NULL
                        ' parameter when empty. An UPDATE therefore clears a stored reference the
                        ' incoming record no longer has, while Name, BarCodeValue and the fields
                        ' above are left unchanged when empty.
                        If oItemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oItemPayment.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sql &= ",ClassRef_ListID=@ClassRef_ListID"
                        If oItemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItemPayment.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sql &= ",ClassRef_FullName=@ClassRef_FullName"
                        If oItemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", oItemPayment.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", Convert.DBNull)
                        End If
                        sql &= ",ItemDesc=@ItemDesc"
                        If oItemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oItemPayment.DepositToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", Convert.DBNull)
                        End If
                        sql &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        If oItemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oItemPayment.DepositToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", Convert.DBNull)
                        End If
                        sql &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        If oItemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oItemPayment.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sql &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If oItemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oItemPayment.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sql &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        ' ExternalGUID is left out when empty, so a stored GUID survives an update
                        ' that carries none.
                        If oItemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oItemPayment.ExternalGUID)
                            sql &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' All fifteen custom fields are always set, to NULL when empty, in both
                        ' the UPDATE and the INSERT.
                        If oItemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oItemPayment.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sql &= ",CustomField1=@CustomField1"
                        If oItemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemPayment.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sql &= ",CustomField2=@CustomField2"
                        If oItemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemPayment.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sql &= ",CustomField3=@CustomField3"
                        If oItemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemPayment.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sql &= ",CustomField4=@CustomField4"
                        If oItemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemPayment.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sql &= ",CustomField5=@CustomField5"
                        If oItemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemPayment.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sql &= ",CustomField6=@CustomField6"
                        If oItemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemPayment.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sql &= ",CustomField7=@CustomField7"
                        If oItemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemPayment.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sql &= ",CustomField8=@CustomField8"
                        If oItemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemPayment.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sql &= ",CustomField9=@CustomField9"
                        If oItemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemPayment.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sql &= ",CustomField10=@CustomField10"
                        If oItemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemPayment.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sql &= ",CustomField11=@CustomField11"
                        If oItemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemPayment.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sql &= ",CustomField12=@CustomField12"
                        If oItemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemPayment.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sql &= ",CustomField13=@CustomField13"
                        If oItemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemPayment.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sql &= ",CustomField14=@CustomField14"
                        If oItemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemPayment.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sql &= ",CustomField15=@CustomField15"
                        ' UserData is only written when non-empty, so a stored value survives an
                        ' update without one.
                        If oItemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItemPayment.UserData)
                            sql &= ",UserData=@UserData"
                        End If
                        ' With the flag on, LSData tags the record by its timestamps. Equal create
                        ' and modify times, such as both at 10:00, give QBAdded; a modify time
                        ' later than the create time, such as 10:00 then 11:30, gives QBUpdated.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Parse(oItemPayment.TimeCreated) = DateTime.Parse(oItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sql &= ",LSData=@LSData"
                            ElseIf DateTime.Parse(oItemPayment.TimeCreated) < DateTime.Parse(oItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sql &= ",LSData=@LSData"
                            End If
                        End If
                        ' For example, with TimeCreated empty and TimeModified set, the text
                        ' starts "UPDATE itempayment Set ,TimeModified=@TimeModified" and this
                        ' Replace turns it into "UPDATE itempayment Set
                        ' TimeModified=@TimeModified".
                        sql = sql.Replace("UPDATE itempayment Set ,", "UPDATE itempayment Set ")
                        ' @ListID is added after all the SET parameters; MySqlClient matches
                        ' parameters by name, so the order of the Add calls does not have to
                        ' follow the order of the placeholders.
                        If oItemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oItemPayment.ListID)
                            sql &= " WHERE ListID=@ListID"
                        End If
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' gRowsUpdated is counted only after the statement runs without throwing. It
                    ' counts records, not affected rows.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' The column and value lists are built in step: each column appended to sCols
                    ' has its placeholder appended to sValues at the same position, so the two
                    ' lists line up.
                    sCols = ""
                    sValues = ""
                    sql = "INSERT INTO itempayment ( "

                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' ListID is the only column written without a leading comma, so it must
                        ' stay first; every later column prepends one.
                        If oItemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oItemPayment.ListID)
                            sCols &= "ListID"
                            sValues &= "@ListID"
                        End If
                        If oItemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemPayment.TimeCreated))
                            sCols &= ",TimeCreated"
                            sValues &= ",@TimeCreated"
                        End If
                        If oItemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemPayment.TimeModified))
                            sCols &= ",TimeModified"
                            sValues &= ",@TimeModified"
                        End If
                        If oItemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oItemPayment.EditSequence)
                            sCols &= ",EditSequence"
                            sValues &= ",@EditSequence"
                        End If
                        If oItemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oItemPayment.Name)
                            sCols &= ",Name"
                            sValues &= ",@Name"
                        End If
                        If oItemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", oItemPayment.BarCodeValue)
                            sCols &= ",BarCodeValue"
                            sValues &= ",@BarCodeValue"
                        End If
                        If oItemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oItemPayment.IsActive))
                            sCols &= ",IsActive"
                            sValues &= ",@IsActive"
                        End If
                        ' Unlike in the UPDATE branch, the reference fields are left out of the
                        ' INSERT when empty, so those columns get the table's default.
                        If oItemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oItemPayment.ClassRef_ListID)
                            sCols &= ",ClassRef_ListID"
                            sValues &= ",@ClassRef_ListID"
                        End If
                        If oItemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItemPayment.ClassRef_FullName)
                            sCols &= ",ClassRef_FullName"
                            sValues &= ",@ClassRef_FullName"
                        End If
                        If oItemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", oItemPayment.ItemDesc)
                            sCols &= ",ItemDesc"
                            sValues &= ",@ItemDesc"
                        End If
                        If oItemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oItemPayment.DepositToAccountRef_ListID)
                            sCols &= ",DepositToAccountRef_ListID"
                            sValues &= ",@DepositToAccountRef_ListID"
                        End If
                        If oItemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oItemPayment.DepositToAccountRef_FullName)
                            sCols &= ",DepositToAccountRef_FullName"
                            sValues &= ",@DepositToAccountRef_FullName"
                        End If
                        If oItemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oItemPayment.PaymentMethodRef_ListID)
                            sCols &= ",PaymentMethodRef_ListID"
                            sValues &= ",@PaymentMethodRef_ListID"
                        End If
                        If oItemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oItemPayment.PaymentMethodRef_FullName)
                            sCols &= ",PaymentMethodRef_FullName"
                            sValues &= ",@PaymentMethodRef_FullName"
                        End If
                        If oItemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oItemPayment.ExternalGUID)
                            sCols &= ",ExternalGUID"
                            sValues &= ",@ExternalGUID"
                        End If
                        ' The custom fields are always listed, with a NULL parameter when empty,
                        ' so the column list always has all fifteen of them.
                        If oItemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oItemPayment.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sCols &= ",CustomField1"
                        sValues &= ",@CustomField1"
                        If oItemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemPayment.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sCols &= ",CustomField2"
                        sValues &= ",@CustomField2"
                        If oItemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemPayment.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sCols &= ",CustomField3"
                        sValues &= ",@CustomField3"
                        If oItemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemPayment.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sCols &= ",CustomField4"
                        sValues &= ",@CustomField4"
                        If oItemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemPayment.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sCols &= ",CustomField5"
                        sValues &= ",@CustomField5"
                        If oItemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemPayment.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sCols &= ",CustomField6"
                        sValues &= ",@CustomField6"
                        If oItemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemPayment.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sCols &= ",CustomField7"
                        sValues &= ",@CustomField7"
                        If oItemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemPayment.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sCols &= ",CustomField8"
                        sValues &= ",@CustomField8"
                        If oItemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemPayment.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sCols &= ",CustomField9"
                        sValues &= ",@CustomField9"
                        If oItemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemPayment.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sCols &= ",CustomField10"
                        sValues &= ",@CustomField10"
                        If oItemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemPayment.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sCols &= ",CustomField11"
                        sValues &= ",@CustomField11"
                        If oItemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemPayment.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sCols &= ",CustomField12"
                        sValues &= ",@CustomField12"
                        If oItemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemPayment.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sCols &= ",CustomField13"
                        sValues &= ",@CustomField13"
                        If oItemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemPayment.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sCols &= ",CustomField14"
                        sValues &= ",@CustomField14"
                        If oItemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemPayment.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sCols &= ",CustomField15"
                        sValues &= ",@CustomField15"
                        If oItemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItemPayment.UserData)
                            sCols &= ",UserData"
                            sValues &= ",@UserData"
                        End If
                        ' Same QBAdded/QBUpdated rule as in the UPDATE branch, with the same
                        ' no-tag case for an earlier modify time and the same throw on an empty or
                        ' unparsable time.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Parse(oItemPayment.TimeCreated) = DateTime.Parse(oItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sCols &= ",LSData"
                                sValues &= ",@LSData"
                            ElseIf DateTime.Parse(oItemPayment.TimeCreated) < DateTime.Parse(oItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sCols &= ",LSData"
                                sValues &= ",@LSData"
                            End If
                        End If

                        ' For a record with only ListID and Name set, this gives "INSERT INTO
                        ' itempayment ( ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' @ListID,@Name,@CustomField1,...,@CustomField15 )".
                        sql &= sCols & " ) VALUES ( " & sValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' gRowsAdded is counted only after the INSERT runs without throwing.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

                ' Progress is reported as records written so far against gtotalRecord. The
                ' counters are not reset in this method, so the first argument also includes any
                ' counts they held when it was called.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' Disposes whichever command was last assigned, whether from the lookup or from
                ' the write, when the failure left it undisposed.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log entry carries the ListID and the SQL text built so far, which is empty
                ' when the failure came from the lookup.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & oItemPayment.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        ' The second pass runs over the whole list again, including records that failed in the
        ' first pass, and writes one summary row per record into items.
        For Each oItemPayment As ItemPayment In _itemPaymentList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")

                ' Here the status event is raised before the cancel check, the reverse of the
                ' order in the first pass.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Called with the items table name and this record's ListID before each INSERT
                ' into items; the INSERT itself does not check for an existing row.
                DeleteListRecordFromDB("items", oItemPayment.ListID, False)

                sCols = ""
                sValues = ""
                sql = "INSERT INTO items ( "

                commandMySQL = New MySqlCommand()
                With commandMySQL
                    .Parameters.Clear()
                    ' As in the first pass, ListID is written without a leading comma and must
                    ' stay first in the column list.
                    If oItemPayment.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", oItemPayment.ListID)
                        sCols &= "ListID"
                        sValues &= "@ListID"
                    End If
                    ' The payment's Name is stored in the FullName column of items.
                    If oItemPayment.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", oItemPayment.Name)
                        sCols &= ",FullName"
                        sValues &= ",@FullName"
                    End If
                    ' TableName is always written with TableNameDB, even when every other field is
                    ' empty, so each items row is tagged with that value.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    sCols &= ",TableName"
                    sValues &= ",@TableName"
                    If oItemPayment.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", oItemPayment.BarCodeValue)
                        sCols &= ",BarCodeValue"
                        sValues &= ",@BarCodeValue"
                    End If
                    If oItemPayment.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", oItemPayment.ExternalGUID)
                        sCols &= ",ExternalGUID"
                        sValues &= ",@ExternalGUID"
                    End If

                    ' For a record with only ListID and Name set, this gives "INSERT INTO items (
                    ' ListID,FullName,TableName ) VALUES ( @ListID,@FullName,@TableName )".
                    sql &= sCols & " ) VALUES ( " & sValues & " )"

                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = sql
                End With
                ' No counter or progress event is changed in this pass; only the first pass feeds
                ' gRowsAdded, gRowsUpdated and RecordEvent.
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Catch ex As Exception
                ' Same log entry and error report as the first pass. The loop then goes on to the
                ' next record, and the items state for this ListID is whatever the delete call
                ' left.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & oItemPayment.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

End Class
