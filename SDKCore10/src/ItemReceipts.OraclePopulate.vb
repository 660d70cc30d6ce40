#Region "Imports"
Imports System.Data.Odbc
'Imports Interop.QBFC11
Imports EDI.Constant
Imports EDI.MySQL
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient
#End Region

Partial Public Class ItemReceipts

#Region "Oracle Database"
    ''' <summary>
    ''' Writes every receipt in _itemReceiptList through oConnOracle. The method uses that
    ''' connection but never opens or closes it, so the connection must already be open when it is
    ''' called, because ODP.NET commands only execute on an open connection. Nothing is returned.
    ''' Results appear as table rows, as increments to gRowsAdded and gRowsUpdated (which are added
    ''' to here and never reset), and as raised events. The passes run strictly one after another,
    ''' so a cancel seen in any pass leaves every later pass undone for all receipts.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemReceiptList As List(Of ItemReceipt))

        ' Holds only the text of the existence query. The statements that get logged on failure
        ' are built in sSQLCmd1 instead, so this string never appears in an error message.
        Dim sSQLCmd As String = ""
        ' Shared by every statement the method builds. It is declared outside all loops so that
        ' each Catch can log the text as it stood when the error happened. That logged text shows
        ' placeholders and how far building got, but not the parameter values.
        Dim sSQLCmd1 As String = ""
        ' Column list and placeholder list for an INSERT. They grow in lockstep, so the nth column
        ' name pairs with the nth :name placeholder. Both outlive every loop and are cleared
        ' before each new statement, otherwise a row would inherit the previous row's columns.
        Dim sFields As String = "", sValues As String = ""
        ' Declared as Object because ExecuteScalar returns Object, which makes the later > 0
        ' comparison late bound. It lives outside the loop, so when the lookup is skipped for a
        ' receipt, the value read for an earlier receipt is still in place.
        Dim itemReceiptCount As Object = 0
        ' Running totals of child entries across the whole list, used as the denominators of
        ' ChildRecordEvent in the child passes. Each total grows only after a receipt's header
        ' statement has run without error. A receipt whose header failed therefore adds nothing to
        ' the totals, although its children are still written in the later passes.
        Dim linkedTxnCount As Long = 0
        ' Summed the same way as linkedTxnCount; it feeds the expense-line progress events.
        Dim expenseLineRetCount As Long = 0
        ' Counts only item lines held directly on receipts. Lines nested inside item groups are
        ' not added here.
        Dim itemLineRetCount As Long = 0
        ' Counts group rows only. Their nested item lines are not part of any progress total.
        Dim itemGroupLineRetCount As Long = 0

        ' Each receipt gets its own Try, so a conversion error or database error on one receipt is
        ' logged and the loop moves on to the next receipt instead of ending the method.
        For Each receipt In _itemReceiptList
            Try

                ' Cancellation is checked before any database work on a receipt. Headers already
                ' written stay in place, while none of the child passes or the items pass run for
                ' any receipt.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Leaving here skips RecordEvent for this receipt and every later pass.
                    ' CancelEvent is raised first so listeners learn the run stopped on request
                    ' and not on an error.
                    Exit Sub
                End If

                ' Cleared first so that, if the existence query fails, the Catch logs an empty
                ' statement and not the SQL left over from the previous receipt.
                sSQLCmd1 = ""

                ' Raised once per receipt, before the header statement is built, so the status
                ' reads the same for updates and inserts.
                RaiseEvent StatusEvent("Sending to database: ItemReceipt")

                ' The existence lookup runs only when at least one of the three flags calls for
                ' it. When the lookup is skipped, itemReceiptCount keeps whatever value it already
                ' holds. That value is zero at the start of the method, and zero sends the receipt
                ' down the insert branch.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'Do update
                    sSQLCmd = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = :TxnID"
                    ' The query text is fixed and the TxnID is passed as a bound parameter, so no
                    ' receipt value is spliced into the SQL text.
                    commandOracle = New OracleCommand(sSQLCmd, oConnOracle)
                    ' With a single placeholder and a single parameter, the name and the position
                    ' agree, so binding order cannot go wrong for this query.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", receipt.TxnID))
                    ' COUNT(*) always returns one row, so the result is a number: 0 when no stored
                    ' row carries this TxnID, otherwise the count of matching rows.
                    itemReceiptCount = commandOracle.ExecuteScalar
                    ' Disposed at once. commandOracle still refers to this disposed command until
                    ' the next New OracleCommand replaces it a few lines below.
                    commandOracle.Dispose()
                End If

                ' Any count above zero selects the UPDATE. A count of 1 updates that row, and a
                ' count of 2 updates both rows sharing the TxnID, because the WHERE clause matches
                ' on TxnID alone. A count of 0 selects the INSERT.
                If itemReceiptCount > 0 Then
                    ' The SET list is built one column at a time. Every column after TimeCreated
                    ' is appended with a leading comma, which is why the prefix is repaired
                    ' further down when TimeCreated is absent.
                    sSQLCmd1 = "UPDATE itemreceipt Set "

                    ' Created without text or connection. Both are assigned at the end of the With
                    ' block, once the statement is complete.
                    commandOracle = New OracleCommand()

                    With commandOracle
                        ' ODP.NET binds parameters by position unless BindByName is set. The order
                        ' of the Add calls must therefore follow the order in which the :name
                        ' placeholders appear in the text. Each Add below sits beside its matching
                        ' text append to keep the two lists in step, so any column added later
                        ' needs both lines placed together.
                        .Parameters.Clear()
                        ' Only non-empty fields go into the SET list, so an empty value in the
                        ' incoming receipt leaves the stored column as it was instead of blanking
                        ' it. Convert.ToDateTime parses with the current culture. A string it
                        ' cannot read throws, and the Catch then skips this receipt's update.
                        If receipt.TimeCreated <> "" Then
                            ' The timestamp is sent as a DateTime, not as text, so the column
                            ' receives a date value whatever the string's format was.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(receipt.TimeCreated)))
                            sSQLCmd1 = sSQLCmd1 & "TimeCreated=:TimeCreated"
                        End If
                        ' This column starts with a comma even when it is the first one written.
                        ' The Replace further down strips that comma from the front of the SET
                        ' list.
                        If receipt.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(receipt.TimeModified)))
                            sSQLCmd1 = sSQLCmd1 & ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence and TxnNumber are stored as the strings they arrive as,
                        ' with no conversion.
                        If receipt.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", receipt.EditSequence))
                            sSQLCmd1 = sSQLCmd1 & ",EditSequence=:EditSequence"
                        End If
                        If receipt.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", receipt.TxnNumber))
                            sSQLCmd1 = sSQLCmd1 & ",TxnNumber=:TxnNumber"
                        End If
                        ' VendorRef_ListID and VendorRef_FullName are tested separately, so an
                        ' update can change one of the pair while leaving the other as stored.
                        If receipt.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", receipt.VendorRef_ListID))
                            sSQLCmd1 = sSQLCmd1 & ",VendorRef_ListID=:VendorRef_ListID"
                        End If
                        If receipt.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", receipt.VendorRef_FullName))
                            sSQLCmd1 = sSQLCmd1 & ",VendorRef_FullName=:VendorRef_FullName"
                        End If
                        ' Same independent handling for the account pair: each half is written
                        ' only when it has a value.
                        If receipt.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", receipt.APAccountRef_ListID))
                            sSQLCmd1 = sSQLCmd1 & ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If
                        If receipt.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", receipt.APAccountRef_FullName))
                            sSQLCmd1 = sSQLCmd1 & ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If
                        ' TxnDate is converted to a DateTime the same way as the two timestamps
                        ' above.
                        If receipt.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(receipt.TxnDate)))
                            sSQLCmd1 = sSQLCmd1 & ",TxnDate=:TxnDate"
                        End If
                        ' Amounts go through Convert.ToDecimal. A value such as 125.50 is sent as
                        ' the decimal 125.50. Separators follow the current culture, and a
                        ' non-numeric string throws and skips the receipt.
                        If receipt.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(receipt.TotalAmount)))
                            sSQLCmd1 = sSQLCmd1 & ",TotalAmount=:TotalAmount"
                        End If
                        ' The currency pair, like the vendor pair, is written half by half,
                        ' depending on which halves are present.
                        If receipt.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", receipt.CurrencyRef_ListID))
                            sSQLCmd1 = sSQLCmd1 & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If receipt.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", receipt.CurrencyRef_FullName))
                            sSQLCmd1 = sSQLCmd1 & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' Liability account fields follow the same independent ListID and FullName
                        ' rule.
                        If receipt.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID", receipt.LiabilityAccountRef_ListID))
                            sSQLCmd1 = sSQLCmd1 & ",LiabilityAccountRef_ListID=:LiabilityAccountRef_ListID"
                        End If
                        If receipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName", receipt.LiabilityAccountRef_FullName))
                            sSQLCmd1 = sSQLCmd1 & ",LiabilityAccountRef_FullName=:LiabilityAccountRef_FullName"
                        End If
                        ' ExchangeRate and TotalAmountInHomeCurrency go through the same decimal
                        ' conversion as TotalAmount, and they fail the same way on text that is
                        ' not a number.
                        If receipt.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate)))
                            sSQLCmd1 = sSQLCmd1 & ",ExchangeRate=:ExchangeRate"
                        End If
                        If receipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency)))
                            sSQLCmd1 = sSQLCmd1 & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If
                        ' RefNumber and Memo are plain text and are written only when non-empty.
                        ' An existing memo is never cleared by an empty incoming one.
                        If receipt.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", receipt.RefNumber))
                            sSQLCmd1 = sSQLCmd1 & ",RefNumber=:RefNumber"
                        End If
                        If receipt.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", receipt.Memo))
                            sSQLCmd1 = sSQLCmd1 & ",Memo=:Memo"
                        End If
                        ' IsTaxIncluded is sent as its text, not as a Boolean, so the column
                        ' receives the exact string of the incoming field.
                        If receipt.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", receipt.IsTaxIncluded))
                            sSQLCmd1 = sSQLCmd1 & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        ' Sales tax code fields follow the same optional pattern as the other
                        ' reference pairs.
                        If receipt.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", receipt.SalesTaxCodeRef_ListID))
                            sSQLCmd1 = sSQLCmd1 & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If receipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", receipt.SalesTaxCodeRef_FullName))
                            sSQLCmd1 = sSQLCmd1 & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is updated here only when present. The items pass at the
                        ' end writes it again for the items row.
                        If receipt.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", receipt.ExternalGUID))
                            sSQLCmd1 = sSQLCmd1 & ",ExternalGUID=:ExternalGUID"
                        End If

                        ' Unlike the INSERT branch, which always writes all fifteen custom columns
                        ' and sends NULL for empty ones, the UPDATE only touches custom columns
                        ' that have a value. An empty custom field never clears what the table
                        ' already holds.
                        If receipt.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", receipt.CustomField1))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField1=:CustomField1"
                        End If
                        If receipt.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", receipt.CustomField2))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField2=:CustomField2"
                        End If
                        If receipt.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", receipt.CustomField3))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField3=:CustomField3"
                        End If
                        If receipt.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", receipt.CustomField4))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField4=:CustomField4"
                        End If
                        If receipt.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", receipt.CustomField5))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField5=:CustomField5"
                        End If
                        If receipt.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", receipt.CustomField6))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField6=:CustomField6"
                        End If
                        If receipt.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", receipt.CustomField7))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField7=:CustomField7"
                        End If
                        If receipt.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", receipt.CustomField8))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField8=:CustomField8"
                        End If
                        If receipt.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", receipt.CustomField9))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField9=:CustomField9"
                        End If
                        If receipt.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", receipt.CustomField10))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField10=:CustomField10"
                        End If
                        If receipt.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", receipt.CustomField11))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField11=:CustomField11"
                        End If
                        If receipt.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", receipt.CustomField12))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField12=:CustomField12"
                        End If
                        If receipt.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", receipt.CustomField13))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField13=:CustomField13"
                        End If
                        If receipt.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", receipt.CustomField14))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField14=:CustomField14"
                        End If
                        If receipt.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", receipt.CustomField15))
                            sSQLCmd1 = sSQLCmd1 & ",CustomField15=:CustomField15"
                        End If

                        ' UserData follows the same rule: it is included when non-empty and
                        ' otherwise left as stored.
                        If receipt.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", receipt.UserData))
                            sSQLCmd1 = sSQLCmd1 & ",UserData=:UserData"
                        End If

                        ' When gSetLSDataQBAddedQBUpdated is on, LSData records whether the
                        ' receipt changed after creation, judged from the two timestamps. Both are
                        ' parsed again with DateTime.Parse. If either one is empty or unreadable,
                        ' the parse throws and the Catch skips this receipt's update, even though
                        ' the earlier fields were ready.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' Equal times mean the receipt was not modified after it was created,
                            ' so the value written is QBAdded.
                            If DateTime.Parse(receipt.TimeCreated) = DateTime.Parse(receipt.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sSQLCmd1 = sSQLCmd1 & ",LSData=:LSData"
                            ElseIf DateTime.Parse(receipt.TimeCreated) < DateTime.Parse(receipt.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sSQLCmd1 = sSQLCmd1 & ",LSData=:LSData"
                            End If
                        End If


                        ' Without TimeCreated the SET list would start with a comma.
                        sSQLCmd1 = sSQLCmd1.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")

                        ' The WHERE clause is appended after the SET list and its parameter is
                        ' added last, so the TxnID placeholder and its parameter both sit at the
                        ' end of their lists, as positional binding requires.
                        If receipt.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", receipt.TxnID))
                            sSQLCmd1 = sSQLCmd1 & " WHERE TxnID=:TxnID"
                        End If

                        ' The command uses the shared oConnOracle, which must still be open here
                        ' because this method does not open it.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1
                    End With

                    ' The affected-row count that ExecuteNonQuery returns is ignored, so
                    ' gRowsUpdated counts UPDATE statements run, not rows changed. An update
                    ' matching two rows still adds one.
                    commandOracle.ExecuteNonQuery()
                    ' Disposed only on success. On failure, the Catch disposes the command
                    ' instead.
                    commandOracle.Dispose()

                    ' Reached only when the update ran without throwing, so a failed update never
                    ' counts.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' Both lists are cleared here because they still hold the previous receipt's
                    ' columns from the last insert.
                    sFields = ""
                    sValues = ""

                    sSQLCmd1 = "INSERT INTO itemreceipt ( "

                    ' A fresh command for the insert. The existence query's command was disposed
                    ' earlier and is not reused.
                    commandOracle = New OracleCommand()

                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma, so it has to
                        ' stay first in the list, since every later column assumes something came
                        ' before it.
                        If receipt.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", receipt.TxnID))
                            sFields = sFields & "TxnID"
                            sValues = sValues & ":TxnID"
                        End If

                        ' From here on, each field adds a column name, a :name placeholder and a
                        ' parameter at the same position. An empty field is left out altogether,
                        ' so that column receives the table's default value, which is NULL unless
                        ' the table defines one.
                        If receipt.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(receipt.TimeCreated)))
                            sFields = sFields & ",TimeCreated"
                            sValues = sValues & ",:TimeCreated"
                        End If

                        ' TimeModified is converted with Convert.ToDateTime and fails the same way
                        ' as TimeCreated on unreadable text.
                        If receipt.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(receipt.TimeModified)))
                            sFields = sFields & ",TimeModified"
                            sValues = sValues & ",:TimeModified"
                        End If

                        ' EditSequence and TxnNumber are inserted as text, matching the UPDATE
                        ' branch.
                        If receipt.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", receipt.EditSequence))
                            sFields = sFields & ",EditSequence"
                            sValues = sValues & ",:EditSequence"
                        End If

                        If receipt.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", receipt.TxnNumber))
                            sFields = sFields & ",TxnNumber"
                            sValues = sValues & ",:TxnNumber"
                        End If

                        ' The vendor pair is inserted half by half, so a receipt with only a
                        ' FullName stores a row whose ListID column takes its default value.
                        If receipt.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", receipt.VendorRef_ListID))
                            sFields = sFields & ",VendorRef_ListID"
                            sValues = sValues & ",:VendorRef_ListID"
                        End If

                        If receipt.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", receipt.VendorRef_FullName))
                            sFields = sFields & ",VendorRef_FullName"
                            sValues = sValues & ",:VendorRef_FullName"
                        End If

                        ' The account reference pair follows the same independent handling.
                        If receipt.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", receipt.APAccountRef_ListID))
                            sFields = sFields & ",APAccountRef_ListID"
                            sValues = sValues & ",:APAccountRef_ListID"
                        End If

                        If receipt.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", receipt.APAccountRef_FullName))
                            sFields = sFields & ",APAccountRef_FullName"
                            sValues = sValues & ",:APAccountRef_FullName"
                        End If

                        ' TxnDate uses Convert.ToDateTime as in the UPDATE branch, so both
                        ' branches store the same value for the same input string.
                        If receipt.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(receipt.TxnDate)))
                            sFields = sFields & ",TxnDate"
                            sValues = sValues & ",:TxnDate"
                        End If

                        ' TotalAmount is a decimal in both branches. A failed conversion here
                        ' leaves the receipt without a header row and gRowsAdded unchanged.
                        If receipt.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(receipt.TotalAmount)))
                            sFields = sFields & ",TotalAmount"
                            sValues = sValues & ",:TotalAmount"
                        End If

                        ' Currency fields are optional text, written only when present.
                        If receipt.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", receipt.CurrencyRef_ListID))
                            sFields = sFields & ",CurrencyRef_ListID"
                            sValues = sValues & ",:CurrencyRef_ListID"
                        End If

                        If receipt.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", receipt.CurrencyRef_FullName))
                            sFields = sFields & ",CurrencyRef_FullName"
                            sValues = sValues & ",:CurrencyRef_FullName"
                        End If

                        ' Liability account fields are optional text, written only when present.
                        If receipt.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID", receipt.LiabilityAccountRef_ListID))
                            sFields = sFields & ",LiabilityAccountRef_ListID"
                            sValues = sValues & ",:LiabilityAccountRef_ListID"
                        End If

                        If receipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName", receipt.LiabilityAccountRef_FullName))
                            sFields = sFields & ",LiabilityAccountRef_FullName"
                            sValues = sValues & ",:LiabilityAccountRef_FullName"
                        End If

                        ' ExchangeRate and the home-currency total share the decimal conversion
                        ' and its culture rules.
                        If receipt.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate)))
                            sFields = sFields & ",ExchangeRate"
                            sValues = sValues & ",:ExchangeRate"
                        End If

                        If receipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency)))
                            sFields = sFields & ",TotalAmountInHomeCurrency"
                            sValues = sValues & ",:TotalAmountInHomeCurrency"
                        End If

                        ' RefNumber and Memo are inserted as text when non-empty.
                        If receipt.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", receipt.RefNumber))
                            sFields = sFields & ",RefNumber"
                            sValues = sValues & ",:RefNumber"
                        End If

                        If receipt.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", receipt.Memo))
                            sFields = sFields & ",Memo"
                            sValues = sValues & ",:Memo"
                        End If

                        ' IsTaxIncluded is stored as text here too, so both branches write the
                        ' same string form.
                        If receipt.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", receipt.IsTaxIncluded))
                            sFields = sFields & ",IsTaxIncluded"
                            sValues = sValues & ",:IsTaxIncluded"
                        End If

                        ' Sales tax code pair, optional half by half.
                        If receipt.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", receipt.SalesTaxCodeRef_ListID))
                            sFields = sFields & ",SalesTaxCodeRef_ListID"
                            sValues = sValues & ",:SalesTaxCodeRef_ListID"
                        End If

                        If receipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", receipt.SalesTaxCodeRef_FullName))
                            sFields = sFields & ",SalesTaxCodeRef_FullName"
                            sValues = sValues & ",:SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is also copied into the items row at the end of the method.
                        If receipt.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", receipt.ExternalGUID))
                            sFields = sFields & ",ExternalGUID"
                            sValues = sValues & ",:ExternalGUID"
                        End If

                        ' Custom fields differ from the columns above. The column and placeholder
                        ' are appended whether or not there is a value, and an empty field is sent
                        ' as DBNull. A receipt carrying only a TxnID therefore still produces a
                        ' column list of TxnID followed by CustomField1 through CustomField15.
                        If receipt.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", receipt.CustomField1))
                        Else
                            ' System.Convert.DBNull makes the provider send a database NULL, which
                            ' keeps the placeholder bound even when the field is empty.
                            .Parameters.Add(New OracleParameter("CustomField1", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField1"
                        sValues = sValues & ",:CustomField1"

                        If receipt.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", receipt.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField2"
                        sValues = sValues & ",:CustomField2"

                        If receipt.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", receipt.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField3"
                        sValues = sValues & ",:CustomField3"

                        If receipt.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", receipt.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField4"
                        sValues = sValues & ",:CustomField4"

                        If receipt.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", receipt.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField5"
                        sValues = sValues & ",:CustomField5"


                        ' Custom fields 6 to 15 repeat the same always-listed, NULL-when-empty
                        ' pattern, which keeps the positions of the later placeholders fixed.
                        If receipt.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", receipt.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField6"
                        sValues = sValues & ",:CustomField6"

                        If receipt.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", receipt.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField7"
                        sValues = sValues & ",:CustomField7"

                        If receipt.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", receipt.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField8"
                        sValues = sValues & ",:CustomField8"

                        If receipt.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", receipt.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField9"
                        sValues = sValues & ",:CustomField9"


                        If receipt.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", receipt.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField10"
                        sValues = sValues & ",:CustomField10"

                        If receipt.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", receipt.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField11"
                        sValues = sValues & ",:CustomField11"

                        If receipt.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", receipt.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField12"
                        sValues = sValues & ",:CustomField12"

                        If receipt.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", receipt.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField13"
                        sValues = sValues & ",:CustomField13"


                        If receipt.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", receipt.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField14"
                        sValues = sValues & ",:CustomField14"

                        If receipt.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", receipt.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", System.Convert.DBNull))
                        End If
                        sFields = sFields & ",CustomField15"
                        sValues = sValues & ",:CustomField15"


                        ' UserData and LSData return to the optional pattern and are left out when
                        ' there is nothing to write.
                        If receipt.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", receipt.UserData))
                            sFields = sFields & ",UserData"
                            sValues = sValues & ",:UserData"
                        End If

                        ' Same LSData rule as the UPDATE branch: equal timestamps give QBAdded, an
                        ' earlier creation time gives QBUpdated, and a later creation time writes
                        ' no LSData. An empty timestamp makes the parse throw, and the receipt is
                        ' then not inserted.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If DateTime.Parse(receipt.TimeCreated) = DateTime.Parse(receipt.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                sFields = sFields & ",LSData"
                                sValues = sValues & ",:LSData"
                            ElseIf DateTime.Parse(receipt.TimeCreated) < DateTime.Parse(receipt.TimeModified) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                sFields = sFields & ",LSData"
                                sValues = sValues & ",:LSData"
                            End If
                        End If


                        ' The two lists are joined into the final text. For a receipt with only
                        ' TxnID and TimeCreated set and the LSData option off, the statement reads
                        ' INSERT INTO itemreceipt (
                        ' TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' :TxnID,:TimeCreated,:CustomField1,...,:CustomField15 ).
                        sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                        ' The connection is assigned only after the text is complete. Nothing
                        ' touches the database until ExecuteNonQuery below.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd1

                    End With

                    ' Runs the insert. If it throws, gRowsAdded is not incremented and the Catch
                    ' reports the statement text.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counts one inserted receipt. Together with gRowsUpdated it forms the
                    ' numerator of RecordEvent.
                    gRowsAdded = gRowsAdded + 1

                End If

                ' Reports progress as rows added plus rows updated, against gtotalRecord. It is
                ' raised only after a successful header statement, because an exception jumps
                ' straight to the Catch.
                RaiseEvent RecordEvent((gRowsAdded + gRowsUpdated), gtotalRecord)

                ' Adds each child list's size to the totals used as ChildRecordEvent denominators.
                ' For two receipts holding 2 and 3 linked transactions, linkedTxnCount ends at 5.
                linkedTxnCount = linkedTxnCount + receipt.linkedTxnList.Count
                expenseLineRetCount = expenseLineRetCount + receipt.expenseLineRetList.Count
                itemLineRetCount = itemLineRetCount + receipt.itemLineRetList.Count
                itemGroupLineRetCount = itemGroupLineRetCount + receipt.itemGroupLineRetList.Count

            Catch ex As Exception
                ' Disposes whichever command commandOracle last referred to, which is normally the
                ' one whose building or execution failed.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line carries the receipt's TxnID and the statement text built so far.
                ' That shows which columns were involved but not the values bound to them.
                glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                ' NewError also records the failure under TableNameQB, so it appears in the error
                ' list as well as the log. The loop then continues with the next receipt.
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
            End Try
        Next

        ' Child tables are refreshed only when gSupportSubTablesPopulate is set. Otherwise they
        ' keep whatever they held, while the items pass below still runs. Each child table gets
        ' its own pass over the full list, so all linked transactions are written before any
        ' expense line.
        If gSupportSubTablesPopulate Then

            ' Linked transactions pass. The Count test sits outside the Try, so an exception from
            ' it, or from the delete in the Else branch, ends the whole method instead of only
            ' this receipt.
            For Each receipt In _itemReceiptList

                ' A receipt with no linked transactions only has the rows stored for it on an
                ' earlier run deleted.
                If receipt.linkedTxnList.Count > 0 Then

                    ' The Try covers the cancel check, the delete and every insert for this
                    ' receipt, so an error in any of them stops only this receipt's linked
                    ' transactions.
                    Try
                        'Removed existing child records so that child records not found in the QB data if deleted in QB
                        'get removed from the db
                        If gCancel Then
                            ' Cancellation is checked only for receipts that have linked
                            ' transactions. Receipts with none go to the Else branch without a
                            ' check.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Deleting the receipt's stored linked transactions before inserting makes
                        ' the pass repeatable. Running it twice leaves one copy of each row, not
                        ' two.
                        DeleteChildRecordFromDB("linkedtxnret", receipt.TxnID)
                        ' Names the child table being written so listeners can show it. It is
                        ' reset to an empty string once this receipt's rows are done.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Counts rows within this receipt only and restarts at zero for the next
                        ' receipt.
                        Dim linkedTxnRecNo As Long = 0

                        For Each linkedTxn In receipt.linkedTxnList

                            linkedTxnRecNo = linkedTxnRecNo + 1

                            ' The numerator restarts for each receipt while the denominator is the
                            ' total across all receipts. With receipts holding 2 and 3 linked
                            ' transactions, the events read 1 of 5, 2 of 5, then 1 of 5, 2 of 5, 3
                            ' of 5.
                            RaiseEvent ChildRecordEvent(linkedTxnRecNo, linkedTxnCount)

                            ' Cleared for every linked transaction, because the lists still hold
                            ' the previous row's columns.
                            sFields = ""
                            sValues = ""

                            sSQLCmd1 = "INSERT INTO linkedtxnret ( "

                            ' Each linked transaction gets its own command, built like the header
                            ' insert and disposed before the next one is created.
                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()

                                ' This TxnID comes from the linked-transaction object, not from
                                ' the receipt. It must stay first because it is the only column
                                ' without a leading comma.
                                If linkedTxn.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", linkedTxn.TxnID))
                                    sFields = sFields & "TxnID"
                                    sValues = sValues & ":TxnID"
                                End If

                                ' TxnType, RefNumber and LinkType are text and are inserted only
                                ' when non-empty.
                                If linkedTxn.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", linkedTxn.TxnType))
                                    sFields = sFields & ",TxnType"
                                    sValues = sValues & ",:TxnType"
                                End If

                                ' The date goes through Convert.ToDateTime and the amount through
                                ' Convert.ToDecimal, exactly as for the header. A value that fails
                                ' conversion ends this receipt's linked-transaction pass.
                                If linkedTxn.TxnDate <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(linkedTxn.TxnDate)))
                                    sFields = sFields & ",TxnDate"
                                    sValues = sValues & ",:TxnDate"
                                End If

                                If linkedTxn.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", linkedTxn.RefNumber))
                                    sFields = sFields & ",RefNumber"
                                    sValues = sValues & ",:RefNumber"
                                End If

                                If linkedTxn.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", linkedTxn.LinkType))
                                    sFields = sFields & ",LinkType"
                                    sValues = sValues & ",:LinkType"
                                End If

                                If linkedTxn.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(linkedTxn.Amount)))
                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",:Amount"
                                End If

                                ' PARENT_IDKEY is copied from the child object as it stands and is
                                ' left out when empty.
                                If linkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", linkedTxn.PARENT_IDKEY))
                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",:PARENT_IDKEY"
                                End If

                                ' SeqNum uses -1 as its unset value, so any other number, 0
                                ' included, is written. It is sent as its string form, so 3
                                ' becomes the text 3, and any conversion to the column's type is
                                ' left to the database.
                                If linkedTxn.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", linkedTxn.SeqNum.ToString))
                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",:SeqNum"
                                End If


                                ' Assembles INSERT INTO linkedtxnret ( columns ) VALUES (
                                ' placeholders ) from the two lists built above.
                                sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd1

                            End With

                            ' Each row is inserted and its command disposed before the next row
                            ' starts, so only one child command is alive at a time.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                        ' Clears the child table name once all of this receipt's linked
                        ' transactions are in.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the remaining linked transactions of this receipt only.
                        ' The delete has already run and rows inserted before the failure stay, so
                        ' the table then holds part of the receipt's list. The next receipt is
                        ' still processed.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try
                Else
                    ' This delete runs outside the Try and without a cancel check before it.
                    DeleteChildRecordFromDB("linkedtxnret", receipt.TxnID)
                End If

            Next

            ' Expense lines pass, built like the linked-transaction pass: delete the receipt's
            ' stored lines, then insert each incoming line with its own command.
            For Each receipt In _itemReceiptList

                ' As with linked transactions, an empty expense list only deletes the expense
                ' lines stored earlier for the receipt.
                If receipt.expenseLineRetList.Count > 0 Then
                    ' As in the previous pass, this Try covers one receipt's delete and all of its
                    ' inserts.
                    Try
                        'Removed existing child records so that child records not found in the QB data if deleted in QB
                        'get removed from the db
                        If gCancel Then
                            ' Exit Sub here also skips the item-line, group-line and items passes
                            ' for every receipt, including those already handled in this pass.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Stored expense lines are matched by the receipt's TxnID, while each new
                        ' line carries its own TxnLineID and PARENT_IDKEY values.
                        DeleteChildRecordFromDB("expenselineret", receipt.TxnID)
                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        ' Per-receipt row counter, reset for each receipt like the
                        ' linked-transaction counter.
                        Dim expenseLineRetRecNo As Long = 0
                        For Each expenseLineRet In receipt.expenseLineRetList

                            expenseLineRetRecNo = expenseLineRetRecNo + 1

                            ' The denominator expenseLineRetCount is the total over all receipts
                            ' whose header was written, as summed in the first loop.
                            RaiseEvent ChildRecordEvent(expenseLineRetRecNo, expenseLineRetCount)

                            sFields = ""
                            sValues = ""

                            sSQLCmd1 = "INSERT INTO expenselineret ( "

                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID is the first column and the only one without a leading
                                ' comma.
                                If expenseLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", expenseLineRet.TxnLineID))
                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & ":TxnLineID"
                                End If

                                ' Account, customer, class, sales tax code and sales rep
                                ' references are each a ListID and FullName pair, and every half
                                ' is written only when present.
                                If expenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", expenseLineRet.AccountRef_ListID))
                                    sFields = sFields & ",AccountRef_ListID"
                                    sValues = sValues & ",:AccountRef_ListID"
                                End If

                                If expenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", expenseLineRet.AccountRef_FullName))
                                    sFields = sFields & ",AccountRef_FullName"
                                    sValues = sValues & ",:AccountRef_FullName"
                                End If

                                ' Amount is the only converted field in an expense line. Every
                                ' other value goes in as text.
                                If expenseLineRet.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(expenseLineRet.Amount)))
                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",:Amount"
                                End If

                                If expenseLineRet.Memo <> "" Then
                                    .Parameters.Add(New OracleParameter("Memo", expenseLineRet.Memo))
                                    sFields = sFields & ",Memo"
                                    sValues = sValues & ",:Memo"
                                End If

                                If expenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", expenseLineRet.CustomerRef_ListID))
                                    sFields = sFields & ",CustomerRef_ListID"
                                    sValues = sValues & ",:CustomerRef_ListID"
                                End If

                                If expenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", expenseLineRet.CustomerRef_FullName))
                                    sFields = sFields & ",CustomerRef_FullName"
                                    sValues = sValues & ",:CustomerRef_FullName"
                                End If

                                If expenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", expenseLineRet.ClassRef_ListID))
                                    sFields = sFields & ",ClassRef_ListID"
                                    sValues = sValues & ",:ClassRef_ListID"
                                End If

                                If expenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", expenseLineRet.ClassRef_FullName))
                                    sFields = sFields & ",ClassRef_FullName"
                                    sValues = sValues & ",:ClassRef_FullName"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", expenseLineRet.SalesTaxCodeRef_ListID))
                                    sFields = sFields & ",SalesTaxCodeRef_ListID"
                                    sValues = sValues & ",:SalesTaxCodeRef_ListID"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", expenseLineRet.SalesTaxCodeRef_FullName))
                                    sFields = sFields & ",SalesTaxCodeRef_FullName"
                                    sValues = sValues & ",:SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is stored as its text.
                                If expenseLineRet.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", expenseLineRet.BillableStatus))
                                    sFields = sFields & ",BillableStatus"
                                    sValues = sValues & ",:BillableStatus"
                                End If

                                If expenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", expenseLineRet.SalesRepRef_ListID))
                                    sFields = sFields & ",SalesRepRef_ListID"
                                    sValues = sValues & ",:SalesRepRef_ListID"
                                End If

                                If expenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", expenseLineRet.SalesRepRef_FullName))
                                    sFields = sFields & ",SalesRepRef_FullName"
                                    sValues = sValues & ",:SalesRepRef_FullName"
                                End If

                                ' As in the header insert, all fifteen custom columns are always
                                ' listed and empty ones are written as NULL, so every expense-line
                                ' INSERT names at least these fifteen columns.
                                If expenseLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", expenseLineRet.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField1"
                                sValues = sValues & ",:CustomField1"

                                If expenseLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", expenseLineRet.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField2"
                                sValues = sValues & ",:CustomField2"

                                If expenseLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", expenseLineRet.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField3"
                                sValues = sValues & ",:CustomField3"

                                If expenseLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", expenseLineRet.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField4"
                                sValues = sValues & ",:CustomField4"

                                If expenseLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", expenseLineRet.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField5"
                                sValues = sValues & ",:CustomField5"

                                If expenseLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", expenseLineRet.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField6"
                                sValues = sValues & ",:CustomField6"

                                If expenseLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", expenseLineRet.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField7"
                                sValues = sValues & ",:CustomField7"

                                If expenseLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", expenseLineRet.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField8"
                                sValues = sValues & ",:CustomField8"

                                If expenseLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", expenseLineRet.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField9"
                                sValues = sValues & ",:CustomField9"

                                If expenseLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", expenseLineRet.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField10"
                                sValues = sValues & ",:CustomField10"

                                If expenseLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", expenseLineRet.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField11"
                                sValues = sValues & ",:CustomField11"

                                If expenseLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", expenseLineRet.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField12"
                                sValues = sValues & ",:CustomField12"

                                If expenseLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", expenseLineRet.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField13"
                                sValues = sValues & ",:CustomField13"

                                If expenseLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", expenseLineRet.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField14"
                                sValues = sValues & ",:CustomField14"

                                If expenseLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", expenseLineRet.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField15"
                                sValues = sValues & ",:CustomField15"

                                ' PARENT_IDKEY and SeqNum follow the custom fields and are both
                                ' optional. SeqNum is skipped only when it equals -1.
                                If expenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", expenseLineRet.PARENT_IDKEY))
                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",:PARENT_IDKEY"
                                End If

                                If expenseLineRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", expenseLineRet.SeqNum.ToString))
                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",:SeqNum"
                                End If

                                ' Final text for one expense line.
                                sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd1

                            End With

                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Same recovery as the linked pass: the rest of this receipt's expense
                        ' lines are skipped, rows already deleted or inserted stay as they are,
                        ' and the next receipt is processed.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try
                Else
                    ' When the incoming receipt has no expense lines, the stored ones are deleted
                    ' and nothing is inserted. This runs outside the Try.
                    DeleteChildRecordFromDB("expenselineret", receipt.TxnID)
                End If

            Next

            ' Item lines pass. It covers only lines held directly on the receipt. Lines that sit
            ' inside an item group are written to the same table in the group pass below.
            For Each receipt In _itemReceiptList

                ' Receipts with no top-level item lines only have their stored item lines
                ' deleted.
                If receipt.itemLineRetList.Count > 0 Then
                    Try
                        'Removed existing child records so that child records not found in the QB data if deleted in QB
                        'get removed from the db
                        If gCancel Then
                            ' Cancel is checked once per receipt here, not once per line, so a
                            ' receipt's lines are written in full once they start.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Deletes by the receipt's TxnID before inserting, so the pass can run
                        ' again without doubling rows.
                        DeleteChildRecordFromDB("itemlineret", receipt.TxnID)
                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        Dim itemLineRetRecNo As Long = 0
                        For Each itemLineRet In receipt.itemLineRetList

                            itemLineRetRecNo = itemLineRetRecNo + 1

                            ' Progress uses itemLineRetCount, which counts only receipt-level item
                            ' lines. Lines inside groups are not part of it and raise no progress
                            ' event.
                            RaiseEvent ChildRecordEvent(itemLineRetRecNo, itemLineRetCount)

                            sFields = ""
                            sValues = ""

                            sSQLCmd1 = "INSERT INTO itemlineret ( "

                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID leads the column list without a comma, as in every
                                ' child insert.
                                If itemLineRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemLineRet.TxnLineID))
                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & ":TxnLineID"
                                End If

                                If itemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLineRet.ItemRef_ListID))
                                    sFields = sFields & ",ItemRef_ListID"
                                    sValues = sValues & ",:ItemRef_ListID"
                                End If

                                If itemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLineRet.ItemRef_FullName))
                                    sFields = sFields & ",ItemRef_FullName"
                                    sValues = sValues & ",:ItemRef_FullName"
                                End If

                                If itemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID))
                                    sFields = sFields & ",SalesRepRef_ListID"
                                    sValues = sValues & ",:SalesRepRef_ListID"
                                End If

                                If itemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName))
                                    sFields = sFields & ",SalesRepRef_FullName"
                                    sValues = sValues & ",:SalesRepRef_FullName"
                                End If

                                ' Site and site-location references are optional pairs, stored as
                                ' text when present.
                                If itemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID))
                                    sFields = sFields & ",InvSiteRef_ListID"
                                    sValues = sValues & ",:InvSiteRef_ListID"
                                End If

                                If itemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName))
                                    sFields = sFields & ",InvSiteRef_FullName"
                                    sValues = sValues & ",:InvSiteRef_FullName"
                                End If

                                If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID))
                                    sFields = sFields & ",InvSiteLocRef_ListID"
                                    sValues = sValues & ",:InvSiteLocRef_ListID"
                                End If

                                If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName))
                                    sFields = sFields & ",InvSiteLocRef_FullName"
                                    sValues = sValues & ",:InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are stored as text when present.
                                If itemLineRet.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", itemLineRet.SerialNumber))
                                    sFields = sFields & ",SerialNumber"
                                    sValues = sValues & ",:SerialNumber"
                                End If

                                If itemLineRet.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", itemLineRet.LotNumber))
                                    sFields = sFields & ",LotNumber"
                                    sValues = sValues & ",:LotNumber"
                                End If

                                ' The object's Desc field is written to a column named
                                ' Description.
                                If itemLineRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemLineRet.Desc))
                                    sFields = sFields & ",Description"
                                    sValues = sValues & ",:Description"
                                End If

                                ' Quantity, Cost and Amount are decimals. A quantity of 2.5 and a
                                ' cost of 4.00 arrive as those strings and are sent as the
                                ' decimals 2.5 and 4.00. Amount is taken from its own field and
                                ' not computed from the other two.
                                If itemLineRet.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLineRet.Quantity)))
                                    sFields = sFields & ",Quantity"
                                    sValues = sValues & ",:Quantity"
                                End If

                                ' UnitOfMeasure is stored as text when present.
                                If itemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLineRet.UnitOfMeasure))
                                    sFields = sFields & ",UnitOfMeasure"
                                    sValues = sValues & ",:UnitOfMeasure"
                                End If

                                If itemLineRet.Cost <> "" Then
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLineRet.Cost)))
                                    sFields = sFields & ",Cost"
                                    sValues = sValues & ",:Cost"
                                End If

                                If itemLineRet.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLineRet.Amount)))
                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",:Amount"
                                End If

                                If itemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLineRet.CustomerRef_ListID))
                                    sFields = sFields & ",CustomerRef_ListID"
                                    sValues = sValues & ",:CustomerRef_ListID"
                                End If

                                If itemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLineRet.CustomerRef_FullName))
                                    sFields = sFields & ",CustomerRef_FullName"
                                    sValues = sValues & ",:CustomerRef_FullName"
                                End If

                                If itemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLineRet.ClassRef_ListID))
                                    sFields = sFields & ",ClassRef_ListID"
                                    sValues = sValues & ",:ClassRef_ListID"
                                End If

                                If itemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLineRet.ClassRef_FullName))
                                    sFields = sFields & ",ClassRef_FullName"
                                    sValues = sValues & ",:ClassRef_FullName"
                                End If

                                If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID))
                                    sFields = sFields & ",SalesTaxCodeRef_ListID"
                                    sValues = sValues & ",:SalesTaxCodeRef_ListID"
                                End If

                                If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName))
                                    sFields = sFields & ",SalesTaxCodeRef_FullName"
                                    sValues = sValues & ",:SalesTaxCodeRef_FullName"
                                End If

                                If itemLineRet.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", itemLineRet.BillableStatus))
                                    sFields = sFields & ",BillableStatus"
                                    sValues = sValues & ",:BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are stored as text when present.
                                If itemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", itemLineRet.LinkedTxnID))
                                    sFields = sFields & ",LinkedTxnID"
                                    sValues = sValues & ",:LinkedTxnID"
                                End If

                                If itemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLineRet.LinkedTxnLineID))
                                    sFields = sFields & ",LinkedTxnLineID"
                                    sValues = sValues & ",:LinkedTxnLineID"
                                End If

                                ' Fifteen custom columns, always listed and NULL when empty, under
                                ' the same rule as the header and expense inserts.
                                If itemLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemLineRet.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField1"
                                sValues = sValues & ",:CustomField1"

                                If itemLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemLineRet.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField2"
                                sValues = sValues & ",:CustomField2"

                                If itemLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemLineRet.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField3"
                                sValues = sValues & ",:CustomField3"

                                If itemLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemLineRet.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField4"
                                sValues = sValues & ",:CustomField4"

                                If itemLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemLineRet.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField5"
                                sValues = sValues & ",:CustomField5"

                                If itemLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemLineRet.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField6"
                                sValues = sValues & ",:CustomField6"

                                If itemLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemLineRet.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField7"
                                sValues = sValues & ",:CustomField7"

                                If itemLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemLineRet.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField8"
                                sValues = sValues & ",:CustomField8"

                                If itemLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemLineRet.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField9"
                                sValues = sValues & ",:CustomField9"

                                If itemLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemLineRet.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField10"
                                sValues = sValues & ",:CustomField10"

                                If itemLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemLineRet.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField11"
                                sValues = sValues & ",:CustomField11"

                                If itemLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemLineRet.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField12"
                                sValues = sValues & ",:CustomField12"

                                If itemLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemLineRet.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField13"
                                sValues = sValues & ",:CustomField13"

                                If itemLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemLineRet.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField14"
                                sValues = sValues & ",:CustomField14"

                                If itemLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemLineRet.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField15"
                                sValues = sValues & ",:CustomField15"

                                ' Item lines carry both PARENT_IDKEY and GroupPARENT_IDKEY. Each
                                ' is written only when non-empty, so a line with neither gets
                                ' neither column.
                                If itemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLineRet.PARENT_IDKEY))
                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",:PARENT_IDKEY"
                                End If

                                If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY))
                                    sFields = sFields & ",GroupPARENT_IDKEY"
                                    sValues = sValues & ",:GroupPARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number is written.
                                If itemLineRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemLineRet.SeqNum.ToString))
                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",:SeqNum"
                                End If

                                ' Final text for one item line. The column list varies with the
                                ' fields present, for example
                                ' TxnLineID,ItemRef_ListID,Quantity,CustomField1,...,CustomField15,SeqNum.
                                sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd1

                            End With

                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' On failure, the remaining item lines for this receipt are skipped and
                        ' the next receipt is processed. Rows deleted or inserted before the error
                        ' stay that way.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try
                Else
                    ' With no receipt-level item lines, only the delete runs.
                    DeleteChildRecordFromDB("itemlineret", receipt.TxnID)
                End If

            Next

            ' Group lines pass. For each group it writes the group row and then the group's own
            ' item lines, so this pass writes to two tables.
            For Each receipt In _itemReceiptList

                ' An empty group-line list only deletes the group lines stored earlier for this
                ' receipt.
                If receipt.itemGroupLineRetList.Count > 0 Then
                    ' One Try spans all of the receipt's groups and their nested lines, so an
                    ' error in any of them ends the whole receipt's group work.
                    Try
                        'Removed existing child records so that child records not found in the QB data if deleted in QB
                        'get removed from the db
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Clears the receipt's stored group rows before writing the incoming ones.
                        DeleteChildRecordFromDB("itemgrouplineret", receipt.TxnID)
                        ' ChildTableEvent and StatusEvent name this pass ItemGroupLine, while the
                        ' table written is itemgrouplineret.
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim itemGroupLineRecNo As Long = 0
                        For Each itemGroupLine In receipt.itemGroupLineRetList

                            itemGroupLineRecNo = itemGroupLineRecNo + 1

                            ' Progress counts group rows only. The nested item lines written below
                            ' do not raise ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(itemGroupLineRecNo, itemGroupLineRetCount)

                            sFields = ""
                            sValues = ""

                            sSQLCmd1 = "INSERT INTO itemgrouplineret ( "

                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()

                                ' Group row columns follow the same optional pattern, with
                                ' TxnLineID first and without a leading comma.
                                If itemGroupLine.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemGroupLine.TxnLineID))
                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & ":TxnLineID"
                                End If

                                If itemGroupLine.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemGroupLine.ItemRef_ListID))
                                    sFields = sFields & ",ItemRef_ListID"
                                    sValues = sValues & ",:ItemRef_ListID"
                                End If

                                If itemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemGroupLine.ItemRef_FullName))
                                    sFields = sFields & ",ItemRef_FullName"
                                    sValues = sValues & ",:ItemRef_FullName"
                                End If

                                ' The item group reference pair is written half by half, like the
                                ' item reference above it.
                                If itemGroupLine.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", itemGroupLine.ItemGroupRef_ListID))
                                    sFields = sFields & ",ItemGroupRef_ListID"
                                    sValues = sValues & ",:ItemGroupRef_ListID"
                                End If

                                If itemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", itemGroupLine.ItemGroupRef_FullName))
                                    sFields = sFields & ",ItemGroupRef_FullName"
                                    sValues = sValues & ",:ItemGroupRef_FullName"
                                End If

                                ' Desc goes to the Description column, as for item lines.
                                If itemGroupLine.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemGroupLine.Desc))
                                    sFields = sFields & ",Description"
                                    sValues = sValues & ",:Description"
                                End If

                                ' Quantity and TotalAmount are converted to decimals. A failure
                                ' stops this receipt's group pass.
                                If itemGroupLine.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemGroupLine.Quantity)))
                                    sFields = sFields & ",Quantity"
                                    sValues = sValues & ",:Quantity"
                                End If

                                If itemGroupLine.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemGroupLine.UnitOfMeasure))
                                    sFields = sFields & ",UnitOfMeasure"
                                    sValues = sValues & ",:UnitOfMeasure"
                                End If

                                If itemGroupLine.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(itemGroupLine.TotalAmount)))
                                    sFields = sFields & ",TotalAmount"
                                    sValues = sValues & ",:TotalAmount"
                                End If

                                ' All fifteen custom columns are listed, NULL when empty.
                                If itemGroupLine.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemGroupLine.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField1"
                                sValues = sValues & ",:CustomField1"

                                If itemGroupLine.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemGroupLine.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField2"
                                sValues = sValues & ",:CustomField2"

                                If itemGroupLine.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemGroupLine.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField3"
                                sValues = sValues & ",:CustomField3"

                                If itemGroupLine.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemGroupLine.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField4"
                                sValues = sValues & ",:CustomField4"

                                If itemGroupLine.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemGroupLine.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField5"
                                sValues = sValues & ",:CustomField5"

                                If itemGroupLine.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemGroupLine.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField6"
                                sValues = sValues & ",:CustomField6"

                                If itemGroupLine.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemGroupLine.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField7"
                                sValues = sValues & ",:CustomField7"

                                If itemGroupLine.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemGroupLine.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField8"
                                sValues = sValues & ",:CustomField8"

                                If itemGroupLine.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemGroupLine.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField9"
                                sValues = sValues & ",:CustomField9"

                                If itemGroupLine.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemGroupLine.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField10"
                                sValues = sValues & ",:CustomField10"

                                If itemGroupLine.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemGroupLine.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField11"
                                sValues = sValues & ",:CustomField11"

                                If itemGroupLine.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemGroupLine.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField12"
                                sValues = sValues & ",:CustomField12"

                                If itemGroupLine.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemGroupLine.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField13"
                                sValues = sValues & ",:CustomField13"

                                If itemGroupLine.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemGroupLine.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField14"
                                sValues = sValues & ",:CustomField14"

                                If itemGroupLine.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemGroupLine.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", System.Convert.DBNull))
                                End If
                                sFields = sFields & ",CustomField15"
                                sValues = sValues & ",:CustomField15"

                                If itemGroupLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemGroupLine.PARENT_IDKEY))
                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",:PARENT_IDKEY"
                                End If

                                ' SeqNum is left out only at -1 and is otherwise sent as text, as
                                ' in the other child tables.
                                If itemGroupLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemGroupLine.SeqNum.ToString))
                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",:SeqNum"
                                End If

                                ' Final text for the group row itself. Its nested lines follow
                                ' after it is inserted.
                                sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd1

                            End With

                            ' The group row is inserted before its nested lines are touched, so if
                            ' a nested line fails, the group row is already stored.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                            'Removed existing child records so that child records not found in the QB data if deleted in QB
                            'get removed from the db
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)

                            ' This group's nested item lines go to itemlineret in the order the
                            ' group's list holds them. An empty list inserts nothing after the
                            ' delete above.
                            For Each itemLineRet In itemGroupLine.itemLineRetList

                                ' Cleared so the nested line does not inherit the group row's
                                ' column list.
                                sFields = ""
                                sValues = ""

                                sSQLCmd1 = "INSERT INTO itemlineret ( "

                                ' Replaces the disposed group command. commandOracle now refers to
                                ' the nested line's command, which is what the Catch disposes if
                                ' this insert fails.
                                commandOracle = New OracleCommand()

                                With commandOracle
                                    .Parameters.Clear()

                                    ' The nested line is built exactly like a receipt-level item
                                    ' line, column for column, including the leading-comma rule.
                                    If itemLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", itemLineRet.TxnLineID))
                                        sFields = sFields & "TxnLineID"
                                        sValues = sValues & ":TxnLineID"
                                    End If

                                    If itemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLineRet.ItemRef_ListID))
                                        sFields = sFields & ",ItemRef_ListID"
                                        sValues = sValues & ",:ItemRef_ListID"
                                    End If

                                    If itemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLineRet.ItemRef_FullName))
                                        sFields = sFields & ",ItemRef_FullName"
                                        sValues = sValues & ",:ItemRef_FullName"
                                    End If

                                    If itemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID))
                                        sFields = sFields & ",SalesRepRef_ListID"
                                        sValues = sValues & ",:SalesRepRef_ListID"
                                    End If

                                    If itemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName))
                                        sFields = sFields & ",SalesRepRef_FullName"
                                        sValues = sValues & ",:SalesRepRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID))
                                        sFields = sFields & ",InvSiteRef_ListID"
                                        sValues = sValues & ",:InvSiteRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName))
                                        sFields = sFields & ",InvSiteRef_FullName"
                                        sValues = sValues & ",:InvSiteRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID))
                                        sFields = sFields & ",InvSiteLocRef_ListID"
                                        sValues = sValues & ",:InvSiteLocRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName))
                                        sFields = sFields & ",InvSiteLocRef_FullName"
                                        sValues = sValues & ",:InvSiteLocRef_FullName"
                                    End If

                                    If itemLineRet.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", itemLineRet.SerialNumber))
                                        sFields = sFields & ",SerialNumber"
                                        sValues = sValues & ",:SerialNumber"
                                    End If

                                    If itemLineRet.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", itemLineRet.LotNumber))
                                        sFields = sFields & ",LotNumber"
                                        sValues = sValues & ",:LotNumber"
                                    End If

                                    If itemLineRet.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", itemLineRet.Desc))
                                        sFields = sFields & ",Description"
                                        sValues = sValues & ",:Description"
                                    End If

                                    ' Quantity, Cost and Amount are converted to decimals here
                                    ' too, and a bad value ends the receipt's group pass.
                                    If itemLineRet.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLineRet.Quantity)))
                                        sFields = sFields & ",Quantity"
                                        sValues = sValues & ",:Quantity"
                                    End If

                                    If itemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLineRet.UnitOfMeasure))
                                        sFields = sFields & ",UnitOfMeasure"
                                        sValues = sValues & ",:UnitOfMeasure"
                                    End If

                                    If itemLineRet.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLineRet.Cost)))
                                        sFields = sFields & ",Cost"
                                        sValues = sValues & ",:Cost"
                                    End If

                                    If itemLineRet.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLineRet.Amount)))
                                        sFields = sFields & ",Amount"
                                        sValues = sValues & ",:Amount"
                                    End If

                                    If itemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLineRet.CustomerRef_ListID))
                                        sFields = sFields & ",CustomerRef_ListID"
                                        sValues = sValues & ",:CustomerRef_ListID"
                                    End If

                                    If itemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLineRet.CustomerRef_FullName))
                                        sFields = sFields & ",CustomerRef_FullName"
                                        sValues = sValues & ",:CustomerRef_FullName"
                                    End If

                                    If itemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLineRet.ClassRef_ListID))
                                        sFields = sFields & ",ClassRef_ListID"
                                        sValues = sValues & ",:ClassRef_ListID"
                                    End If

                                    If itemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLineRet.ClassRef_FullName))
                                        sFields = sFields & ",ClassRef_FullName"
                                        sValues = sValues & ",:ClassRef_FullName"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID))
                                        sFields = sFields & ",SalesTaxCodeRef_ListID"
                                        sValues = sValues & ",:SalesTaxCodeRef_ListID"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName))
                                        sFields = sFields & ",SalesTaxCodeRef_FullName"
                                        sValues = sValues & ",:SalesTaxCodeRef_FullName"
                                    End If

                                    If itemLineRet.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", itemLineRet.BillableStatus))
                                        sFields = sFields & ",BillableStatus"
                                        sValues = sValues & ",:BillableStatus"
                                    End If

                                    If itemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", itemLineRet.LinkedTxnID))
                                        sFields = sFields & ",LinkedTxnID"
                                        sValues = sValues & ",:LinkedTxnID"
                                    End If

                                    If itemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLineRet.LinkedTxnLineID))
                                        sFields = sFields & ",LinkedTxnLineID"
                                        sValues = sValues & ",:LinkedTxnLineID"
                                    End If

                                    ' Custom columns are always listed, with NULL for empty
                                    ' fields.
                                    If itemLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", itemLineRet.CustomField1))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField1", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField1"
                                    sValues = sValues & ",:CustomField1"

                                    If itemLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", itemLineRet.CustomField2))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField2", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField2"
                                    sValues = sValues & ",:CustomField2"

                                    If itemLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", itemLineRet.CustomField3))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField3", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField3"
                                    sValues = sValues & ",:CustomField3"

                                    If itemLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", itemLineRet.CustomField4))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField4", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField4"
                                    sValues = sValues & ",:CustomField4"

                                    If itemLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", itemLineRet.CustomField5))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField5", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField5"
                                    sValues = sValues & ",:CustomField5"

                                    If itemLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", itemLineRet.CustomField6))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField6", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField6"
                                    sValues = sValues & ",:CustomField6"

                                    If itemLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", itemLineRet.CustomField7))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField7", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField7"
                                    sValues = sValues & ",:CustomField7"

                                    If itemLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", itemLineRet.CustomField8))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField8", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField8"
                                    sValues = sValues & ",:CustomField8"

                                    If itemLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", itemLineRet.CustomField9))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField9", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField9"
                                    sValues = sValues & ",:CustomField9"

                                    If itemLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", itemLineRet.CustomField10))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField10", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField10"
                                    sValues = sValues & ",:CustomField10"

                                    If itemLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", itemLineRet.CustomField11))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField11", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField11"
                                    sValues = sValues & ",:CustomField11"

                                    If itemLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", itemLineRet.CustomField12))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField12", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField12"
                                    sValues = sValues & ",:CustomField12"

                                    If itemLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", itemLineRet.CustomField13))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField13", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField13"
                                    sValues = sValues & ",:CustomField13"

                                    If itemLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", itemLineRet.CustomField14))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField14", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField14"
                                    sValues = sValues & ",:CustomField14"

                                    If itemLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", itemLineRet.CustomField15))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField15", System.Convert.DBNull))
                                    End If
                                    sFields = sFields & ",CustomField15"
                                    sValues = sValues & ",:CustomField15"

                                    If itemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLineRet.PARENT_IDKEY))
                                        sFields = sFields & ",PARENT_IDKEY"
                                        sValues = sValues & ",:PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is written when present, as for
                                    ' receipt-level lines.
                                    If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY))
                                        sFields = sFields & ",GroupPARENT_IDKEY"
                                        sValues = sValues & ",:GroupPARENT_IDKEY"
                                    End If

                                    If itemLineRet.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", itemLineRet.SeqNum.ToString))
                                        sFields = sFields & ",SeqNum"
                                        sValues = sValues & ",:SeqNum"
                                    End If

                                    ' Final text for one nested item line.
                                    sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd1

                                End With

                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()

                            Next

                        Next

                        ' Clears the child table name after all of this receipt's groups, nested
                        ' lines included.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure anywhere in a group or its nested lines skips the rest of this
                        ' receipt's groups. The receipt's group rows were already deleted, so
                        ' groups after the failing one stay absent until a later run writes them.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
                    End Try
                Else
                    ' With no groups in the incoming receipt, only the group rows are deleted. The
                    ' delete of nested item lines keyed by a group's TxnLineID runs only for
                    ' groups present in the list.
                    DeleteChildRecordFromDB("itemgrouplineret", receipt.TxnID)
                End If

            Next

        End If

        ' Final pass, run whether or not child tables are populated: every receipt gets a row in
        ' items keyed by its TxnID. It goes over the full list, including receipts whose header
        ' statement failed in the first loop.
        For Each receipt In _itemReceiptList
            Try

                ' The status is raised before the cancel check, so the last message seen after a
                ' cancel still names this step.
                RaiseEvent StatusEvent("Sending to database: Item")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Any existing items row for this TxnID is deleted first, so repeated runs leave
                ' one row per receipt.
                DeleteListRecordFromDB("items", receipt.TxnID, False)

                sFields = ""
                sValues = ""

                ' A fresh column list is built for the items table with the same comma and
                ' placeholder scheme as the other inserts.
                sSQLCmd1 = "INSERT INTO items ( "

                commandOracle = New OracleCommand()

                With commandOracle
                    .Parameters.Clear()
                    ' The receipt's TxnID is stored in the ListID column of items.
                    If receipt.TxnID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", receipt.TxnID))
                        sFields = sFields & "ListID"
                        sValues = sValues & ":ListID"
                    End If

                    ' TableName is always written, with the value of TableNameDB, so every items
                    ' row written by this method carries that same value.
                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    sFields = sFields & ",TableName"
                    sValues = sValues & ",:TableName"

                    ' ExternalGUID is optional, as in the header row.
                    If receipt.ExternalGUID <> "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", receipt.ExternalGUID))
                        sFields = sFields & ",ExternalGUID"
                        sValues = sValues & ",:ExternalGUID"
                    End If

                    ' For a receipt with a TxnID and an ExternalGUID, the text is INSERT INTO
                    ' items ( ListID,TableName,ExternalGUID ) VALUES (
                    ' :ListID,:TableName,:ExternalGUID ).
                    sSQLCmd1 = sSQLCmd1 & sFields & " ) VALUES ( " & sValues & " )"

                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = sSQLCmd1

                End With

                ' The command is disposed after a successful insert, or in the Catch on failure.
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The error is logged with the receipt's TxnID and the statement text, and the
                ' loop goes on to the next receipt.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & receipt.TxnID & ". " & sSQLCmd1 & " " & ex.Message, gMyName, False)
                ' NewError receives the same TableNameQB as in the other passes, with its own
                ' message text for this step.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub
#End Region

End Class
