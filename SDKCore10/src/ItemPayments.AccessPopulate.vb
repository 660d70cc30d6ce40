' Writes a list of item payment records into an Access database over the OleDb connection
' oConnAccess, then adds a summary row for each record to the items table. For each record, the
' first loop runs a COUNT on ListID to choose between an UPDATE of the existing row and an INSERT
' of a new one. It builds the SQL text and its parameters side by side, in the same order, and
' raises progress events with the running totals of added and updated rows. A second loop over the
' same list inserts ListID, name, source table name, bar code and external GUID into items. Both
' loops check the global cancel flag before each record, and an exception on one record is logged
' and passed to NewError before moving on.
Imports System.Data.OleDb

Partial Public Class ItemPayments
#Region "Constants"
#End Region

#Region "Events"
#End Region

    ''' <summary>
    ''' Makes two passes over _itemPaymentList, and the order matters: every payment row is written
    ''' before any items row. Both passes share the class-level commandAccess, creating a new
    ''' OleDbCommand for each statement. oConnAccess must already be open, because OleDbCommand
    ''' throws on ExecuteScalar or ExecuteNonQuery when its connection is closed. The method returns
    ''' nothing, and its results show only in the database, the gRowsAdded and gRowsUpdated
    ''' counters, the raised events and the log.
    ''' </summary>
    Private Sub AccessPopulate(_itemPaymentList As List(Of ItemPayment))
        Dim mySQLcmd As String = ""
        Dim mycmd As String = ""
        Dim myField As String = ""
        Dim myValue As String = ""
        ' Holds the COUNT result as Object, and it is declared outside the loop. It is reassigned
        ' only when the condition before the COUNT query holds. If that condition is false, the
        ' value is still the initial 0 or whatever an earlier record's query returned.
        Dim myCount As Object = 0
        ' Each record is handled inside its own Try, so a conversion or SQL failure on one record
        ' skips only that record. The loop then continues with the next one.
        For Each myItemPayment As ItemPayment In _itemPaymentList
            Try
                ' Cancellation is checked before each record. Return leaves the whole method, so
                ' the items pass below is skipped too. Rows already written by earlier iterations
                ' stay in the database.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Cleared first so the catch block never logs the SQL from the previous record. If
                ' the COUNT query below throws, the logged command is therefore empty, not the
                ' SELECT text.
                mycmd = ""
                '= = = = = = = = = = = = = = = = = = = = = = = = = = = =
                '   Sending ItemPayment to Access
                '= = = = = = = = = = = = = = = = = = = = = = = = = = = =
                RaiseEvent StatusEvent("Sending to database: ItemPayment")
                ' The existence check runs only when user data fields are supported, when
                ' gAppendData is empty, or when the table already has records. If none of these
                ' hold, myCount is never assigned, so it stays 0 and every record goes down the
                ' INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    mySQLcmd = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(mySQLcmd, oConnAccess)
                    ' If() turns a Nothing ListID into an empty string so the parameter always
                    ' carries a value. The table name is joined into the text because OleDb cannot
                    ' take an identifier as a parameter.
                    commandAccess.Parameters.AddWithValue("@ListID", If(myItemPayment.ListID, ""))
                    myCount = commandAccess.ExecuteScalar()
                End If
                ' Any positive count, for example 1 matching row, sends the record to UPDATE. A
                ' count of 0 sends it to INSERT.
                If myCount > 0 Then 'Update record
                    mycmd = "UPDATE " & TableNameDB & " Set "
                    ' For CommandType.Text, OleDb ignores parameter names and binds parameters by
                    ' position. Each AddWithValue below must therefore stay in the same order as
                    ' its placeholder in mycmd, including @ListID last to match the WHERE clause.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' In VB, comparing a string with "" is also true for Nothing, so null
                        ' properties take the same branch as empty ones here and throughout.
                        ' TimeCreated is the only SET item written without a leading comma; a
                        ' later Replace handles the case where it is absent.
                        If myItemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myItemPayment.TimeCreated))
                            mycmd += "TimeCreated=@TimeCreated"
                        End If
                        If myItemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myItemPayment.TimeModified))
                            mycmd += ",TimeModified=@TimeModified"
                        End If
                        If myItemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myItemPayment.EditSequence)
                            mycmd += ",EditSequence=@EditSequence"
                        End If
                        ' Scalar fields such as EditSequence, Name, BarCodeValue and IsActive are
                        ' set only when non-empty. An empty value leaves the stored column as it
                        ' was instead of blanking it.
                        If myItemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myItemPayment.Name)
                            mycmd += ",Name=@Name"
                        End If

                        If myItemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", myItemPayment.BarCodeValue)
                            mycmd += ",BarCodeValue=@BarCodeValue"
                        End If
                        ' Convert.ToBoolean accepts only "True" or "False" in any case. Any other
                        ' text, such as "1", throws FormatException, and the catch block skips the
                        ' record.
                        If myItemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myItemPayment.IsActive))
                            mycmd += ",IsActive=@IsActive"
                        End If
                        ' Reference fields always appear in the SET list. An empty value is
                        ' written as DBNull, so an update clears a reference the record no longer
                        ' has. This differs from the INSERT branch, which leaves such columns out
                        ' entirely.
                        If myItemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", myItemPayment.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        ' Because this item is always appended, the SET list always has at least
                        ' one assignment even when every optional field is empty.
                        mycmd += ",ClassRef_ListID=@ClassRef_ListID"
                        If myItemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", myItemPayment.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        mycmd += ",ClassRef_FullName=@ClassRef_FullName"
                        If myItemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", myItemPayment.ItemDesc)
                        Else
                            .Parameters.AddWithValue("@ItemDesc", System.Convert.DBNull)
                        End If
                        mycmd += ",ItemDesc=@ItemDesc"
                        If myItemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", myItemPayment.DepositToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", System.Convert.DBNull)
                        End If
                        mycmd += ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        If myItemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", myItemPayment.DepositToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", System.Convert.DBNull)
                        End If
                        mycmd += ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        If myItemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", myItemPayment.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", System.Convert.DBNull)
                        End If
                        mycmd += ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If myItemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", myItemPayment.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", System.Convert.DBNull)
                        End If
                        mycmd += ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        ' ExternalGUID follows the optional pattern: it is only written when
                        ' present, so an existing value survives an update with an empty one.
                        If myItemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", myItemPayment.ExternalGUID)
                            mycmd += ",ExternalGUID=@ExternalGUID"
                        End If
                        ' CustomField1 through CustomField15 are always written, with DBNull for
                        ' empty values. After an update these columns mirror the record exactly.
                        If myItemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", myItemPayment.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField1=@CustomField1"
                        If myItemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", myItemPayment.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField2=@CustomField2"
                        If myItemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", myItemPayment.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField3=@CustomField3"
                        If myItemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", myItemPayment.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField4=@CustomField4"
                        If myItemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", myItemPayment.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField5=@CustomField5"
                        If myItemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", myItemPayment.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField6=@CustomField6"
                        If myItemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", myItemPayment.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField7=@CustomField7"
                        If myItemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", myItemPayment.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField8=@CustomField8"
                        If myItemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", myItemPayment.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField9=@CustomField9"
                        If myItemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", myItemPayment.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField10=@CustomField10"
                        If myItemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", myItemPayment.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField11=@CustomField11"
                        If myItemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", myItemPayment.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField12=@CustomField12"
                        If myItemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", myItemPayment.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField13=@CustomField13"
                        If myItemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", myItemPayment.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField14=@CustomField14"
                        If myItemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", myItemPayment.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        mycmd += ",CustomField15=@CustomField15"
                        ' UserData is optional, so an update without it keeps whatever user data
                        ' the row already holds.
                        If myItemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myItemPayment.UserData)
                            mycmd += ",UserData=@UserData"
                        End If
                        ' When this flag is set, LSData records whether the source record looks
                        ' new or changed. Equal times give "QBAdded", a later TimeModified gives
                        ' "QBUpdated", and an earlier TimeModified writes no LSData at all.
                        If gSetLSDataQBAddedQBUpdated Then
                            ' DateTime.Parse throws on an empty or unparsable time. With the flag
                            ' on, a record missing either time fails here and is logged and
                            ' skipped, even though the earlier TimeCreated and TimeModified checks
                            ' tolerated it.
                            If DateTime.Parse(myItemPayment.TimeCreated) = DateTime.Parse(myItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                mycmd += ",LSData=@LSData"
                            ElseIf DateTime.Parse(myItemPayment.TimeCreated) < DateTime.Parse(myItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                mycmd += ",LSData=@LSData"
                            End If
                        End If

                        ' Without TimeCreated the SET list would start with a comma.
                        mycmd = mycmd.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        ' @ListID is added after every SET parameter, so its position matches the
                        ' WHERE placeholder at the end of the text.
                        If myItemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myItemPayment.ListID)
                            mycmd += " WHERE ListID=@ListID"
                        End If
                        ' The text, type and connection are assigned only after the whole
                        ' statement and parameter list are complete.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = mycmd
                    End With
                    ' Counts as updated only after ExecuteNonQuery returns without throwing. A
                    ' failed statement jumps to the catch block before the counter moves.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else 'Insert record
                    ' Field and value lists are built in parallel, so column n in myField always
                    ' pairs with placeholder n in myValue and parameter n in the collection. For
                    ' example, ListID "A1" and Name "N" give "ListID,Name,CustomField1,…" and
                    ' "@ListID,@Name,@CustomField1,…".
                    myField = "" : myValue = ""
                    mycmd = "INSERT INTO " & TableNameDB & " ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is the first column and is written without a leading comma; every
                        ' later column adds its own comma before the name.
                        If myItemPayment.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", myItemPayment.ListID)
                            myField += "ListID" : myValue += "@ListID"
                        End If
                        ' Convert.ToDateTime parses the stored text into a DateTime so Access
                        ' receives a date value rather than a string.
                        If myItemPayment.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(myItemPayment.TimeCreated))
                            myField += ",TimeCreated" : myValue += ",@TimeCreated"
                        End If
                        If myItemPayment.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(myItemPayment.TimeModified))
                            myField += ",TimeModified" : myValue += ",@TimeModified"
                        End If
                        If myItemPayment.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", myItemPayment.EditSequence)
                            myField += ",EditSequence" : myValue += ",@EditSequence"
                        End If
                        If myItemPayment.Name <> "" Then
                            .Parameters.AddWithValue("@Name", myItemPayment.Name)
                            myField += ",Name" : myValue += ",@Name"
                        End If
                        If myItemPayment.BarCodeValue <> "" Then
                            .Parameters.AddWithValue("@BarCodeValue", myItemPayment.BarCodeValue)
                            myField += ",BarCodeValue" : myValue += ",@BarCodeValue"
                        End If
                        ' As in the UPDATE branch, an IsActive value that is not "true" or "false"
                        ' throws, and the record is logged and skipped.
                        If myItemPayment.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(myItemPayment.IsActive))
                            myField += ",IsActive" : myValue += ",@IsActive"
                        End If
                        ' On insert, empty reference fields are left out of the column list, so
                        ' those columns take the table's default rather than an explicit DBNull.
                        If myItemPayment.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", myItemPayment.ClassRef_ListID)
                            myField += ",ClassRef_ListID" : myValue += ",@ClassRef_ListID"
                        End If
                        If myItemPayment.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", myItemPayment.ClassRef_FullName)
                            myField += ",ClassRef_FullName" : myValue += ",@ClassRef_FullName"
                        End If
                        If myItemPayment.ItemDesc <> "" Then
                            .Parameters.AddWithValue("@ItemDesc", myItemPayment.ItemDesc)
                            myField += ",ItemDesc" : myValue += ",@ItemDesc"
                        End If
                        If myItemPayment.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", myItemPayment.DepositToAccountRef_ListID)
                            myField += ",DepositToAccountRef_ListID" : myValue += ",@DepositToAccountRef_ListID"
                        End If
                        If myItemPayment.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", myItemPayment.DepositToAccountRef_FullName)
                            myField += ",DepositToAccountRef_FullName" : myValue += ",@DepositToAccountRef_FullName"
                        End If
                        If myItemPayment.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", myItemPayment.PaymentMethodRef_ListID)
                            myField += ",PaymentMethodRef_ListID" : myValue += ",@PaymentMethodRef_ListID"
                        End If
                        If myItemPayment.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", myItemPayment.PaymentMethodRef_FullName)
                            myField += ",PaymentMethodRef_FullName" : myValue += ",@PaymentMethodRef_FullName"
                        End If
                        If myItemPayment.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", myItemPayment.ExternalGUID)
                            myField += ",ExternalGUID" : myValue += ",@ExternalGUID"
                        End If
                        ' Custom fields are always part of the INSERT, with DBNull for empty
                        ' values. The column list therefore always contains these fifteen names.
                        If myItemPayment.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", myItemPayment.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        myField += ",CustomField1" : myValue += ",@CustomField1"
                        If myItemPayment.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", myItemPayment.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        myField += ",CustomField2" : myValue += ",@CustomField2"
                        If myItemPayment.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", myItemPayment.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        myField += ",CustomField3" : myValue += ",@CustomField3"
                        If myItemPayment.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", myItemPayment.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        myField += ",CustomField4" : myValue += ",@CustomField4"
                        If myItemPayment.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", myItemPayment.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        myField += ",CustomField5" : myValue += ",@CustomField5"
                        If myItemPayment.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", myItemPayment.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        myField += ",CustomField6" : myValue += ",@CustomField6"
                        If myItemPayment.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", myItemPayment.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        myField += ",CustomField7" : myValue += ",@CustomField7"
                        If myItemPayment.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", myItemPayment.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        myField += ",CustomField8" : myValue += ",@CustomField8"
                        If myItemPayment.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", myItemPayment.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        myField += ",CustomField9" : myValue += ",@CustomField9"
                        If myItemPayment.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", myItemPayment.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        myField += ",CustomField10" : myValue += ",@CustomField10"
                        If myItemPayment.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", myItemPayment.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        myField += ",CustomField11" : myValue += ",@CustomField11"
                        If myItemPayment.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", myItemPayment.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        myField += ",CustomField12" : myValue += ",@CustomField12"
                        If myItemPayment.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", myItemPayment.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        myField += ",CustomField13" : myValue += ",@CustomField13"
                        If myItemPayment.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", myItemPayment.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        myField += ",CustomField14" : myValue += ",@CustomField14"
                        If myItemPayment.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", myItemPayment.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        myField += ",CustomField15" : myValue += ",@CustomField15"
                        If myItemPayment.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", myItemPayment.UserData)
                            myField += ",UserData" : myValue += ",@UserData"
                        End If
                        ' Same LSData rule as the UPDATE branch, added last so its position still
                        ' matches the parameter order.
                        If gSetLSDataQBAddedQBUpdated Then
                            If DateTime.Parse(myItemPayment.TimeCreated) = DateTime.Parse(myItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                myField += ",LSData" : myValue += ",@LSData"
                            ElseIf DateTime.Parse(myItemPayment.TimeCreated) < DateTime.Parse(myItemPayment.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                myField += ",LSData" : myValue += ",@LSData"
                            End If
                        End If
                        ' Joins the two lists into one statement, for example "INSERT INTO T (
                        ' ListID,Name ) VALUES ( @ListID,@Name )" when only those two fields are
                        ' set.
                        mycmd = mycmd & myField & " ) VALUES ( " & myValue & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = mycmd
                    End With
                    ' gRowsAdded increases only after the insert succeeds, so the counters reflect
                    ' completed statements only.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
                ' Reports progress as the sum of added and updated rows against gtotalRecord.
                ' Failed records are not counted, so the reported total can stay below
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
            Catch ex As Exception
                ' The log entry carries the ListID and the SQL text built so far, which lets the
                ' failing statement be matched to its record.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & myItemPayment.ListID & ". " & mycmd & " " & ex.Message, gMyName, False)
                ' Besides logging, the failure is recorded through NewError against TableNameQB,
                ' and the loop goes on to the next record.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
        'Populating items
        For Each myItem As ItemPayment In _itemPaymentList
            ' The second pass runs only after the first has gone through the entire list. Each
            ' items row is tied to its payment by ListID.
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                ' Here the status event is raised before the cancel check, so a cancel still shows
                ' the items status message before CancelEvent fires.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' The items pass never checks for an existing row. DeleteListRecordFromDB is
                ' called for this ListID in the items table first, and the INSERT below always
                ' follows.
                DeleteListRecordFromDB("items", myItem.ListID, False)
                myField = "" : myValue = ""
                mycmd = "INSERT INTO items ( "
                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If myItem.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", myItem.ListID)
                        myField += "ListID" : myValue += "@ListID"
                    End If
                    ' The payment's Name is stored in the items table's FullName column.
                    If myItem.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", myItem.Name)
                        myField += ",FullName" : myValue += ",@FullName"
                    End If
                    ' TableName is always written, so each items row records which table its
                    ' record came from. This also keeps the column list non-empty.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    myField += ",TableName" : myValue += ",@TableName"
                    If myItem.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", myItem.BarCodeValue)
                        myField += ",BarCodeValue" : myValue += ",@BarCodeValue"
                    End If
                    If myItem.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", myItem.ExternalGUID)
                        myField += ",ExternalGUID" : myValue += ",@ExternalGUID"
                    End If
                    ' Uses the same parallel-list construction as the payment insert, so the
                    ' parameter order matches the column order.
                    mycmd = mycmd & myField & " ) VALUES ( " & myValue & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = mycmd
                End With
                ' No counter moves in this pass, so progress events reflect only the payment rows.
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                ' Failures in the items pass are logged with the ListID and statement text,
                ' reported through NewError, and the loop continues with the next item.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & myItem.ListID & ". " & mycmd & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

End Class
