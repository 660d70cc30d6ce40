''' <summary>
''' Holds one journal debit line as strings, fills it from a database row, and writes it as request
''' XML for adding or modifying that line. SetDataFromDB loads the public fields.
''' CheckBeforeSend_AddRq and CheckBeforeSend_ModRq can append validation text to a string the
''' caller owns. BuildXml_AddRq and BuildXml_ModRq then write elements into the shared gXmlBuilder,
''' adding to whatever request it is currently building. An empty string marks a field as unset, and
''' the builders skip it. Every method catches its own errors, logs them through glog and records
''' them with NewError instead of throwing.
''' </summary>
Public Class JournalDebitLineRet
    ''' <summary>
    ''' Evaluates to "JournalDebitLine". It names the aggregate that BuildXml_AddRq writes, and both
    ''' builders pass it to NewError as the error source.
    ''' </summary>
    Public Const TableNameQB As String = "JournalDebit" & "Line"
    Public Const TableNameDB As String = "journaldebitlineret"
    ''' <summary>
    ''' Identifies an existing line. BuildXml_ModRq writes it and CheckBeforeSend_ModRq requires it,
    ''' but BuildXml_AddRq never sends it.
    ''' </summary>
    Public TxnLineID As String = "" 'SPECIAL
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    ''' <summary>
    ''' Kept as text. Both builders strip any minus sign from this field in place before parsing it
    ''' as a Decimal.
    ''' </summary>
    Public Amount As String = ""
    Public Memo As String = "" 'MODSTR4093
    Public EntityRef_ListID As String = ""
    Public EntityRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public BillableStatus As String = ""
    ''' <summary>
    ''' Filled only from the row's PARENT_IDKEY column; neither builder writes it to XML.
    ''' </summary>
    Public PARENT_IDKEY As String = ""

    'Load from DB
    Public Sub SetDataFromDB(ByRef dr As Object)

        ' dr is indexed late-bound by column name, so any object with a string indexer can be
        ' passed. Each DBNull becomes "" so the builders treat that field as unset. If a column is
        ' missing or a value can't convert to String, the exception skips every later assignment:
        ' earlier fields hold the new row's values and later ones keep their previous values.
        Try

            'SPECIAL
            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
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

            If IsDBNull(dr("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If

            If IsDBNull(dr("Memo")) = True Then
                Memo = ""
            Else
                Memo = dr("Memo")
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

            If IsDBNull(dr("ItemSalesTaxRef_ListID")) = True Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_FullName")) = True Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If

            If IsDBNull(dr("BillableStatus")) = True Then
                BillableStatus = ""
            Else
                BillableStatus = dr("BillableStatus")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If


        Catch ex As Exception

            ' The error is logged and recorded but not rethrown, so the caller sees no exception
            ' and cannot tell a partial load from a full one.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. JournalDebitLineRet", gMyName)

            NewError("JournalDebitLineRet", "SetDataFromDB", ex.Message)

        End Try

    End Sub

    'ADD / MODIFY
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        ' Nothing is checked for an add, so BeforeSend only grows here when an exception's message
        ' is appended.
        Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. JournalDebitLineRet", gMyName)

            BeforeSend = BeforeSend & ex.Message

            NewError("JournalDebitLineRet", "CheckBeforeSend_AddRq", ex.Message)
        End Try
    End Sub

    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            ' Text is appended to BeforeSend without a separator, so messages from several checks
            ' run in a row end up concatenated in one string.
            If TxnLineID = "" Then
                BeforeSend = BeforeSend & "To update a JournalDebitLineRet, you need to enter a TxnLineID."
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. JournalDebitLineRet", gMyName)

            BeforeSend = BeforeSend & ex.Message

            NewError("JournalDebitLineRet", "CheckBeforeSend_ModRq", ex.Message)
        End Try


    End Sub

    'ADD XML
    Public Sub BuildXml_AddRq()
        Try
            ' Elements are written in a fixed order: AccountRef, Amount, Memo, EntityRef,
            ' ClassRef, ItemSalesTaxRef, BillableStatus. Reordering these calls changes the XML
            ' that is produced.
            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB)

                ' A reference aggregate is omitted when both of its parts are empty. When ListID
                ' is set, FullName is dropped, so exactly one child is written. For example,
                ' ListID "" and FullName "Cash" writes only FullName.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")

                End If

                ' Removes every minus sign and then trims, changing the field itself, so the value
                ' stays positive after this call. For example, "-125.50 " becomes "125.50 " and
                ' then "125.50".
                If Amount.Contains("-") Then
                    Amount = Amount.Replace("-", "")
                    Amount = Amount.Trim
                End If

                If Amount <> "" Then
                    ' Decimal.Parse uses the current culture. Non-numeric text throws and jumps to
                    ' Catch, so this element and all later ones, including the closing
                    ' EndAggregate, are not written.
                    .CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef")
                    If EntityRef_ListID <> "" Then
                        .CreateElement("ListID", EntityRef_ListID)
                    End If
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then
                        .CreateElement("FullName", EntityRef_FullName)
                    End If
                    .EndAggregate("EntityRef")

                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")

                End If

                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    End If
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")

                End If

                If BillableStatus <> "" Then
                    .CreateElement("BillableStatus", BillableStatus)
                End If


                ' Closes the aggregate opened under the same name at the start of the method.
                .EndAggregate(TableNameQB)

            End With
        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. JournalDebitLine", gMyName)

            NewError(TableNameQB, "BuildXml_AddRq", ex.Message)

        End Try
    End Sub


    'MOD XML
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                ' The modify aggregate's name does not say debit or credit, so the line type is
                ' written as its own element below.
                .OpenAggregateOnly("JournalLine" & "Mod")
                ' An empty TxnLineID is left out of the XML without any message;
                ' CheckBeforeSend_ModRq is where its absence is reported.
                If TxnLineID <> "" Then
                    .CreateElement("TxnLineID", TxnLineID)
                End If

                'Debit
                .CreateElement("JournalLineType", "Debit")

                ' From here on, the elements follow the same order and the same
                ' ListID-over-FullName rule as BuildXml_AddRq, placed after TxnLineID and
                ' JournalLineType.
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef")
                    If AccountRef_ListID <> "" Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")

                End If

                ' This is the same in-place sign stripping as in BuildXml_AddRq. If both builders
                ' run on one instance, the second one sees the value already made positive.
                If Amount.Contains("-") Then
                    Amount = Amount.Replace("-", "")
                    Amount = Amount.Trim
                End If

                If Amount <> "" Then
                    .CreateElement("Amount", gXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

                If EntityRef_ListID <> "" Or EntityRef_FullName <> "" Then
                    .OpenAggregateOnly("EntityRef")
                    If EntityRef_ListID <> "" Then
                        .CreateElement("ListID", EntityRef_ListID)
                    End If
                    If EntityRef_FullName <> "" And EntityRef_ListID = "" Then
                        .CreateElement("FullName", EntityRef_FullName)
                    End If
                    .EndAggregate("EntityRef")

                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")

                End If

                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    End If
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")

                End If

                If BillableStatus <> "" Then
                    .CreateElement("BillableStatus", BillableStatus)
                End If

                ' Closes the JournalLineMod aggregate. It is skipped if an earlier step threw,
                ' just as in BuildXml_AddRq.
                .EndAggregate("JournalLine" & "Mod")

            End With
        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. JournalDebitLine", gMyName)

            ' Errors here are reported under the JournalDebitLine name from TableNameQB, unlike
            ' the JournalDebitLineRet name used by SetDataFromDB and the two checks.
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message)

        End Try
    End Sub


End Class
