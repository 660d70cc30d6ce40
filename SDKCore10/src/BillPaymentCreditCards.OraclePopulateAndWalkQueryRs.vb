' Writes BillPaymentCreditCard records to the Oracle table billpaymentcreditcard and their
' applied-to lines to appliedtotxnret, and picks the record elements out of an XML response.
' OraclePopulate makes two passes over the same list. The first pass upserts each parent by TxnID,
' choosing UPDATE or INSERT from a COUNT query. The second pass writes each parent's child rows
' with fresh INSERTs. Both passes build the SQL text and its bind list side by side, including
' only fields whose string is non-empty. WalkBillPaymentCreditCardQueryRs loads the response text,
' finds the Query or Add response element, stores it in gResponseNode, and hands each
' BillPaymentCreditCardRet node to WalkBillPaymentCreditCardRet together with the caller's list.
' Progress, cancellation and failures flow through shared globals and events rather than return
' values.
Imports System.Xml
Imports Oracle.ManagedDataAccess.Client


#Region "Table: BillPaymentCreditCards"

Partial Public Class BillPaymentCreditCards


#Region "Oracle"
    ''' <summary>
    ''' Upserts every parent first, then handles children in a separate loop. A record whose write
    ''' throws inside its Try is logged through glog and NewError, and the loop moves on to the next
    ''' record. A true gCancel returns from either pass at once, and rows already written stay in
    ''' place.
    ''' </summary>
    Private Sub OraclePopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        Dim sCmd As String = ""
        Dim sCmdUpd As String = ""
        Dim sCmdField As String = ""
        Dim sCmdValues As String = ""
        ' Holds the row count from the existence check. It is set once here, outside the loop, so
        ' when the check below is skipped it keeps the previous record's count, or 0 if no check
        ' has run yet. That value then picks UPDATE or INSERT.
        Dim cnt As Object = 0
        ' Sum of child counts over parents whose first-pass Try got past the write. It is used
        ' only as the total passed to ChildRecordEvent in the second pass.
        Dim subTotalPop As Long = 0
        For Each dr In _billPaymentCreditCardList
            Try
                RaiseEvent StatusEvent("Sending to database: " & "BillPaymentCreditCard")
                ' Checked once per record before any SQL for it, so a record already under way
                ' when gCancel turns true is still finished.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' When none of these three conditions holds, no lookup is made. The record then
                ' follows cnt's current value, which is 0, and so INSERT, unless an earlier record
                ' ran the check.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    sCmd = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(sCmd, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                    cnt = commandOracle.ExecuteScalar
                End If
                ' cnt is an Object, so this comparison is late-bound on whatever numeric type
                ' ExecuteScalar returned. Any count above zero sends the record to the UPDATE
                ' branch.
                If cnt > 0 Then
                    'update
                    sCmdUpd = "UPDATE billpaymentcreditcard Set "
                    ' A new command for each record, so parameters from the previous record never
                    ' carry over; the Clear below acts on an empty collection.
                    commandOracle = New OracleCommand
                    ' OracleCommand binds by position unless BindByName is set, and it is not set
                    ' here. Each parameter must therefore be added in the order its placeholder
                    ' appears in the text, which is why each field adds its parameter and its SET
                    ' fragment together, and why TxnID is added last to match the trailing WHERE.
                    With commandOracle
                        .Parameters.Clear()
                        ' An empty source field adds no SET column, so the stored value is
                        ' kept rather than cleared.
                        If dr.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            ' TimeCreated is the only SET column written without a leading
                            ' comma. Every column after it is appended as ",Name=:Name", and
                            ' the comma left first when TimeCreated is empty is removed
                            ' before the WHERE is added.
                            sCmdUpd = sCmdUpd & "TimeCreated=:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture. Text it
                            ' cannot parse throws, the Catch logs it, and this record is neither
                            ' updated nor counted.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            sCmdUpd = sCmdUpd & ",TimeModified=:TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            sCmdUpd = sCmdUpd & ",EditSequence=:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                            sCmdUpd = sCmdUpd & ",TxnNumber=:TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID))
                            sCmdUpd = sCmdUpd & ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName))
                            sCmdUpd = sCmdUpd & ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", dr.APAccountRef_ListID))
                            sCmdUpd = sCmdUpd & ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", dr.APAccountRef_FullName))
                            sCmdUpd = sCmdUpd & ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            sCmdUpd = sCmdUpd & ",TxnDate=:TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID))
                            sCmdUpd = sCmdUpd & ",CreditCardAccountRef_ListID=:CreditCardAccountRef_ListID"
                        End If
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName))
                            sCmdUpd = sCmdUpd & ",CreditCardAccountRef_FullName=:CreditCardAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            ' Money and rate fields are bound as Decimal rather than text. For
                            ' example, "12.50" binds as 12.50 under a culture with a dot
                            ' separator, while unparseable text ends this record in the Catch.
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(dr.Amount)))
                            sCmdUpd = sCmdUpd & ",Amount=:Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                            sCmdUpd = sCmdUpd & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                            sCmdUpd = sCmdUpd & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                            sCmdUpd = sCmdUpd & ",ExchangeRate=:ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency)))
                            sCmdUpd = sCmdUpd & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                            sCmdUpd = sCmdUpd & ",RefNumber=:RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                            sCmdUpd = sCmdUpd & ",Memo=:Memo"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            sCmdUpd = sCmdUpd & ",ExternalGUID=:ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            sCmdUpd = sCmdUpd & ",UserData=:UserData"
                        End If
                        ' Example: with TimeCreated empty and only Memo set, the text "UPDATE
                        ' billpaymentcreditcard Set ,Memo=:Memo" becomes "UPDATE
                        ' billpaymentcreditcard Set Memo=:Memo".
                        sCmdUpd = sCmdUpd.Replace("Set ,", "Set ")
                        If dr.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                            sCmdUpd = sCmdUpd & " WHERE TxnID=:TxnID"
                        End If
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sCmdUpd
                    End With
                    commandOracle.ExecuteNonQuery()
                    ' Counted only after ExecuteNonQuery returns, so a statement that throws is
                    ' not counted; the number of rows actually affected is not checked.
                    gRowsUpdated += 1
                Else
                    'insert
                    sCmdField = ""
                    sCmdValues = ""
                    sCmdUpd = "INSERT INTO billpaymentcreditcard ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If dr.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                            sCmdField = sCmdField & "TxnID"
                            sCmdValues = sCmdValues & ":TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            sCmdField = sCmdField & ",TimeCreated"
                            sCmdValues = sCmdValues & ",:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            sCmdField = sCmdField & ",TimeModified"
                            sCmdValues = sCmdValues & ",:TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                            sCmdField = sCmdField & ",EditSequence"
                            sCmdValues = sCmdValues & ",:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                            sCmdField = sCmdField & ",TxnNumber"
                            sCmdValues = sCmdValues & ",:TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID))
                            sCmdField = sCmdField & ",PayeeEntityRef_ListID"
                            sCmdValues = sCmdValues & ",:PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName))
                            sCmdField = sCmdField & ",PayeeEntityRef_FullName"
                            sCmdValues = sCmdValues & ",:PayeeEntityRef_FullName"
                        End If
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", dr.APAccountRef_ListID))
                            sCmdField = sCmdField & ",APAccountRef_ListID"
                            sCmdValues = sCmdValues & ",:APAccountRef_ListID"
                        End If
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", dr.APAccountRef_FullName))
                            sCmdField = sCmdField & ",APAccountRef_FullName"
                            sCmdValues = sCmdValues & ",:APAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            sCmdField = sCmdField & ",TxnDate"
                            sCmdValues = sCmdValues & ",:TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID))
                            sCmdField = sCmdField & ",CreditCardAccountRef_ListID"
                            sCmdValues = sCmdValues & ",:CreditCardAccountRef_ListID"
                        End If
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName))
                            sCmdField = sCmdField & ",CreditCardAccountRef_FullName"
                            sCmdValues = sCmdValues & ",:CreditCardAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(dr.Amount)))
                            sCmdField = sCmdField & ",Amount"
                            sCmdValues = sCmdValues & ",:Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                            sCmdField = sCmdField & ",CurrencyRef_ListID"
                            sCmdValues = sCmdValues & ",:CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                            sCmdField = sCmdField & ",CurrencyRef_FullName"
                            sCmdValues = sCmdValues & ",:CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                            sCmdField = sCmdField & ",ExchangeRate"
                            sCmdValues = sCmdValues & ",:ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency)))
                            sCmdField = sCmdField & ",AmountInHomeCurrency"
                            sCmdValues = sCmdValues & ",:AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                            sCmdField = sCmdField & ",RefNumber"
                            sCmdValues = sCmdValues & ",:RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                            sCmdField = sCmdField & ",Memo"
                            sCmdValues = sCmdValues & ",:Memo"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                            sCmdField = sCmdField & ",ExternalGUID"
                            sCmdValues = sCmdValues & ",:ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                            sCmdField = sCmdField & ",UserData"
                            sCmdValues = sCmdValues & ",:UserData"
                        End If
                        ' Example: with only TxnID and Amount set, this yields "INSERT INTO
                        ' billpaymentcreditcard ( TxnID,Amount ) VALUES ( :TxnID,:Amount )", with
                        ' the two parameters added in that order.
                        sCmdUpd = sCmdUpd + sCmdField + " ) VALUES ( " + sCmdValues + " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sCmdUpd
                    End With
                    commandOracle.ExecuteNonQuery()
                    gRowsAdded += 1
                End If

                ' Reports progress as rows added plus rows updated, out of gtotalRecord. Records
                ' that threw never reach this call, so the first number can end below the second.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Adds this parent's child count only when its write got this far; the running sum
                ' serves as the total in ChildRecordEvent.
                subTotalPop += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' The log line includes the SQL text held in sCmdUpd. If the throw came before
                ' this record's text was built, for example during the COUNT query, sCmdUpd still
                ' holds the previous record's statement.
                glog.LogEntry(gError, "Error Populating Oracle  db. " & "TxnID:" & dr.TxnID & ". " & sCmdUpd & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, dr.TxnID)

            End Try
        Next

        ' Runs only after every parent has been attempted, so child inserts do not interleave with
        ' parent writes within this method.
        For Each dr In _billPaymentCreditCardList
            ' Insert into AppliedToTxnRetList 
            If gSupportSubTablesPopulate Then
                ' Parents with an empty child list are passed over, and no child-table call is
                ' made for them.
                If dr.appliedToTxnRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' Child rows are written below only by INSERT, never by UPDATE, and this call
                    ' with the parent's TxnID runs once per parent before those inserts. It sits
                    ' outside any Try, so an exception from it leaves this method.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: " & "AppliedToTxnRet")

                    ' Restarts at 0 for each parent. Example: two parents with 3 and 2 children,
                    ' both past the first-pass write, give subTotalPop = 5, so ChildRecordEvent
                    ' reports 1 to 3 of 5 and then 1 to 2 of 5.
                    Dim subTotalCntr As Long = 0

                    For Each dr1 In dr.appliedToTxnRetList
                        Try
                            subTotalCntr += 1
                            RaiseEvent ChildRecordEvent(CInt(subTotalCntr), CInt(subTotalPop))

                            sCmdField = ""
                            sCmdValues = ""
                            ' Same parallel-list construction as the parent INSERT, with the
                            ' child's own TxnID as the first column.
                            sCmdUpd = "INSERT INTO appliedtotxnret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If dr1.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", dr1.TxnID))
                                    sCmdField = sCmdField & "TxnID"
                                    sCmdValues = sCmdValues & ":TxnID"
                                End If
                                If dr1.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", dr1.TxnType))
                                    sCmdField = sCmdField & ",TxnType"
                                    sCmdValues = sCmdValues & ",:TxnType"
                                End If
                                If dr1.TxnDate <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr1.TxnDate)))
                                    sCmdField = sCmdField & ",TxnDate"
                                    sCmdValues = sCmdValues & ",:TxnDate"
                                End If
                                If dr1.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", dr1.RefNumber))
                                    sCmdField = sCmdField & ",RefNumber"
                                    sCmdValues = sCmdValues & ",:RefNumber"
                                End If
                                If dr1.BalanceRemaining <> "" Then
                                    .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(dr1.BalanceRemaining)))
                                    sCmdField = sCmdField & ",BalanceRemaining"
                                    sCmdValues = sCmdValues & ",:BalanceRemaining"
                                End If
                                If dr1.CreditRemaining <> "" Then
                                    .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(dr1.CreditRemaining)))
                                    sCmdField = sCmdField & ",CreditRemaining"
                                    sCmdValues = sCmdValues & ",:CreditRemaining"
                                End If
                                If dr1.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(dr1.CreditRemainingInHomeCurrency)))
                                    sCmdField = sCmdField & ",CreditRemainingInHomeCurrency"
                                    sCmdValues = sCmdValues & ",:CreditRemainingInHomeCurrency"
                                End If
                                If dr1.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.Add(New OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(dr1.RefundAmountInHomeCurrency)))
                                    sCmdField = sCmdField & ",RefundAmountInHomeCurrency"
                                    sCmdValues = sCmdValues & ",:RefundAmountInHomeCurrency"
                                End If
                                If dr1.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(dr1.Amount)))
                                    sCmdField = sCmdField & ",Amount"
                                    sCmdValues = sCmdValues & ",:Amount"
                                End If
                                If dr1.DiscountAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("DiscountAmount", Convert.ToDecimal(dr1.DiscountAmount)))
                                    sCmdField = sCmdField & ",DiscountAmount"
                                    sCmdValues = sCmdValues & ",:DiscountAmount"
                                End If
                                If dr1.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("DiscountAccountRef_ListID", dr1.DiscountAccountRef_ListID))
                                    sCmdField = sCmdField & ",DiscountAccountRef_ListID"
                                    sCmdValues = sCmdValues & ",:DiscountAccountRef_ListID"
                                End If
                                If dr1.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("DiscountAccountRef_FullName", dr1.DiscountAccountRef_FullName))
                                    sCmdField = sCmdField & ",DiscountAccountRef_FullName"
                                    sCmdValues = sCmdValues & ",:DiscountAccountRef_FullName"
                                End If
                                If dr1.DiscountClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("DiscountClassRef_ListID", dr1.DiscountClassRef_ListID))
                                    sCmdField = sCmdField & ",DiscountClassRef_ListID"
                                    sCmdValues = sCmdValues & ",:DiscountClassRef_ListID"
                                End If
                                If dr1.DiscountClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("DiscountClassRef_FullName", dr1.DiscountClassRef_FullName))
                                    sCmdField = sCmdField & ",DiscountClassRef_FullName"
                                    sCmdValues = sCmdValues & ",:DiscountClassRef_FullName"
                                End If
                                ' Taken from the child object as parsed; the parent's TxnID is not
                                ' written into it here.
                                If dr1.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", dr1.PARENT_IDKEY))
                                    sCmdField = sCmdField & ",PARENT_IDKEY"
                                    sCmdValues = sCmdValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number, and the column is then left out.
                                ' Any other value is bound as its string form; for example, 2
                                ' binds as "2".
                                If dr1.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", dr1.SeqNum.ToString))
                                    sCmdField = sCmdField & ",SeqNum"
                                    sCmdValues = sCmdValues & ",:SeqNum"
                                End If
                                sCmdUpd = sCmdUpd + sCmdField + " ) VALUES ( " + sCmdValues + " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sCmdUpd
                            End With
                            ' Each child is inserted on its own. A throw is logged with the
                            ' child's TxnID, not the parent's, and the loop continues with the
                            ' next child.
                            commandOracle.ExecuteNonQuery()

                        Catch ex As Exception
                            glog.LogEntry(gError, "Error Populating Oracle  db. " & "TxnID:" & dr1.TxnID & ". " & sCmdUpd & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Oracle  db", ex.Message, dr1.TxnID)

                        End Try
                    Next
                    ' The empty name ends the child-table reporting started by
                    ' ChildTableEvent("AppliedToTxnRet") for this parent.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next
    End Sub
#End Region

#Region "BillPaymentCreditCardQueryRs"

    ''' <summary>
    ''' A non-empty _Response is parsed in place of the shared gResponse, and _AddRs selects the Add
    ''' response element instead of the Query one. Load and walk errors are caught here, logged, and
    ''' recorded through NewError with an empty id, so the caller sees no exception.
    ''' </summary>
    Private Sub WalkBillPaymentCreditCardQueryRs(ByVal _billPaymentCreditCardList As List(Of BillPaymentCreditCard), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try

            If gCancel Then Return

            Dim xmlDoc As XmlDocument = New XmlDocument
            ' With no resolver, external DTDs or entities referenced in the response are not
            ' fetched while the text loads.
            xmlDoc.XmlResolver = Nothing
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim xmlNodeLst As XmlNodeList
            If _AddRs Then
                xmlNodeLst = xmlDoc.GetElementsByTagName("BillPaymentCreditCardAddRs")
            Else
                xmlNodeLst = xmlDoc.GetElementsByTagName("BillPaymentCreditCardQueryRs")
            End If

            ' Only the first matching response element is used, and it is kept in the shared
            ' gResponseNode. With no match the method ends without walking anything.
            If xmlNodeLst.Count > 0 Then
                gResponseNode = xmlNodeLst.Item(0)

                ' A negative status code skips the walk. Text in gStatusCode that is not an
                ' integer makes Convert.ToInt32 throw into the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' The leading // makes this XPath search from the document root rather than
                    ' only below gResponseNode, so every BillPaymentCreditCardRet in the loaded
                    ' response is selected.
                    Dim tmpList As XmlNodeList = gResponseNode.SelectNodes("//BillPaymentCreditCardRet")
                    For i As Integer = 0 To tmpList.Count - 1
                        ' Checked before each node, so a cancel ends the walk after the nodes
                        ' already handed to WalkBillPaymentCreditCardRet.
                        If gCancel Then Return
                        Dim nodeLst As XmlNode = tmpList.Item(i)
                        WalkBillPaymentCreditCardRet(nodeLst, _billPaymentCreditCardList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing BillPaymentCreditCard Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkBillPaymentCreditCardQueryRs", ex.Message, "")

        End Try
    End Sub

#End Region


End Class
#End Region
