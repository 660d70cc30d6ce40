''' <summary>
''' Holds one cash-back line as string fields, filled from a database row and then written as a
''' CashBackInfoAdd or CashBackInfoMod XML aggregate through the shared gXmlBuilder. Before an add
''' is built, CheckBeforeSend_AddRq appends a message to the caller's string when no account
''' reference is set. Each method catches its own errors, logs them and passes them to NewError
''' instead of rethrowing, so a failed step can leave fields or XML half written. PARENT_IDKEY and
''' SeqNum are read from the row but never written to XML.
''' </summary>
Public Class CashBackInfoRet
    Public Const TableNameQB As String = "CashBackInfoRet"
    Public Const TableNameDB As String = "cashbackinforet"

    Public TxnLineID As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public Memo As String = ""
    Public Amount As String = ""

    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' Stays -1 when the row's SeqNum is DBNull.
    ''' </summary>
    Public SeqNum As Int32 = -1

    ''' <summary>
    ''' Columns are read by name in order. A missing column throws into the outer Catch, so the
    ''' assignments after it are skipped and those fields keep their earlier values.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            Try
                ' This has its own Try, so a value that does not parse, such as "abc", is only
                ' logged. SeqNum keeps its previous value, and NewError is not called.
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Int32.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CashBackInfoRet", gMyName)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try

    End Sub

    '--------------------------------------------------------------------------------
    ' Check Mandatory Fields Before Sending CashBackInfoAdd XML
    '--------------------------------------------------------------------------------
    Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            ' BeforeSend is appended to, not reset, so text already in the caller's string is kept
            ' in front of this message.
            If AccountRef_ListID = "" And AccountRef_FullName = "" Then
                BeforeSend &= "To add a " & TableNameQB & ", you need to enter a AccountRef ListID or FullName."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CashBackInfoRet", gMyName)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empty fields are left out rather than sent blank. Amount goes through Decimal.Parse, so a
    ''' non-numeric Amount throws after CashBackInfoAdd is opened, and EndAggregate for it is never
    ''' reached.
    ''' </summary>
    Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("CashBackInfoAdd")
                '-------------------------------- ACCOUNTREF
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    ' ListID takes priority: when both are set, only ListID is written. FullName
                    ' is sent only when ListID is empty.
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                '-------------------------------- MEMO
                If Memo <> "" Then .CreateElement("Memo", Memo)
                '-------------------------------- AMOUNT
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                .EndAggregate("CashBackInfoAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CashBackInfoRet", gMyName)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same element layout and omission rules as BuildXml_AddRq, under CashBackInfoMod.
    ''' TxnLineID is not written, so this aggregate carries only the account, memo and amount.
    ''' </summary>
    Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("CashBackInfoMod")
                '-------------------------------- ACCOUNTREF
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                '-------------------------------- MEMO
                If Memo <> "" Then .CreateElement("Memo", Memo)
                '-------------------------------- AMOUNT
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                .EndAggregate("CashBackInfoMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CashBackInfoRet", gMyName)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message)
        End Try
    End Sub

End Class
