''' <summary>
''' Carries one deposit line between a database row and a QB request written as XML. SetDataFromDB
''' fills the public fields from a row, turning null columns into empty strings and a null SeqNum
''' into -1. Before sending, the CheckBeforeSend methods append any missing-field message to a
''' caller's string. The BuildXml methods then write a DepositLineAdd or DepositLineMod aggregate
''' into the shared gXmlBuilder, skipping every empty field. Failures in each method are logged
''' through glog and recorded with NewError instead of being thrown.
''' </summary>
Public Class DepositLineRet
    ''' <summary>
    ''' Passed to NewError as the source name for every error this class records.
    ''' </summary>
    Public Const TableNameQB As String = "DepositLineRet"
    Public Const TableNameDB As String = "depositlineret"

    ''' <summary>
    ''' Every field starts as an empty string, which all methods here treat as not set; Amount stays
    ''' text until a builder parses it.
    ''' </summary>
    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnLineID As String = ""
    Public PaymentTxnLineID As String = ""
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public Memo As String = ""
    Public CheckNumber As String = ""
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""

    'derived or unavailalable fields: 
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' PARENT_IDKEY and SeqNum are read from the database but written by neither XML builder;
    ''' SeqNum uses -1 for no value, both initially and when its column is null.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Columns are looked up by name on the late-bound row, so every name below must exist in the
    ''' result set; a failed lookup or conversion jumps to the outer handler, and the fields after
    ''' it keep their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)   'deposit
        Try
            'dataresader starts with <TableName> otherwise include a table name in the function
            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If

            If IsDBNull(dr("TxnType")) = True Then
                TxnType = ""
            Else
                TxnType = dr("TxnType")
            End If

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If

            If IsDBNull(dr("PaymentTxnLineID")) = True Then
                PaymentTxnLineID = ""
            Else
                PaymentTxnLineID = dr("PaymentTxnLineID")
            End If


            If IsDBNull(dr("EntityRef_ListID")) = True Then
                EntityRef_ListID = ""
            Else
                EntityRef_ListID = dr("EntityRef_ListID")
            End If

            If IsDBNull(dr("EntityRef_FullName")) = True Then
                EntityRef_FullName = ""
            Else
                EntityRef_FullName = dr("EntityRef_FullName")
            End If

            If IsDBNull(dr("AccountRef_ListID")) = True Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If

            If IsDBNull(dr("AccountRef_FullName")) = True Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
            End If

            If IsDBNull(dr("Memo")) = True Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If

            If IsDBNull(dr("CheckNumber")) = True Then
                CheckNumber = ""
            Else
                CheckNumber = dr("CheckNumber")
            End If

            If IsDBNull(dr("PaymentMethodRef_ListID")) = True Then
                PaymentMethodRef_ListID = ""
            Else
                PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            End If

            If IsDBNull(dr("PaymentMethodRef_FullName")) = True Then
                PaymentMethodRef_FullName = ""
            Else
                PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
            End If

            If IsDBNull(dr("ClassRef_ListID")) = True Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) = True Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If


            ' Amount is kept as the text the row holds and is only checked as a number when a
            ' builder calls Decimal.Parse on it.
            If IsDBNull(dr("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If




            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' The inner handler only logs a bad SeqNum and lets the method finish; SeqNum then
            ' keeps its prior value, which is -1 on a fresh object. For example, "7" parses to 7,
            ' while "7.0" makes Integer.Parse throw.
            Try 'in case someone types in a bad number from QB
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Reached by any failure reading the fields above; the error is both logged and
            ' registered with NewError under this class's table name.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub


    ''' <summary>
    ''' Appends to BeforeSend instead of replacing it, so one string can gather problems from
    ''' several checks. The add passes when TxnID is set or either AccountRef field is set; for
    ''' example, empty TxnID, empty AccountRef_ListID and AccountRef_FullName "Checking" passes.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            'add check to see if all required fields are entered
            'TxnID should always use UseTxnID 
            If TxnID = "" And (AccountRef_ListID = "" And AccountRef_FullName = "") Then
                BeforeSend = BeforeSend & "To add a DepositLineRet, you need to enter either PaymentTxnID or (AccountRef ListID or FullName)."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DepositLineRet", gMyName, False)
            ' Exception text is added to BeforeSend as well, so a check that fails still leaves
            ' text in BeforeSend.
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Only TxnLineID is required for a modify, because BuildXml_ModRq names the line to change by
    ''' that element.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            'add check to see if all required fields are entered
            'TxnID should always use UseTxnID 
            If TxnLineID = "" Then
                BeforeSend = BeforeSend & "To update a DepositLineRet, you need to enter TxnLineID."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. DepositLineRet", gMyName, False)
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a DepositLineAdd aggregate into the shared gXmlBuilder; the order of calls here is
    ''' the order of child elements in the output, and an empty field is left out entirely.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            '<DepositLineAdd>
            With gXmlBuilder
                .OpenAggregateOnly("DepositLineAdd", "", "", "")

                'required if using PaymentTxnID
                If (EntityRef_ListID <> "" Or EntityRef_FullName <> "") Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If

                If (AccountRef_ListID <> "" Or AccountRef_FullName <> "") Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If


                If Memo <> "" Then .CreateElement("Memo", Memo)
                If CheckNumber <> "" Then .CreateElement("CheckNumber", CheckNumber)

                If (PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "") Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If

                If (ClassRef_ListID <> "" Or ClassRef_FullName <> "") Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                ' Decimal.Parse runs only for non-empty text; a value such as "abc" throws here
                ' and is handled by the catch below, the same as any builder failure.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                .EndAggregate("DepositLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same element layout as BuildXml_AddRq, but inside DepositLineMod and led by TxnLineID to
    ''' name the line being changed; TxnID, TxnType, PaymentTxnLineID and the derived fields are
    ''' written by neither builder.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            '<DepositLineMod>
            With gXmlBuilder
                .OpenAggregateOnly("DepositLineMod", "", "", "")

                ' An empty TxnLineID just omits the element; CheckBeforeSend_ModRq is what reports
                ' it as missing.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)

                If (EntityRef_ListID <> "" Or EntityRef_FullName <> "") Then
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If EntityRef_ListID <> "" Then .CreateElement("ListID", EntityRef_ListID)
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then .CreateElement("FullName", EntityRef_FullName)
                    .EndAggregate("EntityRef")
                End If

                If (AccountRef_ListID <> "" Or AccountRef_FullName <> "") Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If


                If Memo <> "" Then .CreateElement("Memo", Memo)
                If CheckNumber <> "" Then .CreateElement("CheckNumber", CheckNumber)

                If (PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "") Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If

                If (ClassRef_ListID <> "" Or ClassRef_FullName <> "") Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                ' Empty fields are omitted here too, so a modify only sends the fields that hold
                ' text.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))

                .EndAggregate("DepositLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
End Class
