''' <summary>
''' Holds one expense line as string fields, fills them from a database row, and turns them into the
''' XML for a modify or add request. SetDataFromDB copies columns by name, mapping database nulls to
''' empty strings and SeqNum to -1. CheckBeforeSend_ModRq only checks that TxnLineID is present.
''' BuildXml_ModRq and BuildXml_AddRq return nothing and write their elements through the shared
''' gXmlBuilder. Empty strings mean "not set": both builders skip every empty field. The custom
''' fields, PARENT_IDKEY and SeqNum are loaded but never written to XML.
''' </summary>
Public Class ExpenseLineRet

    ''' <summary>
    ''' Name passed as the first argument to NewError from every outer Catch in this class, along
    ''' with the method name.
    ''' </summary>
    Public Const TableNameQB As String = "ExpenseLineRet"
    Public Const TableNameDB As String = "expenselineret" '***** Populate the database table name here


    '----------------------------------------------------------------------------------------------------------
    ' Properties
    '----------------------------------------------------------------------------------------------------------

    Public TxnLineID As String = "" '* required

    ''' <summary>
    ''' Each reference is a ListID/FullName pair; when both are set, the XML builders send only the
    ''' ListID and drop the FullName.
    ''' </summary>
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""

    ''' <summary>
    ''' Kept as text; the builders parse it with Decimal.Parse only when it is non-empty, so a
    ''' non-numeric value fails when the XML is built, not when it is loaded.
    ''' </summary>
    Public Amount As String = ""

    Public Memo As String = ""

    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""

    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""

    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""

    Public BillableStatus As String = ""

    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""

    'Data Extensions
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""

    '---------------------------db keys-----------------------------------------
    Public PARENT_IDKEY As String = ""
    '***** Do not include IDKEY, or TimeCreated, or TimeModified. Those are automatically populated in the database
    '--------------------------------------------------------------------------

    Public SeqNum As Integer = -1
    '----------------------------------------------------------------------------------------------------------
    ' Methods
    '----------------------------------------------------------------------------------------------------------

    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Copies each column of dr into the field of the same name, with DBNull becoming an empty
        ' string. dr is late-bound, so any object indexable by column name works, and non-null
        ' values are converted to String implicitly. One outer Try covers the whole method: if a
        ' column lookup or conversion throws, the fields after it keep whatever they held before,
        ' and the error goes to glog.LogEntry and NewError.
        Try

            ' Column names must match exactly; a numeric column value is stored as its string
            ' form.
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If

            If IsDBNull(dr("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If

            If IsDBNull(dr("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
            End If

            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If

            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If

            If IsDBNull(dr("CustomerRef_ListID")) Then
                CustomerRef_ListID = ""
            Else
                CustomerRef_ListID = dr("CustomerRef_ListID")
            End If

            If IsDBNull(dr("CustomerRef_FullName")) Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = dr("CustomerRef_FullName")
            End If

            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If

            If IsDBNull(dr("BillableStatus")) Then
                BillableStatus = ""
            Else
                BillableStatus = dr("BillableStatus")
            End If

            If IsDBNull(dr("SalesRepRef_ListID")) Then
                SalesRepRef_ListID = ""
            Else
                SalesRepRef_ListID = dr("SalesRepRef_ListID")
            End If

            If IsDBNull(dr("SalesRepRef_FullName")) Then
                SalesRepRef_FullName = ""
            Else
                SalesRepRef_FullName = dr("SalesRepRef_FullName")
            End If

            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            '--------------------dbkey-----------------------------
            If IsDBNull(dr("PARENT_IDKEY")) Then
                ' PARENT_IDKEY, like SeqNum and the fifteen custom fields, is only loaded here;
                ' neither XML builder writes any of them.
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If


            '--------------------------------------------------
            Try
                ' SeqNum has its own Try, so a bad value is logged without reaching NewError and
                ' without skipping the outer error handling. SeqNum then keeps its previous value,
                ' which is -1 on a fresh object.
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' The value goes through its string form, so 7 parses to 7, while 2.5 throws a
                    ' FormatException that the Catch below handles.
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ge As Exception
                glog.LogEntry(gError, ge.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try


        Catch ex As Exception
            ' Reached when any column lookup or string conversion outside the SeqNum block fails;
            ' fields after the failing one are not updated.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ExpenseLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' BeforeSend is shared with the caller. This method only appends to it and never clears it, so
    ''' messages from earlier checks are kept.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try

            ' Appended with no separator or leading space, so it runs straight on from any text
            ' already in BeforeSend. A modify needs TxnLineID to name the line; a non-empty value
            ' is not checked further.
            If TxnLineID = "" Then BeforeSend &= "To update an ExpenseLineRet, you need to enter a TxnLineID."

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ExpenseLineRet", gMyName, False)
            ' An exception also lands in BeforeSend, leaving it non-empty just as a failed check
            ' would.
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ExpenseLineMod aggregate: TxnLineID first, then the same fields in the same order
    ''' as BuildXml_AddRq. It does not call CheckBeforeSend_ModRq itself, so an empty TxnLineID
    ''' simply leaves that element out.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try

            Dim xb As XMLBLDR
            ' xb is another reference to the shared builder, so everything written through it goes
            ' into gXmlBuilder. Setting xb to Nothing at the end clears only this local variable.
            xb = gXmlBuilder

            xb.OpenAggregateOnly("ExpenseLineMod", "", "", "")

            If TxnLineID <> "" Then xb.CreateElement("TxnLineID", TxnLineID)

            ' A reference aggregate is opened only if at least one of its two parts is set, and it
            ' then holds exactly one child: ListID when present, otherwise FullName. For example,
            ' ListID A1 with FullName Travel gives AccountRef containing only ListID A1, while an
            ' empty ListID with FullName Travel gives only FullName Travel.
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xb.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then xb.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then xb.CreateElement("FullName", AccountRef_FullName)
                xb.EndAggregate("AccountRef")
            End If

            ' Decimal.Parse reads Amount under the current culture, so 12.50 becomes 12.5 before
            ' QBFormatDecimalTotal formats it. An Amount that does not parse throws here and jumps
            ' to the Catch, after the opening aggregate and any earlier elements have already gone
            ' to the builder.
            If Amount <> "" Then xb.CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))

            If Memo <> "" Then xb.CreateElement("Memo", Memo)

            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                xb.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then xb.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then xb.CreateElement("FullName", CustomerRef_FullName)
                xb.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                xb.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then xb.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then xb.CreateElement("FullName", ClassRef_FullName)
                xb.EndAggregate("ClassRef")
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then xb.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then xb.CreateElement("FullName", SalesTaxCodeRef_FullName)
                xb.EndAggregate("SalesTaxCodeRef")
            End If

            ' BillableStatus is sent exactly as stored; its value is not checked here.
            If BillableStatus <> "" Then xb.CreateElement("BillableStatus", BillableStatus)

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then xb.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then xb.CreateElement("FullName", SalesRepRef_FullName)
                xb.EndAggregate("SalesRepRef")
            End If

            ' Closes the aggregate opened at the top; by this point each reference aggregate
            ' opened above has been closed.
            xb.EndAggregate("ExpenseLineMod")
            xb = Nothing
        Catch ex As Exception
            ' Errors are logged and passed to NewError but not rethrown, so the caller sees no
            ' exception.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ExpenseLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one ExpenseLineAdd aggregate with the same elements, conditions and order as
    ''' BuildXml_ModRq, except that TxnLineID is never written. This class defines no check method
    ''' for adds.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try

            Dim xb As XMLBLDR
            xb = gXmlBuilder

            xb.OpenAggregateOnly("ExpenseLineAdd", "", "", "")

            ' Same rule as the modify: ListID wins over FullName, and the aggregate is skipped
            ' when both are empty.
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xb.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then xb.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then xb.CreateElement("FullName", AccountRef_FullName)
                xb.EndAggregate("AccountRef")
            End If

            ' Same parse and format as the modify; an Amount that does not parse ends the method
            ' in the Catch before ExpenseLineAdd is closed.
            If Amount <> "" Then xb.CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))

            If Memo <> "" Then xb.CreateElement("Memo", Memo)

            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                xb.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then xb.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then xb.CreateElement("FullName", CustomerRef_FullName)
                xb.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                xb.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then xb.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then xb.CreateElement("FullName", ClassRef_FullName)
                xb.EndAggregate("ClassRef")
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then xb.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then xb.CreateElement("FullName", SalesTaxCodeRef_FullName)
                xb.EndAggregate("SalesTaxCodeRef")
            End If

            If BillableStatus <> "" Then xb.CreateElement("BillableStatus", BillableStatus)

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then xb.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then xb.CreateElement("FullName", SalesRepRef_FullName)
                xb.EndAggregate("SalesRepRef")
            End If

            ' An object whose fields are all empty still produces the opening and closing of this
            ' aggregate with nothing inside.
            xb.EndAggregate("ExpenseLineAdd")
            xb = Nothing
        Catch ex As Exception
            ' As in the other methods, the error is logged and recorded under TableNameQB, and the
            ' method returns normally.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ExpenseLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message, "")
        End Try
    End Sub

End Class
