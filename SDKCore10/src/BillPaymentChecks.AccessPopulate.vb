' Writes a list of bill payment check records into an Access database over OLE DB, along with the
' applied-to transaction rows that each record carries. Each parent row is inserted or updated by
' its TxnID. AccessPopulate makes two passes over the same list. The first pass builds one
' parameterized UPDATE or INSERT per record. The second pass, when sub-table population is on,
' deletes a parent's stored appliedtotxnret rows and inserts its current ones. Both passes share
' the class field commandAccess and the connection oConnAccess, report progress through the
' class's status, record and child events, and stop early when gCancel is set.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports SDKCore10.Module_SDKCore
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BillPaymentChecks
#Region "Populate Methods"
    ''' <summary>
    ''' Populate the Access database 
    ''' </summary>
    Private Sub AccessPopulate(_billPaymentCheckList As List(Of BillPaymentCheck))
        ' strSQL holds only the existence query; the statements that change data are built in
        ' strSQLUpdate.
        Dim strSQL As String = ""

        ' strSQLInsert collects the column list and strSQLInsertValues the matching placeholder
        ' list. Both are reset before every INSERT, parent or child.
        Dim strSQLInsert As String = ""
        Dim strSQLInsertValues As String = ""
        ' strSQLUpdate holds the full text of whichever statement is being built, UPDATE or
        ' INSERT, so the Catch blocks can log it.
        Dim strSQLUpdate As String = ""
        ' recCount is declared outside the loop and is assigned only by the count query. When that
        ' query is skipped, a record is judged by the value left by the previous record, or by the
        ' starting 0 for the first record.
        Dim recCount As Object = 0
        ' recChildCount sums the child list sizes of parents whose row was written without an
        ' exception. It then serves as the total in every childRecordEvent of the second pass.
        Dim recChildCount As Long = 0

        'primary table 
        For Each _BillPaymentCheck In _billPaymentCheckList

            ' Each record has its own Try, so a conversion or database error on one record is
            ' logged and the loop moves on to the next record.
            Try
                ' Raised once per record, before the cancel check and before any SQL runs.
                RaiseEvent statusEvent("Sending to database: BillPaymentCheck")

                ' Checked once per record before any SQL runs. Exit Sub leaves the remaining
                ' records unwritten and skips the child pass entirely.
                If gCancel = True Then
                    RaiseEvent cancelEvent()
                    Exit Sub
                End If

                'Generic code : call to update or insert
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Counts the rows that already carry this TxnID. It runs only when one of the
                    ' three global settings in the condition above holds.
                    strSQL = "SELECT COUNT(*) FROM billpaymentcheck WHERE TxnID = @TxnID"
                    ' oConnAccess must already be open here, otherwise ExecuteScalar throws and
                    ' the record goes to the Catch without being written.
                    commandAccess = New OleDbCommand(strSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", _BillPaymentCheck.TxnID)
                    ' ExecuteScalar returns the count as an Object, and recCount keeps it that way
                    ' for the late-bound comparison below. For example, a count of 1 leads to an
                    ' UPDATE and 0 to an INSERT.
                    recCount = commandAccess.ExecuteScalar()
                End If


                If recCount > 0 Then
                    'This is an update
                    strSQLUpdate = "UPDATE billpaymentcheck Set "
                    ' A fresh command is created for each statement and replaces the count query's
                    ' command in the shared commandAccess field.
                    commandAccess = New OleDbCommand()
                    With commandAccess

                        .Parameters.Clear()
                        ' This is the first SET fragment and has no leading comma; every later
                        ' fragment begins with one, and a leading comma left by an empty
                        ' TimeCreated is removed before the WHERE is added. Date and numeric fields are left out of the
                        ' SET when empty, so the stored value is kept rather than cleared.
                        If _BillPaymentCheck.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A value it
                            ' cannot read throws, so nothing is written for this record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_BillPaymentCheck.TimeCreated))
                            strSQLUpdate = strSQLUpdate & "TimeCreated=@TimeCreated"
                        End If
                        If _BillPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_BillPaymentCheck.TimeModified))
                            strSQLUpdate = strSQLUpdate & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text, unchanged from the source.
                        If _BillPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _BillPaymentCheck.EditSequence)
                            strSQLUpdate = strSQLUpdate & ",EditSequence=@EditSequence"
                        End If
                        If _BillPaymentCheck.TxnNumber <> "" Then
                            ' Integer.Parse throws on text such as "12a" or on a number outside
                            ' the Int32 range, which sends the record to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_BillPaymentCheck.TxnNumber))
                            strSQLUpdate = strSQLUpdate & ",TxnNumber=@TxnNumber"
                        End If
                        ' Unlike dates and numbers, the text reference fields always appear in the
                        ' SET. An empty value is bound as DBNull, so a blank in the source clears
                        ' the stored text; for example, an empty PayeeEntityRef_ListID sets that
                        ' column to NULL.
                        If _BillPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _BillPaymentCheck.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' The fragment is appended outside the If, so the placeholder is present
                        ' whichever value was bound. This keeps the parameter count equal to the
                        ' placeholder count.
                        strSQLUpdate = strSQLUpdate & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If _BillPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _BillPaymentCheck.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        If _BillPaymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _BillPaymentCheck.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",APAccountRef_ListID=@APAccountRef_ListID"
                        If _BillPaymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _BillPaymentCheck.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",APAccountRef_FullName=@APAccountRef_FullName"
                        ' An empty TxnDate leaves the stored date unchanged rather than clearing
                        ' it.
                        If _BillPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_BillPaymentCheck.TxnDate))
                            strSQLUpdate = strSQLUpdate & ",TxnDate=@TxnDate"
                        End If
                        If _BillPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", _BillPaymentCheck.BankAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        If _BillPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", _BillPaymentCheck.BankAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BankAccountRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        If _BillPaymentCheck.Amount <> "" Then
                            ' Convert.ToDecimal uses the current culture's separators. Under a
                            ' culture with a period separator, "125.50" binds as 125.50.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_BillPaymentCheck.Amount))
                            strSQLUpdate = strSQLUpdate & ",Amount=@Amount"
                        End If
                        If _BillPaymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _BillPaymentCheck.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If _BillPaymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _BillPaymentCheck.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExchangeRate and AmountInHomeCurrency follow the same rule as Amount:
                        ' they are converted to Decimal when present and left out of the SET when
                        ' empty.
                        If _BillPaymentCheck.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_BillPaymentCheck.ExchangeRate))
                            strSQLUpdate = strSQLUpdate & ",ExchangeRate=@ExchangeRate"
                        End If
                        If _BillPaymentCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_BillPaymentCheck.AmountInHomeCurrency))
                            strSQLUpdate = strSQLUpdate & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber is a text field, so it is always set, and an empty value
                        ' clears it to NULL.
                        If _BillPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _BillPaymentCheck.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",RefNumber=@RefNumber"

                        If _BillPaymentCheck.Memo <> "" Then
                            ' OLE DB binds parameters by position, not by name. This parameter's
                            ' name therefore only has to sit in the same place in the SET as its
                            ' placeholder.
                            .Parameters.AddWithValue("@FooMemo", _BillPaymentCheck.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The column name is bracketed so Access reads it as an identifier.
                        strSQLUpdate = strSQLUpdate & ",[Memo]=@FooMemo"

                        If _BillPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", _BillPaymentCheck.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Addr1=@Address_Addr1"
                        If _BillPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", _BillPaymentCheck.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Addr2=@Address_Addr2"
                        If _BillPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", _BillPaymentCheck.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Addr3=@Address_Addr3"
                        If _BillPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", _BillPaymentCheck.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Addr4=@Address_Addr4"
                        If _BillPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", _BillPaymentCheck.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Addr5=@Address_Addr5"
                        If _BillPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", _BillPaymentCheck.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_City=@Address_City"
                        If _BillPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", _BillPaymentCheck.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_State=@Address_State"
                        If _BillPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", _BillPaymentCheck.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_PostalCode=@Address_PostalCode"
                        If _BillPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", _BillPaymentCheck.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Country=@Address_Country"
                        If _BillPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", _BillPaymentCheck.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",Address_Note=@Address_Note"
                        If _BillPaymentCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter
                            ' case. Text such as "1" or "Y" throws and sends the record to the
                            ' Catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_BillPaymentCheck.IsToBePrinted))
                            strSQLUpdate = strSQLUpdate & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' ExternalGUID and UserData are text, but unlike the other text fields
                        ' they are left out of the SET when empty, so a stored value survives an
                        ' empty source.
                        If _BillPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _BillPaymentCheck.ExternalGUID)
                            strSQLUpdate = strSQLUpdate & ",ExternalGUID=@ExternalGUID"
                        End If
                        If _BillPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _BillPaymentCheck.UserData)
                            strSQLUpdate = strSQLUpdate & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty and TimeModified set, the text starts
                        ' "UPDATE billpaymentcheck Set ,TimeModified=", and this call turns it
                        ' into "Set TimeModified=". The match is case-sensitive and depends on the
                        ' exact "Set " prefix built above.
                        strSQLUpdate = strSQLUpdate.Replace("Set ,", "Set ")
                        ' @TxnID is added after every SET parameter because OLE DB binds by
                        ' position and the WHERE placeholder comes last in the text. The WHERE
                        ' clause is attached only when TxnID is non-empty.
                        If _BillPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _BillPaymentCheck.TxnID)
                            strSQLUpdate = strSQLUpdate & " WHERE TxnID=@TxnID"
                        End If

                        ' The command runs on the same shared connection that the count query
                        ' used.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLUpdate
                    End With


                    ' The counter goes up once per executed UPDATE, whatever number of rows the
                    ' statement actually changed.
                    commandAccess.ExecuteNonQuery()
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'This is an insert
                    strSQLInsert = ""
                    strSQLInsertValues = ""

                    ' The INSERT text reuses strSQLUpdate, so the Catch logs it the same way as an
                    ' UPDATE.
                    strSQLUpdate = "INSERT INTO billpaymentcheck ( "

                    commandAccess = New OleDbCommand()
                    With commandAccess

                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, so every other
                        ' column in both lists follows it.
                        If _BillPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _BillPaymentCheck.TxnID)

                            strSQLInsert = strSQLInsert & "TxnID"
                            strSQLInsertValues = strSQLInsertValues & "@TxnID"
                        End If

                        ' Empty fields are left out of both the column list and the values list,
                        ' so an INSERT never binds DBNull, and columns that are not named get
                        ' whatever the table supplies.
                        If _BillPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_BillPaymentCheck.TimeCreated))

                            strSQLInsert = strSQLInsert & ",TimeCreated"
                            strSQLInsertValues = strSQLInsertValues & ",@TimeCreated"
                        End If
                        If _BillPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_BillPaymentCheck.TimeModified))

                            strSQLInsert = strSQLInsert & ",TimeModified"
                            strSQLInsertValues = strSQLInsertValues & ",@TimeModified"
                        End If
                        If _BillPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _BillPaymentCheck.EditSequence)

                            strSQLInsert = strSQLInsert & ",EditSequence"
                            strSQLInsertValues = strSQLInsertValues & ",@EditSequence"
                        End If
                        If _BillPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_BillPaymentCheck.TxnNumber))

                            strSQLInsert = strSQLInsert & ",TxnNumber"
                            strSQLInsertValues = strSQLInsertValues & ",@TxnNumber"
                        End If
                        ' Here an empty reference field is omitted rather than bound as DBNull,
                        ' unlike in the UPDATE branch.
                        If _BillPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _BillPaymentCheck.PayeeEntityRef_ListID)

                            strSQLInsert = strSQLInsert & ",PayeeEntityRef_ListID"
                            strSQLInsertValues = strSQLInsertValues & ",@PayeeEntityRef_ListID"
                        End If
                        If _BillPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _BillPaymentCheck.PayeeEntityRef_FullName)

                            strSQLInsert = strSQLInsert & ",PayeeEntityRef_FullName"
                            strSQLInsertValues = strSQLInsertValues & ",@PayeeEntityRef_FullName"
                        End If
                        If _BillPaymentCheck.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _BillPaymentCheck.APAccountRef_ListID)

                            strSQLInsert = strSQLInsert & ",APAccountRef_ListID"
                            strSQLInsertValues = strSQLInsertValues & ",@APAccountRef_ListID"
                        End If

                        If _BillPaymentCheck.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _BillPaymentCheck.APAccountRef_FullName)

                            strSQLInsert = strSQLInsert & ",APAccountRef_FullName"
                            strSQLInsertValues = strSQLInsertValues & ",@APAccountRef_FullName"
                        End If
                        If _BillPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_BillPaymentCheck.TxnDate))

                            strSQLInsert = strSQLInsert & ",TxnDate"
                            strSQLInsertValues = strSQLInsertValues & ",@TxnDate"
                        End If
                        If _BillPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", _BillPaymentCheck.BankAccountRef_ListID)

                            strSQLInsert = strSQLInsert & ",BankAccountRef_ListID"
                            strSQLInsertValues = strSQLInsertValues & ",@BankAccountRef_ListID"
                        End If
                        If _BillPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", _BillPaymentCheck.BankAccountRef_FullName)

                            strSQLInsert = strSQLInsert & ",BankAccountRef_FullName"
                            strSQLInsertValues = strSQLInsertValues & ",@BankAccountRef_FullName"
                        End If
                        If _BillPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_BillPaymentCheck.Amount))

                            strSQLInsert = strSQLInsert & ",Amount"
                            strSQLInsertValues = strSQLInsertValues & ",@Amount"
                        End If
                        If _BillPaymentCheck.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _BillPaymentCheck.CurrencyRef_ListID)

                            strSQLInsert = strSQLInsert & ",CurrencyRef_ListID"
                            strSQLInsertValues = strSQLInsertValues & ",@CurrencyRef_ListID"
                        End If
                        If _BillPaymentCheck.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _BillPaymentCheck.CurrencyRef_FullName)

                            strSQLInsert = strSQLInsert & ",CurrencyRef_FullName"
                            strSQLInsertValues = strSQLInsertValues & ",@CurrencyRef_FullName"
                        End If
                        If _BillPaymentCheck.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_BillPaymentCheck.ExchangeRate))

                            strSQLInsert = strSQLInsert & ",ExchangeRate"
                            strSQLInsertValues = strSQLInsertValues & ",@ExchangeRate"
                        End If
                        If _BillPaymentCheck.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_BillPaymentCheck.AmountInHomeCurrency))

                            strSQLInsert = strSQLInsert & ",AmountInHomeCurrency"
                            strSQLInsertValues = strSQLInsertValues & ",@AmountInHomeCurrency"
                        End If
                        If _BillPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _BillPaymentCheck.RefNumber)

                            strSQLInsert = strSQLInsert & ",RefNumber"
                            strSQLInsertValues = strSQLInsertValues & ",@RefNumber"
                        End If
                        If _BillPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _BillPaymentCheck.Memo)

                            ' The bracketed column name pairs with the same parameter name used in
                            ' the UPDATE branch; only its position in the values list matters for
                            ' binding.
                            strSQLInsert = strSQLInsert & ",[Memo]"
                            strSQLInsertValues = strSQLInsertValues & ",@FooMemo"
                        End If
                        If _BillPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", _BillPaymentCheck.Address_Addr1)

                            strSQLInsert = strSQLInsert & ",Address_Addr1"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Addr1"
                        End If
                        If _BillPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", _BillPaymentCheck.Address_Addr2)

                            strSQLInsert = strSQLInsert & ",Address_Addr2"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Addr2"
                        End If
                        If _BillPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", _BillPaymentCheck.Address_Addr3)

                            strSQLInsert = strSQLInsert & ",Address_Addr3"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Addr3"
                        End If
                        If _BillPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", _BillPaymentCheck.Address_Addr4)

                            strSQLInsert = strSQLInsert & ",Address_Addr4"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Addr4"
                        End If
                        If _BillPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", _BillPaymentCheck.Address_Addr5)

                            strSQLInsert = strSQLInsert & ",Address_Addr5"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Addr5"
                        End If

                        If _BillPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", _BillPaymentCheck.Address_City)

                            strSQLInsert = strSQLInsert & ",Address_City"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_City"
                        End If
                        If _BillPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", _BillPaymentCheck.Address_State)

                            strSQLInsert = strSQLInsert & ",Address_State"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_State"
                        End If
                        If _BillPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", _BillPaymentCheck.Address_PostalCode)

                            strSQLInsert = strSQLInsert & ",Address_PostalCode"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_PostalCode"
                        End If
                        If _BillPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", _BillPaymentCheck.Address_Country)

                            strSQLInsert = strSQLInsert & ",Address_Country"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Country"
                        End If
                        If _BillPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", _BillPaymentCheck.Address_Note)

                            strSQLInsert = strSQLInsert & ",Address_Note"
                            strSQLInsertValues = strSQLInsertValues & ",@Address_Note"
                        End If
                        If _BillPaymentCheck.IsToBePrinted <> "" Then
                            ' The same True/False parsing applies here as in the UPDATE branch, so
                            ' an unreadable flag prevents the insert.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_BillPaymentCheck.IsToBePrinted))

                            strSQLInsert = strSQLInsert & ",IsToBePrinted"
                            strSQLInsertValues = strSQLInsertValues & ",@IsToBePrinted"
                        End If
                        If _BillPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _BillPaymentCheck.ExternalGUID)

                            strSQLInsert = strSQLInsert & ",ExternalGUID"
                            strSQLInsertValues = strSQLInsertValues & ",@ExternalGUID"
                        End If

                        If _BillPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _BillPaymentCheck.UserData)
                            strSQLInsert = strSQLInsert & ",UserData"
                            strSQLInsertValues = strSQLInsertValues & ",@UserData"
                        End If

                        ' Example: a record with only TxnID, Amount and RefNumber set gives
                        ' "INSERT INTO billpaymentcheck ( TxnID,Amount,RefNumber ) VALUES (
                        ' @TxnID,@Amount,@RefNumber )". The parameters were added in that same
                        ' order, so positional binding lines up.
                        strSQLUpdate = strSQLUpdate & strSQLInsert & " ) VALUES ( " & strSQLInsertValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLUpdate
                    End With

                    commandAccess.ExecuteNonQuery()
                    ' The counter goes up only after ExecuteNonQuery returns, so a failed insert
                    ' is not counted.
                    GlobalVariable.gRowsAdded += 1

                End If

                ' Reports rows added plus rows updated against gtotalRecord; for example, 3
                ' inserts and 2 updates send 5. These global counters are not reset in this
                ' method.
                RaiseEvent recordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' This runs only after a successful write, so children of a failed parent are left
                ' out of the total, although the child pass below still processes them.
                recChildCount += _BillPaymentCheck.appliedToTxnRetList.Count

            Catch ex As Exception
                ' strSQLUpdate holds the most recently built text. If the count query or an early
                ' conversion failed, it may be a partly built statement or the previous record's
                ' statement.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _BillPaymentCheck.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                ' Besides the log entry, the failure is recorded through NewError under
                ' TableNameQB with this record's TxnID.
                NewError(TableNameQB, "Populating Access", ex.Message, _BillPaymentCheck.TxnID)
            End Try

        Next

        'child table 
        For Each _billPaymentCheck In _billPaymentCheckList
            ' The child pass walks the whole list again, including parents whose own row failed,
            ' and runs only when gSupportSubTablesPopulate is set.
            If gSupportSubTablesPopulate Then
                ' Parents with an empty child list are skipped entirely, so their stored child
                ' rows are not deleted.
                If _billPaymentCheck.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is checked once per parent that has children. Children already
                    ' written for earlier parents stay in the table.
                    If gCancel = True Then
                        RaiseEvent cancelEvent()
                        Exit Sub
                    End If

                    ' Stored child rows for this parent's TxnID are deleted before the current
                    ' ones are inserted, so repeated runs do not stack up duplicates. The call
                    ' sits outside any Try, so an exception from it leaves AccessPopulate.
                    DeleteChildRecordFromDB("appliedtotxnret", _billPaymentCheck.TxnID)

                    ' The child table name is announced before its rows and is cleared with an
                    ' empty name once this parent's children are done.
                    RaiseEvent childTableEvent("AppliedToTxnRet")
                    RaiseEvent statusEvent("Sending to database: AppliedToTxnRet")

                    ' countParent restarts for every parent, while recChildCount is the total over
                    ' all parents. With child lists of sizes 2 and 3, the events read 1/5, 2/5,
                    ' then 1/5, 2/5, 3/5.
                    Dim countParent As Long = 0
                    For Each _appliedToTxnRet In _billPaymentCheck.appliedToTxnRetList
                        ' Each child row has its own Try, so one bad child is logged and its
                        ' siblings are still inserted.
                        Try
                            countParent += 1
                            RaiseEvent childRecordEvent(countParent, recChildCount)

                            ' Child rows are only ever inserted, never updated, because the delete
                            ' above has already removed any earlier copies.
                            strSQLInsert = ""
                            strSQLInsertValues = ""
                            strSQLUpdate = "INSERT INTO appliedtotxnret ( "

                            commandAccess = New OleDbCommand()
                            With commandAccess

                                .Parameters.Clear()

                                ' As in the parent INSERT, TxnID is the only column without a
                                ' leading comma, and every later column follows it.
                                If _appliedToTxnRet.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _appliedToTxnRet.TxnID)

                                    strSQLInsert = strSQLInsert & "TxnID"
                                    strSQLInsertValues = strSQLInsertValues & "@TxnID"
                                End If

                                If _appliedToTxnRet.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _appliedToTxnRet.TxnType)

                                    strSQLInsert = strSQLInsert & ",TxnType"
                                    strSQLInsertValues = strSQLInsertValues & ",@TxnType"
                                End If

                                If _appliedToTxnRet.TxnDate <> "" Then
                                    ' A child TxnDate that Convert.ToDateTime cannot parse skips
                                    ' only this child row.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_appliedToTxnRet.TxnDate))

                                    strSQLInsert = strSQLInsert & ",TxnDate"
                                    strSQLInsertValues = strSQLInsertValues & ",@TxnDate"
                                End If

                                If _appliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _appliedToTxnRet.RefNumber)

                                    strSQLInsert = strSQLInsert & ",RefNumber"
                                    strSQLInsertValues = strSQLInsertValues & ",@RefNumber"
                                End If

                                If _appliedToTxnRet.BalanceRemaining <> "" Then
                                    ' Every amount field of the child is converted with
                                    ' Convert.ToDecimal under the current culture and left out of
                                    ' the insert when empty.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(_appliedToTxnRet.BalanceRemaining))

                                    strSQLInsert = strSQLInsert & ",BalanceRemaining"
                                    strSQLInsertValues = strSQLInsertValues & ",@BalanceRemaining"
                                End If

                                If _appliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(_appliedToTxnRet.CreditRemaining))

                                    strSQLInsert = strSQLInsert & ",CreditRemaining"
                                    strSQLInsertValues = strSQLInsertValues & ",@CreditRemaining"
                                End If

                                If _appliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(_appliedToTxnRet.CreditRemainingInHomeCurrency))

                                    strSQLInsert = strSQLInsert & ",CreditRemainingInHomeCurrency"
                                    strSQLInsertValues = strSQLInsertValues & ",@CreditRemainingInHomeCurrency"
                                End If

                                If _appliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(_appliedToTxnRet.RefundAmountInHomeCurrency))

                                    strSQLInsert = strSQLInsert & ",RefundAmountInHomeCurrency"
                                    strSQLInsertValues = strSQLInsertValues & ",@RefundAmountInHomeCurrency"
                                End If

                                If _appliedToTxnRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_appliedToTxnRet.Amount))

                                    strSQLInsert = strSQLInsert & ",Amount"
                                    strSQLInsertValues = strSQLInsertValues & ",@Amount"
                                End If

                                If _appliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(_appliedToTxnRet.DiscountAmount))

                                    strSQLInsert = strSQLInsert & ",DiscountAmount"
                                    strSQLInsertValues = strSQLInsertValues & ",@DiscountAmount"
                                End If

                                If _appliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", _appliedToTxnRet.DiscountAccountRef_ListID)

                                    strSQLInsert = strSQLInsert & ",DiscountAccountRef_ListID"
                                    strSQLInsertValues = strSQLInsertValues & ",@DiscountAccountRef_ListID"
                                End If

                                If _appliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", _appliedToTxnRet.DiscountAccountRef_FullName)

                                    strSQLInsert = strSQLInsert & ",DiscountAccountRef_FullName"
                                    strSQLInsertValues = strSQLInsertValues & ",@DiscountAccountRef_FullName"
                                End If

                                If _appliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", _appliedToTxnRet.DiscountClassRef_ListID)

                                    strSQLInsert = strSQLInsert & ",DiscountClassRef_ListID"
                                    strSQLInsertValues = strSQLInsertValues & ",@DiscountClassRef_ListID"
                                End If

                                If _appliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", _appliedToTxnRet.DiscountClassRef_FullName)

                                    strSQLInsert = strSQLInsert & ",DiscountClassRef_FullName"
                                    strSQLInsertValues = strSQLInsertValues & ",@DiscountClassRef_FullName"
                                End If

                                ' PARENT_IDKEY is written only when non-empty, like the other text
                                ' fields of the child.
                                If _appliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _appliedToTxnRet.PARENT_IDKEY)

                                    strSQLInsert = strSQLInsert & ",PARENT_IDKEY"
                                    strSQLInsertValues = strSQLInsertValues & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is compared as a number, and only -1 keeps it out of the
                                ' insert. Any other value, 0 included, is bound as its string
                                ' form, for example "0".
                                If _appliedToTxnRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _appliedToTxnRet.SeqNum.ToString())

                                    strSQLInsert = strSQLInsert & ",SeqNum"
                                    strSQLInsertValues = strSQLInsertValues & ",@SeqNum"
                                End If

                                ' Example: a child with only TxnID, TxnType and Amount set gives
                                ' "INSERT INTO appliedtotxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                strSQLUpdate = strSQLUpdate & strSQLInsert & " ) VALUES ( " & strSQLInsertValues & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLUpdate

                            End With

                            ' No counter is raised for child rows. Only failures are reported,
                            ' through the log and through NewError under "AppliedToTxnRet".
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception
                            ' The log entry names the child's own TxnID rather than the parent's.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _appliedToTxnRet.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, _appliedToTxnRet.TxnID)
                        End Try
                    Next
                    ' An empty name marks the end of this parent's child rows for event listeners.
                    RaiseEvent childTableEvent("")
                End If
            End If

        Next


    End Sub

#End Region

End Class
