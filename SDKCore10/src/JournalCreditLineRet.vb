''' <summary>
''' Holds one credit line of a journal entry as plain strings, filled from a database row and turned
''' into XML request fragments. SetDataFromDB copies each column into the matching field and maps
''' DBNull to an empty string, and everywhere else an empty string means "not set". The
''' CheckBeforeSend methods append validation text to a string the caller passes in. The BuildXml
''' methods write elements into the shared gXmlBuilder and skip empty fields, so they must run
''' inside an aggregate the caller has already opened. Each method catches its own exceptions, logs
''' them through glog and records them with NewError instead of rethrowing.
''' </summary>
Public Class JournalCreditLineRet
    ''' <summary>
    ''' Used as the element name for an add line, and as the source name both XML builders pass to
    ''' NewError.
    ''' </summary>
    Public Const TableNameQB As String = "JournalCreditLine"
    Public Const TableNameDB As String = "journalcreditlineret"

    ''' <summary>
    ''' Written only by BuildXml_ModRq and required only by CheckBeforeSend_ModRq; the add path
    ''' ignores it.
    ''' </summary>
    Public TxnLineID As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    ''' <summary>
    ''' Kept as text and parsed with Decimal.Parse only when XML is built, so a non-numeric value
    ''' raises an exception inside a builder rather than at load time.
    ''' </summary>
    Public Amount As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' Loaded by SetDataFromDB but written by neither XML builder.
    ''' </summary>
    Public IsAdjustment As String = ""
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' Loaded by SetDataFromDB but not written to either request.
    ''' </summary>
    Public PARENT_IDKEY As String = ""

    ''' <summary>
    ''' Accepts any object that can be indexed by column name, resolved through late binding, so
    ''' every column named below must exist on the row. A missing column, or a value that cannot
    ''' convert to String, throws. Fields assigned before the failure keep their new values, and
    ''' later fields keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' DBNull becomes "", so the builders, which test for "", treat a null column as an
            ' omitted element.
            If IsDBNull(dr("TxnLineID")) = True Then
                Me.TxnLineID = ""
            Else
                Me.TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("AccountRef_ListID")) = True Then
                Me.AccountRef_ListID = ""
            Else
                Me.AccountRef_ListID = dr("AccountRef_ListID")
            End If
            If IsDBNull(dr("AccountRef_FullName")) = True Then
                Me.AccountRef_FullName = ""
            Else
                Me.AccountRef_FullName = dr("AccountRef_FullName")
            End If
            If IsDBNull(dr("Amount")) = True Then
                Me.Amount = ""
            Else
                Me.Amount = dr("Amount")
            End If
            If IsDBNull(dr("Memo")) = True Then
                Me.Memo = ""
            Else
                Me.Memo = dr("Memo")
            End If
            If IsDBNull(dr("IsAdjustment")) = True Then
                Me.IsAdjustment = ""
            Else
                Me.IsAdjustment = dr("IsAdjustment")
            End If
            If IsDBNull(dr("EntityRef_ListID")) = True Then
                Me.EntityRef_ListID = ""
            Else
                Me.EntityRef_ListID = dr("EntityRef_ListID")
            End If
            If IsDBNull(dr("EntityRef_FullName")) = True Then
                Me.EntityRef_FullName = ""
            Else
                Me.EntityRef_FullName = dr("EntityRef_FullName")
            End If
            If IsDBNull(dr("ClassRef_ListID")) = True Then
                Me.ClassRef_ListID = ""
            Else
                Me.ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) = True Then
                Me.ClassRef_FullName = ""
            Else
                Me.ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) = True Then
                Me.ItemSalesTaxRef_ListID = ""
            Else
                Me.ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) = True Then
                Me.ItemSalesTaxRef_FullName = ""
            Else
                Me.ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If
            If IsDBNull(dr("BillableStatus")) = True Then
                Me.BillableStatus = ""
            Else
                Me.BillableStatus = dr("BillableStatus")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
        Catch ex As Exception
            ' The exception is logged and reported, not rethrown, so the caller is left with a
            ' partly filled object and no exception.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. " & "JournalCreditLineRet", gMyName, False)
            NewError("JournalCreditLineRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Contains no checks, so BeforeSend comes back unchanged whatever the field values are.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. " & "JournalCreditLineRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError("JournalCreditLineRet", "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' Messages are appended rather than assigned, so text added by other checks sharing
            ' BeforeSend is kept. Without a TxnLineID, BuildXml_ModRq would omit that element
            ' entirely.
            If Me.TxnLineID = "" Then
                BeforeSend &= "To update a JournalCreditLineRet, you need to enter a TxnLineID."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. " & "JournalCreditLineRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError("JournalCreditLineRet", "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes into the shared gXmlBuilder, so the caller must already have opened the enclosing
    ''' request aggregate. The order of the steps below is the order of the elements in the request.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "")
                ' A reference aggregate is written only when at least one of its two fields is
                ' set, and inside it ListID takes precedence. For example, ListID "A1" with
                ' FullName "Sales" yields only <ListID>A1</ListID>, while FullName "Sales" alone
                ' yields <FullName>Sales</FullName>.
                If Me.AccountRef_ListID = "" And Me.AccountRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If Me.AccountRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.AccountRef_ListID)
                    End If
                    If Me.AccountRef_FullName <> "" And Me.AccountRef_ListID = "" Then
                        .CreateElement("FullName", Me.AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If
                ' Every minus sign is removed and the rest trimmed, so the amount is written
                ' unsigned. For example, "-12.50" becomes "12.50", and "- 5" becomes " 5" and then
                ' "5". Me.Amount itself is overwritten, so the field stays unsigned after this
                ' call.
                If Me.Amount.Contains("-") Then
                    Me.Amount = Me.Amount.Replace("-", "")
                    Me.Amount = Me.Amount.Trim()
                End If
                If Me.Amount = "" Then
                Else
                    ' Decimal.Parse follows the current culture. A non-numeric Amount throws here
                    ' and jumps to the handler before the EndAggregate for TableNameQB runs.
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Me.Amount)))
                End If
                If Me.Memo = "" Then
                Else
                    .CreateElement("Memo", Me.Memo)
                End If
                ' EntityRef, ClassRef and ItemSalesTaxRef follow the same rules as AccountRef:
                ' written only when a field is set, with ListID first.
                If Me.EntityRef_ListID = "" And Me.EntityRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If Me.EntityRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.EntityRef_ListID)
                    End If
                    If Me.EntityRef_FullName <> "" And Me.EntityRef_ListID = "" Then
                        .CreateElement("FullName", Me.EntityRef_FullName)
                    End If
                    .EndAggregate("EntityRef")
                End If
                If Me.ClassRef_ListID = "" And Me.ClassRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If Me.ClassRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.ClassRef_ListID)
                    End If
                    If Me.ClassRef_FullName <> "" And Me.ClassRef_ListID = "" Then
                        .CreateElement("FullName", Me.ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If
                If Me.ItemSalesTaxRef_ListID = "" And Me.ItemSalesTaxRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If Me.ItemSalesTaxRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.ItemSalesTaxRef_ListID)
                    End If
                    If Me.ItemSalesTaxRef_FullName <> "" And Me.ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If Me.BillableStatus = "" Then
                Else
                    .CreateElement("BillableStatus", Me.BillableStatus)
                End If
                ' The name must match the one opened at the start so the builder closes the same
                ' aggregate.
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. " & "JournalCreditLine", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the modify form of the same line. Unlike the add form, it is wrapped in
    ''' JournalLineMod and starts with TxnLineID and a fixed JournalLineType. After that it repeats
    ''' the add body field for field.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("JournalLineMod", "", "", "")
                If Me.TxnLineID = "" Then
                Else
                    .CreateElement("TxnLineID", Me.TxnLineID)
                End If
                ' Always "Credit", because the JournalLineMod element name does not say which side
                ' the line is on; this value is what marks it as a credit.
                .CreateElement("JournalLineType", "Credit")
                If Me.AccountRef_ListID = "" And Me.AccountRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If Me.AccountRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.AccountRef_ListID)
                    End If
                    If Me.AccountRef_FullName <> "" And Me.AccountRef_ListID = "" Then
                        .CreateElement("FullName", Me.AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If
                ' Same sign stripping as in BuildXml_AddRq, and it also rewrites Me.Amount.
                ' Calling both builders on one object gives the same Amount in each, because the
                ' second call finds no minus sign left.
                If Me.Amount.Contains("-") Then
                    Me.Amount = Me.Amount.Replace("-", "")
                    Me.Amount = Me.Amount.Trim()
                End If
                If Me.Amount = "" Then
                Else
                    .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Me.Amount)))
                End If
                If Me.Memo = "" Then
                Else
                    .CreateElement("Memo", Me.Memo)
                End If
                If Me.EntityRef_ListID = "" And Me.EntityRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("EntityRef", "", "", "")
                    If Me.EntityRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.EntityRef_ListID)
                    End If
                    If Me.EntityRef_FullName <> "" And Me.EntityRef_ListID = "" Then
                        .CreateElement("FullName", Me.EntityRef_FullName)
                    End If
                    .EndAggregate("EntityRef")
                End If
                If Me.ClassRef_ListID = "" And Me.ClassRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If Me.ClassRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.ClassRef_ListID)
                    End If
                    If Me.ClassRef_FullName <> "" And Me.ClassRef_ListID = "" Then
                        .CreateElement("FullName", Me.ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If
                If Me.ItemSalesTaxRef_ListID = "" And Me.ItemSalesTaxRef_FullName = "" Then
                Else
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If Me.ItemSalesTaxRef_ListID = "" Then
                    Else
                        .CreateElement("ListID", Me.ItemSalesTaxRef_ListID)
                    End If
                    If Me.ItemSalesTaxRef_FullName <> "" And Me.ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If Me.BillableStatus = "" Then
                Else
                    .CreateElement("BillableStatus", Me.BillableStatus)
                End If
                ' Closes JournalLineMod, not TableNameQB, to match the aggregate opened at the top
                ' of this method.
                .EndAggregate("JournalLineMod")
            End With
        Catch ex As Exception
            ' Errors are reported with TableNameQB as the source name, the same as in the add
            ' builder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. " & "JournalCreditLine", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
End Class
