Imports System.Data.SqlClient

Partial Public Class Invoices
#Region "Private Functions"
    ''' <summary>
    ''' Processes the object list and saves it to the SQL Server database
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _invoiceList As List(Of Invoice))
        ' qCount holds the text of the existence lookup. The text is the same for every record,
        ' and the TxnID reaches the server only through the @TxnID parameter. No source value is
        ' ever spliced into this statement's text, so quotes or other special characters in a
        ' TxnID cannot change the query.
        Dim qCount As String = ""
        ' sqlQuery is reused for every statement this method builds: the per-invoice UPDATE or
        ' INSERT, then each child-row INSERT in the passes after the loop. Each use starts by
        ' assigning a fresh prefix, so text left from an earlier statement never reaches the next
        ' one.
        Dim sqlQuery As String = ""
        ' FieldNames and FieldValues are the two halves of each INSERT: the column list and the
        ' matching placeholder list. Both are emptied before every insert and grow in step inside
        ' the same If block. The nth column name therefore always lines up with the nth
        ' placeholder when the two are joined.
        Dim FieldNames As String = ""
        ' Each placeholder appended to FieldValues names a parameter added a line earlier in the
        ' same block. Every placeholder in a finished INSERT therefore has a bound value on the
        ' command, and no parameter is bound without a placeholder that uses it.
        Dim FieldValues As String = ""
        ' Declared as Object and outside the loop, so it carries over from one record to the next.
        ' Starting at 0 means that when the lookup below is skipped on the first record, that
        ' record is inserted rather than updated.
        Dim count As Object = 0
        ' The three child totals start at zero on each call and only grow inside the invoice loop,
        ' so they describe this call's input alone. They are read only by the child passes after
        ' the loop, as the second argument of ChildRecordEvent.
        Dim totalLinkedTxn As Long = 0
        ' totalInvoiceLineRet counts only the top-level line items of each invoice. Lines nested
        ' inside groups are not added to it or to any other total, even though the last pass
        ' writes them to the same invoicelineret table.
        Dim totalInvoiceLineRet As Long = 0
        ' totalInvoiceLineGroupRet counts group rows, one for each entry in each written invoice's
        ' group list. It is the denominator for the progress events of the grouped-line pass.
        Dim totalInvoiceLineGroupRet As Long = 0
        ' The loop handles one invoice row at a time. Each record's lookup and write run as
        ' separate round trips, with no batching.
        For Each typeOfListQB In _invoiceList
            ' The Try covers a single record. A conversion error, a failed lookup or a rejected
            ' write ends that record only, and the For Each carries on with the next invoice in
            ' the list.
            Try
                'check for cancel request
                If gCancel Then
                    ' CancelEvent is raised before leaving so that listeners learn the run stopped
                    ' early rather than finished normally.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves the whole method, not only this loop, so none of the
                    ' child-table passes run for a cancelled call. Rows already written for
                    ' earlier invoices stay in place, because nothing here undoes them.
                    Exit Sub
                End If


                sqlQuery = ""
                ' The status text is the same for every record. Progress for each record is
                ' reported afterwards through RecordEvent, and only when that record was written
                ' without error.
                RaiseEvent StatusEvent("Sending to database: Invoice")

                ' The existence lookup runs only when at least one of these holds: user data is
                ' supported, no append mode is set, or the table already holds rows. When none
                ' holds, no query is sent and count keeps the value it already has. That value is
                ' 0 until some lookup in this run returns more, so with an empty table in append
                ' mode every record goes straight to the insert branch and no round trip is spent
                ' per record.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup counts matches instead of fetching a row. The result is a single
                    ' number, which is all the branch below needs to choose between UPDATE and
                    ' INSERT.
                    qCount = "SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"
                    ' oConnSQL must already be open. Nothing in this method opens or closes it,
                    ' and running a command on a closed connection throws.
                    commandSQL = New SqlCommand(qCount, oConnSQL)
                    ' A TxnID of Nothing is sent as an empty string. A parameter whose value is
                    ' Nothing is not sent at all, and the command would fail with a
                    ' missing-parameter error.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(typeOfListQB.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row. COUNT(*) always
                    ' returns exactly one row, so a TxnID with no match gives 0 and the record
                    ' takes the insert branch. A failure here, such as running on a closed
                    ' connection, lands in the catch and the record is skipped.
                    count = commandSQL.ExecuteScalar()
                End If

                ' count holds whatever ExecuteScalar returned, an Integer for COUNT(*), so this
                ' comparison is resolved at run time. Any positive count sends the record to the
                ' update branch, including counts above 1 when TxnID is not unique in the table.
                If count > 0 Then
                    'Update existing record with data from QB

                    sqlQuery = "UPDATE invoice Set "

                    ' A fresh command for each record keeps parameters from the previous record
                    ' from carrying over into this statement.
                    commandSQL = New SqlCommand()
                    ' Inside this With block, every member written with a leading dot refers to
                    ' the new command. Parameters, connection and text all land on the same object
                    ' while the SET list is being built.
                    With commandSQL
                        ' SqlClient binds parameters to placeholders by name, not by the order
                        ' they were added. What matters is that each AddWithValue sits with its
                        ' SET item. Moving a whole block up or down does not change binding, apart
                        ' from the comma rule for the first item.
                        .Parameters.Clear()

                        ' Dates, numbers, flags, EditSequence, ExternalGUID and UserData are added
                        ' to the update only when the source has a value. An empty source value
                        ' leaves the stored column unchanged.
                        If Not typeOfListQB.TimeCreated = "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text
                            ' that culture cannot read throws, and the record is logged and
                            ' skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(typeOfListQB.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma,
                            ' and every later item starts with one. When it is absent, the comma
                            ' left at the start of the list is removed before the WHERE is added.
                            ' Any column added before it must follow the same comma rule.
                            sqlQuery &= "TimeCreated =@TimeCreated"
                        End If

                        ' In Visual Basic, comparing a String that is Nothing with "" gives True.
                        ' A source field that is Nothing therefore takes the same path as an empty
                        ' one, here and in every similar test against "" in this method.
                        If Not typeOfListQB.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(typeOfListQB.TimeModified))
                            ' When TimeCreated is absent, this becomes the first SET item written.
                            ' Its leading comma is then the one that the Replace after the list
                            ' removes.
                            sqlQuery &= ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is sent as text, without any conversion, so any non-empty
                        ' value is accepted and written exactly as given.
                        If Not typeOfListQB.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", typeOfListQB.EditSequence)
                            sqlQuery &= ",EditSequence=@EditSequence"
                        End If

                        If Not typeOfListQB.TxnNumber = "" Then
                            ' Int32.Parse throws a FormatException for anything but an optionally
                            ' signed whole number. It throws an OverflowException above 2147483647
                            ' or below -2147483648. Either exception sends the whole record to the
                            ' catch, so the record is not written.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(typeOfListQB.TxnNumber))
                            ' TxnNumber is bound as an Int32 after parsing, so the server receives
                            ' a whole number rather than the source text. Int32.Parse allows
                            ' surrounding white space, so " 42 " is written as 42.
                            sqlQuery &= ",TxnNumber=@TxnNumber"
                        End If

                        ' Each reference and text field below follows one shape. A parameter is
                        ' always added, holding either the source value or DBNull, and the SET
                        ' item is appended after the If so that the column is written in both
                        ' cases.
                        If Not typeOfListQB.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", typeOfListQB.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which ADO.NET sends to SQL Server as
                            ' NULL. The parameter still has to be added in this branch, because
                            ' the SET item naming @CustomerRef_ListID is appended unconditionally
                            ' right after the If.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' For reference and text columns, the update always sets the column,
                        ' sending DBNull when the source is empty. An emptied field in the source
                        ' therefore clears the stored value. Compare TxnDate, the amounts and the
                        ' flags, which are only set when present and otherwise keep their stored
                        ' value.
                        sqlQuery &= ",CustomerRef_ListID=@CustomerRef_ListID"

                        ' Non-empty text is sent as given, with no trimming. A value made only of
                        ' spaces does not equal "", so it is written as spaces rather than as
                        ' NULL.
                        If Not typeOfListQB.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", typeOfListQB.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomerRef_FullName=@CustomerRef_FullName"

                        ' Each column uses a parameter name of its own. Adding two parameters with
                        ' the same name to one command makes SQL Server reject the statement when
                        ' it runs. A new column must therefore not reuse a name already added in
                        ' this branch.
                        If Not typeOfListQB.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", typeOfListQB.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",ClassRef_ListID=@ClassRef_ListID"

                        If Not typeOfListQB.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", typeOfListQB.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",ClassRef_FullName=@ClassRef_FullName"

                        ' Like the other references, the receivables account is written as two
                        ' plain text columns. Nothing here checks that the ListID and FullName
                        ' belong to the same account.
                        If Not typeOfListQB.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", typeOfListQB.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",ARAccountRef_ListID=@ARAccountRef_ListID"

                        If Not typeOfListQB.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", typeOfListQB.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",ARAccountRef_FullName=@ARAccountRef_FullName"

                        ' TemplateRef follows the always-set rule. An invoice whose template is
                        ' empty in the source loses its stored template reference on update.
                        If Not typeOfListQB.TemplateRef_ListID = "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", typeOfListQB.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",TemplateRef_ListID=@TemplateRef_ListID"

                        If Not typeOfListQB.TemplateRef_FullName = "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", typeOfListQB.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' TxnDate is set only when present, so an update with an empty date keeps
                        ' the stored date.
                        If Not typeOfListQB.TxnDate = "" Then
                            ' AddWithValue infers SQL Server's datetime type from a DateTime
                            ' value. That type has a narrower range than .NET DateTime, so a
                            ' parsed date below its lower bound fails when the statement runs, and
                            ' the record is logged and skipped. Any time of day in the text is
                            ' kept.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(typeOfListQB.TxnDate))
                            sqlQuery &= ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is text and always set. A reference number removed in the
                        ' source becomes NULL here rather than keeping the stored one.
                        If Not typeOfListQB.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", typeOfListQB.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlQuery &= ",RefNumber=@RefNumber"

                        ' The ten bill-address columns each follow the always-set rule on their
                        ' own: Addr1 to Addr5, City, State, PostalCode, Country and Note. Worked
                        ' example: a stored address with Addr1 to Addr3 and a source address with
                        ' only Addr1 and Addr2 leaves Addr3 as NULL after the update.
                        If Not typeOfListQB.BillAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", typeOfListQB.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Addr1=@BillAddress_Addr1"

                        If Not typeOfListQB.BillAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", typeOfListQB.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Addr2=@BillAddress_Addr2"

                        If Not typeOfListQB.BillAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", typeOfListQB.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Addr3=@BillAddress_Addr3"

                        If Not typeOfListQB.BillAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", typeOfListQB.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Addr4=@BillAddress_Addr4"

                        If Not typeOfListQB.BillAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", typeOfListQB.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Addr5=@BillAddress_Addr5"

                        ' City, State and PostalCode are plain text. A postal code such as "01234"
                        ' keeps its leading zero because no numeric conversion is applied.
                        If Not typeOfListQB.BillAddress_City = "" Then
                            .Parameters.AddWithValue("@BillAddress_City", typeOfListQB.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_City=@BillAddress_City"

                        If Not typeOfListQB.BillAddress_State = "" Then
                            .Parameters.AddWithValue("@BillAddress_State", typeOfListQB.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_State=@BillAddress_State"

                        If Not typeOfListQB.BillAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", typeOfListQB.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If Not typeOfListQB.BillAddress_Country = "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", typeOfListQB.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Country=@BillAddress_Country"

                        ' The address note is its own column. It is cleared like any address line
                        ' when the source note is empty.
                        If Not typeOfListQB.BillAddress_Note = "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", typeOfListQB.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sqlQuery &= ",BillAddress_Note=@BillAddress_Note"

                        ' The ship address uses the same ten-column shape as the bill address,
                        ' with its own parameter names. The two addresses never share a parameter
                        ' and can differ freely.
                        If Not typeOfListQB.ShipAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", typeOfListQB.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If Not typeOfListQB.ShipAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", typeOfListQB.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If Not typeOfListQB.ShipAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", typeOfListQB.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If Not typeOfListQB.ShipAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", typeOfListQB.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If Not typeOfListQB.ShipAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", typeOfListQB.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If Not typeOfListQB.ShipAddress_City = "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", typeOfListQB.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_City=@ShipAddress_City"

                        If Not typeOfListQB.ShipAddress_State = "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", typeOfListQB.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_State=@ShipAddress_State"

                        If Not typeOfListQB.ShipAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", typeOfListQB.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If Not typeOfListQB.ShipAddress_Country = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", typeOfListQB.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Country=@ShipAddress_Country"

                        ' After the ship-address note, the reference and text columns below still
                        ' append their SET items unconditionally. Dates, amounts and flags append
                        ' only inside their If.
                        If Not typeOfListQB.ShipAddress_Note = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", typeOfListQB.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipAddress_Note=@ShipAddress_Note"

                        If Not typeOfListQB.IsPending = "" Then
                            ' Convert.ToBoolean accepts only "true" or "false", in any letter case
                            ' and with surrounding spaces. Text such as "1" or "yes" throws, and
                            ' the record is logged and skipped.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(typeOfListQB.IsPending))
                            ' The parsed Boolean maps to SQL Server's bit type, so "true" is
                            ' stored as 1 and "false" as 0.
                            sqlQuery &= ",IsPending=@IsPending"
                        End If

                        ' A flag that is empty in the source keeps its stored value on update,
                        ' because the column is only set when text is present.
                        If Not typeOfListQB.IsFinanceCharge = "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(typeOfListQB.IsFinanceCharge))
                            sqlQuery &= ",IsFinanceCharge=@IsFinanceCharge"
                        End If

                        ' PONumber is text and always set. An empty purchase order number in the
                        ' source writes NULL over the stored one.
                        If Not typeOfListQB.PONumber = "" Then
                            .Parameters.AddWithValue("@PONumber", typeOfListQB.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        sqlQuery &= ",PONumber=@PONumber"

                        ' The terms reference pair clears to NULL when empty, while DueDate below
                        ' keeps its stored value when empty. Worked example: a source with no
                        ' terms and no due date leaves TermsRef_ListID and TermsRef_FullName NULL
                        ' but keeps the old DueDate.
                        If Not typeOfListQB.TermsRef_ListID = "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", typeOfListQB.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",TermsRef_ListID=@TermsRef_ListID"

                        If Not typeOfListQB.TermsRef_FullName = "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", typeOfListQB.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",TermsRef_FullName=@TermsRef_FullName"

                        If Not typeOfListQB.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(typeOfListQB.DueDate))
                            sqlQuery &= ",DueDate=@DueDate"
                        End If

                        ' SalesRepRef follows the always-set rule. Dropping the sales rep in the
                        ' source removes it from the stored row.
                        If Not typeOfListQB.SalesRepRef_ListID = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", typeOfListQB.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If Not typeOfListQB.SalesRepRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", typeOfListQB.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        ' FOB is a plain text column and follows the always-set rule. An empty FOB
                        ' in the source clears the stored value.
                        If Not typeOfListQB.FOB = "" Then
                            .Parameters.AddWithValue("@FOB", typeOfListQB.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sqlQuery &= ",FOB=@FOB"

                        ' ShipDate, like DueDate and TxnDate, appears in the SET list only when
                        ' present. The update therefore never clears a stored ship date.
                        If Not typeOfListQB.ShipDate = "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(typeOfListQB.ShipDate))
                            sqlQuery &= ",ShipDate=@ShipDate"
                        End If

                        ' The ship method pair is written even when both halves are empty. In that
                        ' case both columns receive NULL.
                        If Not typeOfListQB.ShipMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", typeOfListQB.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        If Not typeOfListQB.ShipMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", typeOfListQB.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        ' Worked example: under a culture with "." as the decimal separator,
                        ' "12.50" gives 12.5. Under a culture that uses "." to group digits, the
                        ' same text can read as 1250.
                        If Not typeOfListQB.Subtotal = "" Then
                            ' Convert.ToDecimal uses the current culture's decimal and group
                            ' separators. The same text can therefore give a different amount, or
                            ' throw, on a machine with other regional settings.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(typeOfListQB.Subtotal))
                            sqlQuery &= ",Subtotal=@Subtotal"
                        End If

                        ' The sales tax item reference is written as two text columns and is
                        ' handled apart from SalesTaxPercentage and SalesTaxTotal, which are set
                        ' only when present.
                        If Not typeOfListQB.ItemSalesTaxRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", typeOfListQB.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If Not typeOfListQB.ItemSalesTaxRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", typeOfListQB.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        ' The percentage is stored as read, with no scaling: "7.5" is written as
                        ' 7.5, not as 0.075.
                        If Not typeOfListQB.SalesTaxPercentage = "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(typeOfListQB.SalesTaxPercentage))
                            sqlQuery &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal is taken from the source as given. It is not recomputed
                        ' from Subtotal and SalesTaxPercentage.
                        If Not typeOfListQB.SalesTaxTotal = "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(typeOfListQB.SalesTaxTotal))
                            sqlQuery &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Convert.ToDecimal accepts a leading minus sign. A negative amount such
                        ' as "-25.00" is written as -25.00.
                        If Not typeOfListQB.AppliedAmount = "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(typeOfListQB.AppliedAmount))
                            sqlQuery &= ",AppliedAmount=@AppliedAmount"
                        End If

                        ' The amount columns are set independently of one another. Nothing in this
                        ' branch checks that they agree, for example that BalanceRemaining matches
                        ' Subtotal plus tax less AppliedAmount.
                        If Not typeOfListQB.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(typeOfListQB.BalanceRemaining))
                            sqlQuery &= ",BalanceRemaining=@BalanceRemaining"
                        End If

                        ' Both halves of a reference pair are cleared or set independently. A
                        ' ListID with an empty FullName stores the ListID and sets FullName to
                        ' NULL.
                        If Not typeOfListQB.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", typeOfListQB.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If Not typeOfListQB.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", typeOfListQB.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' ExchangeRate is read with the current culture like the other amounts and
                        ' is set only when present. An invoice without a rate in the source keeps
                        ' whatever rate was stored.
                        If Not typeOfListQB.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(typeOfListQB.ExchangeRate))
                            sqlQuery &= ",ExchangeRate=@ExchangeRate"
                        End If

                        ' The home-currency balance is its own column. It is taken from the
                        ' source, not derived here from BalanceRemaining and ExchangeRate.
                        If Not typeOfListQB.BalRemainingInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(typeOfListQB.BalRemainingInHomeCurrency))
                            sqlQuery &= ",BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If

                        ' Memo is free text and always set. Emptying the memo in the source clears
                        ' the stored memo.
                        If Not typeOfListQB.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", typeOfListQB.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sqlQuery &= ",Memo=@Memo"

                        ' IsPaid is set only when present. Worked example: "True" is stored as bit
                        ' 1, while "Yes" makes Convert.ToBoolean throw, and the record is skipped.
                        If Not typeOfListQB.IsPaid = "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(typeOfListQB.IsPaid))
                            sqlQuery &= ",IsPaid=@IsPaid"
                        End If

                        ' The customer message reference pair clears to NULL when empty, like the
                        ' other references.
                        If Not typeOfListQB.CustomerMsgRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", typeOfListQB.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If Not typeOfListQB.CustomerMsgRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", typeOfListQB.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        ' The printing and e-mail flags are set only when present. An empty flag
                        ' leaves the stored bit as it was.
                        If Not typeOfListQB.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(typeOfListQB.IsToBePrinted))
                            sqlQuery &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If Not typeOfListQB.IsToBeEmailed = "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(typeOfListQB.IsToBeEmailed))
                            sqlQuery &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If Not typeOfListQB.IsTaxIncluded = "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(typeOfListQB.IsTaxIncluded))
                            sqlQuery &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code pair is always set. IsTaxIncluded just
                        ' above, by contrast, keeps its stored value when empty.
                        If Not typeOfListQB.CustSalesTaxCodeRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", typeOfListQB.CustSalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"

                        If Not typeOfListQB.CustSalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", typeOfListQB.CustSalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"

                        ' SuggestedDiscountAmount is set only when present. A source with no
                        ' suggested discount keeps any stored amount.
                        If Not typeOfListQB.SuggestedDiscountAmount = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(typeOfListQB.SuggestedDiscountAmount))
                            sqlQuery &= ",SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If

                        ' The discount date follows the rule for dates: it is set only when
                        ' present and read with the current culture.
                        If Not typeOfListQB.SuggestedDiscountDate = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(typeOfListQB.SuggestedDiscountDate))
                            sqlQuery &= ",SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If

                        ' Other is free text and always set, so an empty value clears the stored
                        ' one.
                        If Not typeOfListQB.Other = "" Then
                            .Parameters.AddWithValue("@Other", typeOfListQB.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        sqlQuery &= ",Other=@Other"

                        ' ExternalGUID is set only when present, so an empty value never
                        ' overwrites a stored identifier.
                        If Not typeOfListQB.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", typeOfListQB.ExternalGUID)
                            sqlQuery &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' All fifteen custom fields follow the always-set rule on update. Any
                        ' custom field that is empty in the source becomes NULL in the stored row.
                        If Not typeOfListQB.CustomField1 = "" Then
                            .Parameters.AddWithValue("@CustomField1", typeOfListQB.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField1=@CustomField1"

                        If Not typeOfListQB.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", typeOfListQB.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField2=@CustomField2"

                        If Not typeOfListQB.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", typeOfListQB.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField3=@CustomField3"

                        If Not typeOfListQB.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", typeOfListQB.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField4=@CustomField4"

                        If Not typeOfListQB.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", typeOfListQB.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField5=@CustomField5"

                        If Not typeOfListQB.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", typeOfListQB.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField6=@CustomField6"

                        If Not typeOfListQB.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", typeOfListQB.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField7=@CustomField7"

                        If Not typeOfListQB.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", typeOfListQB.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField8=@CustomField8"

                        If Not typeOfListQB.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", typeOfListQB.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField9=@CustomField9"

                        If Not typeOfListQB.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", typeOfListQB.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField10=@CustomField10"

                        If Not typeOfListQB.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", typeOfListQB.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField11=@CustomField11"

                        If Not typeOfListQB.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", typeOfListQB.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField12=@CustomField12"

                        If Not typeOfListQB.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", typeOfListQB.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField13=@CustomField13"

                        If Not typeOfListQB.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", typeOfListQB.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlQuery &= ",CustomField14=@CustomField14"

                        If Not typeOfListQB.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", typeOfListQB.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' CustomField15 closes the custom block. The insert branch lists the same
                        ' fifteen names, and the two statements only stay in step if a custom
                        ' column added here is added there as well.
                        sqlQuery &= ",CustomField15=@CustomField15"

                        ' UserData is set only when present, so an empty value in the source never
                        ' clears what is stored.
                        If Not typeOfListQB.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", typeOfListQB.UserData)
                            sqlQuery &= ",UserData=@UserData"
                        End If

                        ' LSData is written only when this setting is on. With the setting off, a
                        ' stored LSData value is never changed by an update.
                        If gSetLSDataQBAddedQBUpdated Then
                            ' LSData is derived from the two timestamps. Equal values mark the row
                            ' QBAdded; a creation time earlier than the modification time marks it
                            ' QBUpdated; a creation time later than the modification time leaves
                            ' LSData out of the statement entirely. DateTime.Parse throws on empty
                            ' or unreadable text, and this block does not check for empty text the
                            ' way the fields above do. When the flag is on, a record missing
                            ' either timestamp therefore fails in the catch below and is not
                            ' written.
                            If DateTime.Parse(typeOfListQB.TimeCreated) = DateTime.Parse(typeOfListQB.TimeModified) Then
                                ' LSData stores this exact literal, with this spelling and case.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlQuery &= ",LSData=@LSData"
                            ElseIf DateTime.Parse(typeOfListQB.TimeCreated) < DateTime.Parse(typeOfListQB.TimeModified) Then
                                ' Worked example: a record created at 10:00 and modified at 10:05
                                ' on the same day takes this branch and is marked QBUpdated.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sqlQuery &= ",LSData=@LSData"
                            End If
                        End If
                        ' Worked example: with TimeCreated empty and TimeModified present, the
                        ' text so far starts "UPDATE invoice Set ,TimeModified=@TimeModified" and
                        ' this Replace turns it into "UPDATE invoice Set
                        ' TimeModified=@TimeModified". When TimeCreated is present the pattern
                        ' does not occur and the text is unchanged. String.Replace is
                        ' case-sensitive, so the prefix above must match this literal exactly.
                        sqlQuery = sqlQuery.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")

                        ' TxnID is bound last, after all SET items, so the WHERE clause closes the
                        ' statement.
                        If Not typeOfListQB.TxnID = "" Then
                            ' The lookup also used the name @TxnID, but on a different command, so
                            ' the two never clash.
                            .Parameters.AddWithValue("@TxnID", typeOfListQB.TxnID)
                            ' The update is matched on TxnID, the same key the existence lookup
                            ' counted on.
                            sqlQuery &= " WHERE TxnID=@TxnID"
                        End If

                        ' The connection and text are set last, after all parameters are added,
                        ' because the text is only complete once every field has been looked at.
                        .Connection = oConnSQL
                        ' CommandType.Text makes the server run the string as a parameterised
                        ' statement rather than look it up as a stored procedure name.
                        .CommandType = CommandType.Text
                        ' By this point the text holds the full SET list and, when TxnID is
                        ' present, the WHERE clause.
                        .CommandText = sqlQuery

                    End With

                    ' ExecuteNonQuery runs the statement on oConnSQL. An error from the server,
                    ' such as text too long for its column, goes to the catch. In that case
                    ' neither gRowsUpdated nor the progress event advances for this record.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command does not close oConnSQL, so the same connection stays
                    ' open for the next record.
                    commandSQL.Dispose()
                    ' This counts update statements that ran without error, not rows the server
                    ' changed. An update that matched no row still adds 1.
                    gRowsUpdated += 1

                Else

                    'add new record to database
                    FieldNames = ""
                    ' Both lists are cleared for each record, because they hold whatever the
                    ' previous record or child row left in them.
                    FieldValues = ""
                    ' The INSERT is built from three parts: this prefix, the column list in
                    ' FieldNames, and the placeholder list in FieldValues. The lists are joined
                    ' only after the last field has been examined.
                    sqlQuery = "INSERT INTO invoice ( "

                    ' A new command for each insert means that no parameter from an earlier update
                    ' or insert can be sent with this statement.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the first column and the only one written without a leading
                        ' comma. Every later column starts with a comma, so the list is only well
                        ' formed while TxnID is present and stays first.
                        If Not typeOfListQB.TxnID = "" Then
                            ' The key written here is the same TxnID the existence lookup searches
                            ' for. On a later run the lookup finds this row, and the record takes
                            ' the update branch instead.
                            .Parameters.AddWithValue("@TxnID", typeOfListQB.TxnID)
                            FieldNames &= "TxnID"
                            FieldValues &= "@TxnID"
                        End If

                        ' This branch applies the same conversions as the update branch. A value
                        ' that fails there also fails here, so taking the insert path does not get
                        ' a record past a conversion error.
                        If Not typeOfListQB.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(typeOfListQB.TimeCreated))
                            FieldNames &= ",TimeCreated"
                            FieldValues &= ",@TimeCreated"
                        End If

                        If Not typeOfListQB.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(typeOfListQB.TimeModified))
                            FieldNames &= ",TimeModified"
                            FieldValues &= ",@TimeModified"
                        End If

                        If Not typeOfListQB.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", typeOfListQB.EditSequence)
                            FieldNames &= ",EditSequence"
                            FieldValues &= ",@EditSequence"
                        End If

                        ' TxnNumber goes through Int32.Parse here too, so the same limits on the
                        ' text apply on insert as on update.
                        If Not typeOfListQB.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(typeOfListQB.TxnNumber))
                            FieldNames &= ",TxnNumber"
                            FieldValues &= ",@TxnNumber"
                        End If

                        ' On insert, any empty source value is left out of the column list. The
                        ' column then takes its table default, or NULL, instead of receiving an
                        ' explicit value.
                        If Not typeOfListQB.CustomerRef_ListID = "" Then
                            ' Unlike the update branch, an empty reference on insert adds neither
                            ' a parameter nor a column. The command carries only the parameters
                            ' for the columns it names.
                            .Parameters.AddWithValue("@CustomerRef_ListID", typeOfListQB.CustomerRef_ListID)
                            FieldNames &= ",CustomerRef_ListID"
                            FieldValues &= ",@CustomerRef_ListID"
                        End If

                        If Not typeOfListQB.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", typeOfListQB.CustomerRef_FullName)
                            FieldNames &= ",CustomerRef_FullName"
                            FieldValues &= ",@CustomerRef_FullName"
                        End If

                        If Not typeOfListQB.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", typeOfListQB.ClassRef_ListID)
                            FieldNames &= ",ClassRef_ListID"
                            FieldValues &= ",@ClassRef_ListID"
                        End If

                        If Not typeOfListQB.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", typeOfListQB.ClassRef_FullName)
                            FieldNames &= ",ClassRef_FullName"
                            FieldValues &= ",@ClassRef_FullName"
                        End If

                        If Not typeOfListQB.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", typeOfListQB.ARAccountRef_ListID)
                            FieldNames &= ",ARAccountRef_ListID"
                            FieldValues &= ",@ARAccountRef_ListID"
                        End If

                        If Not typeOfListQB.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", typeOfListQB.ARAccountRef_FullName)
                            FieldNames &= ",ARAccountRef_FullName"
                            FieldValues &= ",@ARAccountRef_FullName"
                        End If

                        If Not typeOfListQB.TemplateRef_ListID = "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", typeOfListQB.TemplateRef_ListID)
                            FieldNames &= ",TemplateRef_ListID"
                            FieldValues &= ",@TemplateRef_ListID"
                        End If

                        If Not typeOfListQB.TemplateRef_FullName = "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", typeOfListQB.TemplateRef_FullName)
                            FieldNames &= ",TemplateRef_FullName"
                            FieldValues &= ",@TemplateRef_FullName"
                        End If

                        ' TxnDate is inserted only when present. An invoice with an empty date
                        ' leaves the column to the table's default.
                        If Not typeOfListQB.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(typeOfListQB.TxnDate))
                            FieldNames &= ",TxnDate"
                            FieldValues &= ",@TxnDate"
                        End If

                        If Not typeOfListQB.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", typeOfListQB.RefNumber)
                            FieldNames &= ",RefNumber"
                            FieldValues &= ",@RefNumber"
                        End If

                        ' Worked example: a bill address with only Addr1 and City present adds
                        ' ",BillAddress_Addr1" and ",BillAddress_City" to the column list, not all
                        ' ten address columns.
                        If Not typeOfListQB.BillAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", typeOfListQB.BillAddress_Addr1)
                            FieldNames &= ",BillAddress_Addr1"
                            FieldValues &= ",@BillAddress_Addr1"
                        End If

                        If Not typeOfListQB.BillAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", typeOfListQB.BillAddress_Addr2)
                            FieldNames &= ",BillAddress_Addr2"
                            FieldValues &= ",@BillAddress_Addr2"
                        End If

                        If Not typeOfListQB.BillAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", typeOfListQB.BillAddress_Addr3)
                            FieldNames &= ",BillAddress_Addr3"
                            FieldValues &= ",@BillAddress_Addr3"
                        End If

                        If Not typeOfListQB.BillAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", typeOfListQB.BillAddress_Addr4)
                            FieldNames &= ",BillAddress_Addr4"
                            FieldValues &= ",@BillAddress_Addr4"
                        End If

                        If Not typeOfListQB.BillAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", typeOfListQB.BillAddress_Addr5)
                            FieldNames &= ",BillAddress_Addr5"
                            FieldValues &= ",@BillAddress_Addr5"
                        End If

                        If Not typeOfListQB.BillAddress_City = "" Then
                            .Parameters.AddWithValue("@BillAddress_City", typeOfListQB.BillAddress_City)
                            FieldNames &= ",BillAddress_City"
                            FieldValues &= ",@BillAddress_City"
                        End If

                        If Not typeOfListQB.BillAddress_State = "" Then
                            .Parameters.AddWithValue("@BillAddress_State", typeOfListQB.BillAddress_State)
                            FieldNames &= ",BillAddress_State"
                            FieldValues &= ",@BillAddress_State"
                        End If

                        If Not typeOfListQB.BillAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", typeOfListQB.BillAddress_PostalCode)
                            FieldNames &= ",BillAddress_PostalCode"
                            FieldValues &= ",@BillAddress_PostalCode"
                        End If

                        If Not typeOfListQB.BillAddress_Country = "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", typeOfListQB.BillAddress_Country)
                            FieldNames &= ",BillAddress_Country"
                            FieldValues &= ",@BillAddress_Country"
                        End If

                        If Not typeOfListQB.BillAddress_Note = "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", typeOfListQB.BillAddress_Note)
                            FieldNames &= ",BillAddress_Note"
                            FieldValues &= ",@BillAddress_Note"
                        End If

                        ' Ship address lines are inserted under the same rule as the bill address:
                        ' only the lines present in the source are listed.
                        If Not typeOfListQB.ShipAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", typeOfListQB.ShipAddress_Addr1)
                            FieldNames &= ",ShipAddress_Addr1"
                            FieldValues &= ",@ShipAddress_Addr1"
                        End If

                        If Not typeOfListQB.ShipAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", typeOfListQB.ShipAddress_Addr2)
                            FieldNames &= ",ShipAddress_Addr2"
                            FieldValues &= ",@ShipAddress_Addr2"
                        End If

                        If Not typeOfListQB.ShipAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", typeOfListQB.ShipAddress_Addr3)
                            FieldNames &= ",ShipAddress_Addr3"
                            FieldValues &= ",@ShipAddress_Addr3"
                        End If

                        If Not typeOfListQB.ShipAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", typeOfListQB.ShipAddress_Addr4)
                            FieldNames &= ",ShipAddress_Addr4"
                            FieldValues &= ",@ShipAddress_Addr4"
                        End If

                        If Not typeOfListQB.ShipAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", typeOfListQB.ShipAddress_Addr5)
                            FieldNames &= ",ShipAddress_Addr5"
                            FieldValues &= ",@ShipAddress_Addr5"
                        End If

                        If Not typeOfListQB.ShipAddress_City = "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", typeOfListQB.ShipAddress_City)
                            FieldNames &= ",ShipAddress_City"
                            FieldValues &= ",@ShipAddress_City"
                        End If

                        If Not typeOfListQB.ShipAddress_State = "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", typeOfListQB.ShipAddress_State)
                            FieldNames &= ",ShipAddress_State"
                            FieldValues &= ",@ShipAddress_State"
                        End If

                        If Not typeOfListQB.ShipAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", typeOfListQB.ShipAddress_PostalCode)
                            FieldNames &= ",ShipAddress_PostalCode"
                            FieldValues &= ",@ShipAddress_PostalCode"
                        End If

                        If Not typeOfListQB.ShipAddress_Country = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", typeOfListQB.ShipAddress_Country)
                            FieldNames &= ",ShipAddress_Country"
                            FieldValues &= ",@ShipAddress_Country"
                        End If

                        If Not typeOfListQB.ShipAddress_Note = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", typeOfListQB.ShipAddress_Note)
                            FieldNames &= ",ShipAddress_Note"
                            FieldValues &= ",@ShipAddress_Note"
                        End If

                        ' Flags on insert are parsed with Convert.ToBoolean as in the update. Text
                        ' such as "1" or "yes" still throws, and the invoice row is not inserted.
                        If Not typeOfListQB.IsPending = "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(typeOfListQB.IsPending))
                            FieldNames &= ",IsPending"
                            FieldValues &= ",@IsPending"
                        End If

                        If Not typeOfListQB.IsFinanceCharge = "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(typeOfListQB.IsFinanceCharge))
                            FieldNames &= ",IsFinanceCharge"
                            FieldValues &= ",@IsFinanceCharge"
                        End If

                        If Not typeOfListQB.PONumber = "" Then
                            .Parameters.AddWithValue("@PONumber", typeOfListQB.PONumber)
                            FieldNames &= ",PONumber"
                            FieldValues &= ",@PONumber"
                        End If

                        If Not typeOfListQB.TermsRef_ListID = "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", typeOfListQB.TermsRef_ListID)
                            FieldNames &= ",TermsRef_ListID"
                            FieldValues &= ",@TermsRef_ListID"
                        End If

                        If Not typeOfListQB.TermsRef_FullName = "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", typeOfListQB.TermsRef_FullName)
                            FieldNames &= ",TermsRef_FullName"
                            FieldValues &= ",@TermsRef_FullName"
                        End If

                        ' DueDate and ShipDate are read with the current culture on insert as
                        ' well, so day and month order follow the machine's regional settings.
                        If Not typeOfListQB.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(typeOfListQB.DueDate))
                            FieldNames &= ",DueDate"
                            FieldValues &= ",@DueDate"
                        End If

                        If Not typeOfListQB.SalesRepRef_ListID = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", typeOfListQB.SalesRepRef_ListID)
                            FieldNames &= ",SalesRepRef_ListID"
                            FieldValues &= ",@SalesRepRef_ListID"
                        End If

                        If Not typeOfListQB.SalesRepRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", typeOfListQB.SalesRepRef_FullName)
                            FieldNames &= ",SalesRepRef_FullName"
                            FieldValues &= ",@SalesRepRef_FullName"
                        End If

                        If Not typeOfListQB.FOB = "" Then
                            .Parameters.AddWithValue("@FOB", typeOfListQB.FOB)
                            FieldNames &= ",FOB"
                            FieldValues &= ",@FOB"
                        End If

                        If Not typeOfListQB.ShipDate = "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(typeOfListQB.ShipDate))
                            FieldNames &= ",ShipDate"
                            FieldValues &= ",@ShipDate"
                        End If

                        If Not typeOfListQB.ShipMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", typeOfListQB.ShipMethodRef_ListID)
                            FieldNames &= ",ShipMethodRef_ListID"
                            FieldValues &= ",@ShipMethodRef_ListID"
                        End If

                        If Not typeOfListQB.ShipMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", typeOfListQB.ShipMethodRef_FullName)
                            FieldNames &= ",ShipMethodRef_FullName"
                            FieldValues &= ",@ShipMethodRef_FullName"
                        End If

                        ' Amounts on insert use the same current-culture Convert.ToDecimal as the
                        ' update branch. On one machine, both branches read a given text the same
                        ' way.
                        If Not typeOfListQB.Subtotal = "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(typeOfListQB.Subtotal))
                            FieldNames &= ",Subtotal"
                            FieldValues &= ",@Subtotal"
                        End If

                        If Not typeOfListQB.ItemSalesTaxRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", typeOfListQB.ItemSalesTaxRef_ListID)
                            FieldNames &= ",ItemSalesTaxRef_ListID"
                            FieldValues &= ",@ItemSalesTaxRef_ListID"
                        End If

                        If Not typeOfListQB.ItemSalesTaxRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", typeOfListQB.ItemSalesTaxRef_FullName)
                            FieldNames &= ",ItemSalesTaxRef_FullName"
                            FieldValues &= ",@ItemSalesTaxRef_FullName"
                        End If

                        If Not typeOfListQB.SalesTaxPercentage = "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(typeOfListQB.SalesTaxPercentage))
                            FieldNames &= ",SalesTaxPercentage"
                            FieldValues &= ",@SalesTaxPercentage"
                        End If

                        If Not typeOfListQB.SalesTaxTotal = "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(typeOfListQB.SalesTaxTotal))
                            FieldNames &= ",SalesTaxTotal"
                            FieldValues &= ",@SalesTaxTotal"
                        End If

                        If Not typeOfListQB.AppliedAmount = "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(typeOfListQB.AppliedAmount))
                            FieldNames &= ",AppliedAmount"
                            FieldValues &= ",@AppliedAmount"
                        End If

                        If Not typeOfListQB.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(typeOfListQB.BalanceRemaining))
                            FieldNames &= ",BalanceRemaining"
                            FieldValues &= ",@BalanceRemaining"
                        End If

                        ' On insert, only the halves of the currency pair that are present are
                        ' written. A ListID with no FullName gives one column.
                        If Not typeOfListQB.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", typeOfListQB.CurrencyRef_ListID)
                            FieldNames &= ",CurrencyRef_ListID"
                            FieldValues &= ",@CurrencyRef_ListID"
                        End If

                        If Not typeOfListQB.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", typeOfListQB.CurrencyRef_FullName)
                            FieldNames &= ",CurrencyRef_FullName"
                            FieldValues &= ",@CurrencyRef_FullName"
                        End If

                        If Not typeOfListQB.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(typeOfListQB.ExchangeRate))
                            FieldNames &= ",ExchangeRate"
                            FieldValues &= ",@ExchangeRate"
                        End If

                        If Not typeOfListQB.BalRemainingInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(typeOfListQB.BalRemainingInHomeCurrency))
                            FieldNames &= ",BalRemainingInHomeCurrency"
                            FieldValues &= ",@BalRemainingInHomeCurrency"
                        End If

                        ' An empty memo on insert leaves the Memo column out, while on update it
                        ' writes NULL. Every always-set text column differs between the two
                        ' branches in this way.
                        If Not typeOfListQB.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", typeOfListQB.Memo)
                            FieldNames &= ",Memo"
                            FieldValues &= ",@Memo"
                        End If

                        ' IsPaid is left out on insert when empty, so the column takes its default
                        ' value.
                        If Not typeOfListQB.IsPaid = "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(typeOfListQB.IsPaid))
                            FieldNames &= ",IsPaid"
                            FieldValues &= ",@IsPaid"
                        End If

                        If Not typeOfListQB.CustomerMsgRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", typeOfListQB.CustomerMsgRef_ListID)
                            FieldNames &= ",CustomerMsgRef_ListID"
                            FieldValues &= ",@CustomerMsgRef_ListID"
                        End If

                        If Not typeOfListQB.CustomerMsgRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", typeOfListQB.CustomerMsgRef_FullName)
                            FieldNames &= ",CustomerMsgRef_FullName"
                            FieldValues &= ",@CustomerMsgRef_FullName"
                        End If

                        If Not typeOfListQB.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(typeOfListQB.IsToBePrinted))
                            FieldNames &= ",IsToBePrinted"
                            FieldValues &= ",@IsToBePrinted"
                        End If

                        If Not typeOfListQB.IsToBeEmailed = "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(typeOfListQB.IsToBeEmailed))
                            FieldNames &= ",IsToBeEmailed"
                            FieldValues &= ",@IsToBeEmailed"
                        End If

                        If Not typeOfListQB.IsTaxIncluded = "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(typeOfListQB.IsTaxIncluded))
                            FieldNames &= ",IsTaxIncluded"
                            FieldValues &= ",@IsTaxIncluded"
                        End If

                        If Not typeOfListQB.CustSalesTaxCodeRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", typeOfListQB.CustSalesTaxCodeRef_ListID)
                            FieldNames &= ",CustSalesTaxCodeRef_ListID"
                            FieldValues &= ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If Not typeOfListQB.CustSalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", typeOfListQB.CustSalesTaxCodeRef_FullName)
                            FieldNames &= ",CustSalesTaxCodeRef_FullName"
                            FieldValues &= ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If Not typeOfListQB.SuggestedDiscountAmount = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(typeOfListQB.SuggestedDiscountAmount))
                            FieldNames &= ",SuggestedDiscountAmount"
                            FieldValues &= ",@SuggestedDiscountAmount"
                        End If

                        If Not typeOfListQB.SuggestedDiscountDate = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(typeOfListQB.SuggestedDiscountDate))
                            FieldNames &= ",SuggestedDiscountDate"
                            FieldValues &= ",@SuggestedDiscountDate"
                        End If

                        If Not typeOfListQB.Other = "" Then
                            .Parameters.AddWithValue("@Other", typeOfListQB.Other)
                            FieldNames &= ",Other"
                            FieldValues &= ",@Other"
                        End If

                        ' ExternalGUID is sent as text and not parsed into a Guid, so its format
                        ' is not checked here.
                        If Not typeOfListQB.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", typeOfListQB.ExternalGUID)
                            FieldNames &= ",ExternalGUID"
                            FieldValues &= ",@ExternalGUID"
                        End If

                        ' Unlike the other insert columns, the fifteen custom fields are always
                        ' listed, with DBNull when empty. Every insert therefore names them, and
                        ' the table must have all fifteen columns.
                        If Not typeOfListQB.CustomField1 = "" Then
                            .Parameters.AddWithValue("@CustomField1", typeOfListQB.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The name and placeholder are appended outside the If. That placement is
                        ' what makes each custom column unconditional on insert.
                        FieldNames &= ",CustomField1"
                        FieldValues &= ",@CustomField1"

                        If Not typeOfListQB.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", typeOfListQB.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField2"
                        FieldValues &= ",@CustomField2"

                        If Not typeOfListQB.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", typeOfListQB.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField3"
                        FieldValues &= ",@CustomField3"

                        If Not typeOfListQB.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", typeOfListQB.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField4"
                        FieldValues &= ",@CustomField4"

                        If Not typeOfListQB.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", typeOfListQB.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField5"
                        FieldValues &= ",@CustomField5"

                        If Not typeOfListQB.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", typeOfListQB.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField6"
                        FieldValues &= ",@CustomField6"

                        If Not typeOfListQB.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", typeOfListQB.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField7"
                        FieldValues &= ",@CustomField7"

                        If Not typeOfListQB.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", typeOfListQB.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField8"
                        FieldValues &= ",@CustomField8"

                        If Not typeOfListQB.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", typeOfListQB.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField9"
                        FieldValues &= ",@CustomField9"

                        If Not typeOfListQB.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", typeOfListQB.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField10"
                        FieldValues &= ",@CustomField10"

                        If Not typeOfListQB.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", typeOfListQB.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField11"
                        FieldValues &= ",@CustomField11"

                        If Not typeOfListQB.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", typeOfListQB.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField12"
                        FieldValues &= ",@CustomField12"

                        If Not typeOfListQB.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", typeOfListQB.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField13"
                        FieldValues &= ",@CustomField13"

                        If Not typeOfListQB.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", typeOfListQB.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField14"
                        FieldValues &= ",@CustomField14"

                        If Not typeOfListQB.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", typeOfListQB.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        FieldNames &= ",CustomField15"
                        FieldValues &= ",@CustomField15"

                        ' UserData is included only when the source has text. An empty UserData
                        ' leaves the column to its default.
                        If Not typeOfListQB.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", typeOfListQB.UserData)
                            FieldNames &= ",UserData"
                            FieldValues &= ",@UserData"
                        End If

                        ' The same setting decides LSData here as in the update branch, so the
                        ' insert and update paths handle the marker alike.
                        If gSetLSDataQBAddedQBUpdated Then
                            ' The same LSData rule as in the update: equal timestamps give
                            ' QBAdded, a creation time earlier than the modification time gives
                            ' QBUpdated, and any other case omits the column. Empty or unreadable
                            ' timestamps throw, and the record is skipped.
                            If DateTime.Parse(typeOfListQB.TimeCreated) = DateTime.Parse(typeOfListQB.TimeModified) Then
                                ' The literal here is the same as in the update branch, so rows
                                ' marked on either path carry identical markers.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                FieldNames &= ",LSData"
                                FieldValues &= ",@LSData"
                            ElseIf DateTime.Parse(typeOfListQB.TimeCreated) < DateTime.Parse(typeOfListQB.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                FieldNames &= ",LSData"
                                FieldValues &= ",@LSData"
                            End If
                        End If

                        ' Worked example: with only TxnID and TimeCreated present and all custom
                        ' fields empty, this builds "INSERT INTO invoice (
                        ' TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TimeCreated,@CustomField1,...,@CustomField15 )".
                        sqlQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' The finished text is assigned in one step. The command is not run until
                        ' ExecuteNonQuery below.
                        .CommandText = sqlQuery

                    End With

                    ' If the server rejects the row, for example through a constraint or a column
                    ' the table lacks, the exception goes to the catch and gRowsAdded is not
                    ' advanced.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command leaves oConnSQL open for the next record.
                    commandSQL.Dispose()
                    ' This counts insert statements that ran without error.
                    gRowsAdded += 1

                End If

                ' Progress counts only rows that were written, added plus updated, against
                ' gtotalRecord. If any record fails, the reported count never reaches the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals are summed only for invoices whose row was written, because a
                ' failure above jumps to the catch before this point. They serve as the
                ' denominators for the child-row progress events in the passes below.
                totalLinkedTxn += typeOfListQB.linkedTxnList.Count
                ' Like the other two totals, this sums line items only over invoices whose row was
                ' written, so it can be smaller than the number of lines actually inserted in the
                ' pass below.
                totalInvoiceLineRet += typeOfListQB.invoiceLineRetList.Count
                ' Only group rows are counted here. Lines nested inside groups add nothing to any
                ' of the three totals.
                totalInvoiceLineGroupRet += typeOfListQB.invoiceLineGroupRetList.Count

            Catch ex As Exception
                ' One failing record is logged with its TxnID and the loop moves on to the next
                ' record. The counters, the progress event and the child totals are not advanced
                ' for the failed record.
                glog.LogEntry(gError, "Error Populating Sql Sever db. Invoice TxnID:" & typeOfListQB.TxnID & ". " & ex.Message, gMyName, False)
                ' The same failure is also recorded through NewError under TableNameQB, in
                ' addition to the log entry above.
                NewError(TableNameQB, "Populating Sql Sever", ex.Message, "")

            End Try

        Next

        ' Child tables are filled in three separate passes that run after every invoice row has
        ' been handled: linked transactions first, then line items, then grouped line items. Each
        ' pass walks the whole input list, so children are written even for an invoice whose own
        ' row failed in the loop above.
        If gSupportSubTablesPopulate Then
            'It's time to populate SubTables

            'LinkedTxn
            For Each typeOfListQB In _invoiceList
                ' An invoice with an empty list never reaches the delete. Whatever linkedtxnret
                ' rows it already had are left in place, so removing every linked transaction at
                ' the source does not clear them here.
                If typeOfListQB.linkedTxnList.Count > 0 Then
                    ' The Try covers one invoice's linked transactions. A failure ends that
                    ' invoice's rows, and the pass moves on to the next invoice.
                    Try
                        ' In the child passes, cancellation is checked once per invoice. Once an
                        ' invoice's delete and inserts have started, they run to the end before
                        ' the next check.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the line-item and grouped-line passes, which
                            ' come later in the method.
                            Exit Sub
                        End If

                        ' The delete runs before any insert so that the rows for this invoice are
                        ' replaced rather than added to. Each insert below is its own command. If
                        ' one of them fails, the remaining rows for this invoice are skipped, the
                        ' earlier delete is not undone here, and only the rows inserted before the
                        ' failure remain.
                        DeleteChildRecordFromDB("linkedtxnret", typeOfListQB.TxnID)
                        ' The child table name is announced before its rows are sent, and cleared
                        ' with an empty name once this invoice is done.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' The status line is raised once per invoice, not once per linked row.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' count3 is declared inside the Try, so it starts again at zero for each
                        ' invoice.
                        Dim count3 As Long = 0

                        ' childQB walks the invoice's linked transactions in list order, and the
                        ' rows are inserted in that order.
                        For Each childQB In typeOfListQB.linkedTxnList
                            ' The increment comes before the event, so the first row is reported
                            ' as 1, not 0.
                            count3 += 1
                            ' count3 restarts at 1 for each invoice, while the total passed with
                            ' it was summed over all invoices.
                            RaiseEvent ChildRecordEvent(count3, totalLinkedTxn)
                            FieldNames = ""
                            FieldValues = ""

                            ' Each linked row gets an INSERT statement of its own.
                            sqlQuery = "INSERT INTO linkedtxnret ( "

                            ' One command per child row, so every insert carries only that row's
                            ' parameters.
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' childQB.TxnID comes from the linked-transaction object, not from
                                ' the invoice. Only fields of the child object are written to this
                                ' row.
                                If Not childQB.TxnID = "" Then
                                    .Parameters.AddWithValue("@TxnID", childQB.TxnID)
                                    FieldNames &= "TxnID"
                                    FieldValues &= "@TxnID"
                                End If

                                ' TxnType, RefNumber and LinkType are plain text and are left out
                                ' of the insert when empty.
                                If Not childQB.TxnType = "" Then
                                    .Parameters.AddWithValue("@TxnType", childQB.TxnType)
                                    FieldNames &= ",TxnType"
                                    FieldValues &= ",@TxnType"
                                End If

                                If Not childQB.TxnDate = "" Then
                                    ' The linked transaction date is read with the current
                                    ' culture, like the other dates in this method.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(childQB.TxnDate))
                                    FieldNames &= ",TxnDate"
                                    FieldValues &= ",@TxnDate"
                                End If

                                If Not childQB.RefNumber = "" Then
                                    .Parameters.AddWithValue("@RefNumber", childQB.RefNumber)
                                    FieldNames &= ",RefNumber"
                                    FieldValues &= ",@RefNumber"
                                End If

                                If Not childQB.LinkType = "" Then
                                    .Parameters.AddWithValue("@LinkType", childQB.LinkType)
                                    FieldNames &= ",LinkType"
                                    FieldValues &= ",@LinkType"
                                End If

                                ' Amount is converted with the current culture and is omitted when
                                ' empty. Text that cannot be read throws and ends this invoice's
                                ' linked rows.
                                If Not childQB.Amount = "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childQB.Amount))
                                    FieldNames &= ",Amount"
                                    FieldValues &= ",@Amount"
                                End If

                                ' PARENT_IDKEY is omitted when empty, so the linked row then has
                                ' no parent key of its own.
                                If Not childQB.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childQB.PARENT_IDKEY)
                                    FieldNames &= ",PARENT_IDKEY"
                                    FieldValues &= ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is
                                ' omitted. Any other value is sent as text, and SQL Server
                                ' converts it to the column type; text it cannot convert fails the
                                ' insert.
                                If childQB.SeqNum <> -1 Then
                                    ' Only -1 counts as absent. Worked example: a SeqNum of 0 is
                                    ' written as "0".
                                    .Parameters.AddWithValue("@SeqNum", childQB.SeqNum.ToString)
                                    FieldNames &= ",SeqNum"
                                    FieldValues &= ",@SeqNum"
                                End If

                                ' Worked example: with only TxnID and Amount present, this gives
                                ' "INSERT INTO linkedtxnret ( TxnID,Amount ) VALUES (
                                ' @TxnID,@Amount )".
                                sqlQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery

                            End With

                            ' Each linked row is a separate round trip to the server.
                            commandSQL.ExecuteNonQuery()
                            ' Disposing each child command keeps the connection open for the next
                            ' row.
                            commandSQL.Dispose()

                        Next

                        ' An empty name signals that this invoice's child rows are finished.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure here stops the remaining linked transactions for this invoice
                        ' only. The next invoice is still processed.
                        glog.LogEntry(gError, "Error Populating Sql Sever db. LinkedTxnRet TxnID:" & typeOfListQB.TxnID & ". " & ex.Message, gMyName, False)
                        ' The log entry above carries the invoice TxnID. NewError receives only
                        ' the message and the context text.
                        NewError(TableNameQB, "Populating Sql Sever", ex.Message, "")

                    End Try

                End If
            Next

            ' Line items are replaced per invoice in the same way as linked transactions. The
            ' delete is keyed on the invoice TxnID.
            For Each typeOfListQB In _invoiceList
                ' Count is read outside the Try, so each invoice's list must exist. A list that is
                ' Nothing would raise an error that no catch in this pass handles.
                If typeOfListQB.invoiceLineRetList.Count > 0 Then
                    ' The Try covers one invoice's line items, so a failure affects that invoice
                    ' alone.
                    Try
                        ' Same per-invoice cancel check as the linked-transaction pass. A cancel
                        ' here leaves line items and grouped line items for the remaining invoices
                        ' as they were.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the grouped-line pass for every invoice.
                            Exit Sub
                        End If

                        ' Old line items for this invoice go before the new ones are inserted. An
                        ' invoice with no line items in the source keeps its old rows, because the
                        ' If above skips it.
                        DeleteChildRecordFromDB("invoicelineret", typeOfListQB.TxnID)
                        ' ChildTableEvent names the table for listeners before any of its rows are
                        ' reported.
                        RaiseEvent ChildTableEvent("InvoiceLineRet")
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")

                        ' count3 starts again at zero for each invoice, as in the
                        ' linked-transaction pass.
                        Dim count3 As Long = 0

                        For Each childQB In typeOfListQB.invoiceLineRetList
                            count3 += 1
                            ' Worked example: two written invoices with 3 and 2 lines give a total
                            ' of 5, and the events run (1,5), (2,5), (3,5), then (1,5), (2,5).
                            RaiseEvent ChildRecordEvent(count3, totalInvoiceLineRet)
                            FieldNames = ""
                            FieldValues = ""

                            ' Each line item gets an INSERT into invoicelineret of its own.
                            sqlQuery = "INSERT INTO invoicelineret ( "

                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma, so every later
                                ' column relies on it being present and first.
                                If Not childQB.TxnLineID = "" Then
                                    ' TxnLineID is the line's own identifier, taken from the child
                                    ' object.
                                    .Parameters.AddWithValue("@TxnLineID", childQB.TxnLineID)
                                    FieldNames &= "TxnLineID"
                                    FieldValues &= "@TxnLineID"
                                End If

                                ' Each half of the item reference pair is written only when
                                ' present.
                                If Not childQB.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", childQB.ItemRef_ListID)
                                    FieldNames &= ",ItemRef_ListID"
                                    FieldValues &= ",@ItemRef_ListID"
                                End If

                                If Not childQB.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", childQB.ItemRef_FullName)
                                    FieldNames &= ",ItemRef_FullName"
                                    FieldValues &= ",@ItemRef_FullName"
                                End If

                                If Not childQB.Desc = "" Then
                                    .Parameters.AddWithValue("@FooDesc", childQB.Desc)
                                    ' DESC is a reserved word in T-SQL, so the column name must
                                    ' stay in square brackets or the INSERT fails to parse. The
                                    ' parameter name only has to match its placeholder in
                                    ' FieldValues; it does not have to match the column.
                                    FieldNames &= ",[Desc]"
                                    FieldValues &= ",@FooDesc"
                                End If

                                If Not childQB.Quantity = "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount are read
                                    ' with the current culture. Unreadable text throws and stops
                                    ' this invoice's remaining line items.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childQB.Quantity))
                                    FieldNames &= ",Quantity"
                                    FieldValues &= ",@Quantity"
                                End If

                                ' UnitOfMeasure is stored as text, with no conversion.
                                If Not childQB.UnitOfMeasure = "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", childQB.UnitOfMeasure)
                                    FieldNames &= ",UnitOfMeasure"
                                    FieldValues &= ",@UnitOfMeasure"
                                End If

                                ' The override unit-of-measure set reference is two text columns,
                                ' each optional.
                                If Not childQB.OverrideUOMSetRef_ListID = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", childQB.OverrideUOMSetRef_ListID)
                                    FieldNames &= ",OverrideUOMSetRef_ListID"
                                    FieldValues &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If Not childQB.OverrideUOMSetRef_FullName = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", childQB.OverrideUOMSetRef_FullName)
                                    FieldNames &= ",OverrideUOMSetRef_FullName"
                                    FieldValues &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate and RatePercent are separate columns. A line may carry
                                ' either, both or neither.
                                If Not childQB.Rate = "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(childQB.Rate))
                                    FieldNames &= ",Rate"
                                    FieldValues &= ",@Rate"
                                End If

                                If Not childQB.RatePercent = "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(childQB.RatePercent))
                                    FieldNames &= ",RatePercent"
                                    FieldValues &= ",@RatePercent"
                                End If

                                ' The line's class reference is separate from the invoice's
                                ' ClassRef and is written to invoicelineret only.
                                If Not childQB.ClassRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", childQB.ClassRef_ListID)
                                    FieldNames &= ",ClassRef_ListID"
                                    FieldValues &= ",@ClassRef_ListID"
                                End If

                                If Not childQB.ClassRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", childQB.ClassRef_FullName)
                                    FieldNames &= ",ClassRef_FullName"
                                    FieldValues &= ",@ClassRef_FullName"
                                End If

                                ' A line's Amount is taken from the source, not computed from
                                ' Quantity and Rate. Worked example: Quantity 2, Rate 5 and Amount
                                ' "9" store 9.
                                If Not childQB.Amount = "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childQB.Amount))
                                    FieldNames &= ",Amount"
                                    FieldValues &= ",@Amount"
                                End If

                                ' TaxAmount is optional. An empty value leaves the column out.
                                If Not childQB.TaxAmount = "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(childQB.TaxAmount))
                                    FieldNames &= ",TaxAmount"
                                    FieldValues &= ",@TaxAmount"
                                End If

                                ' The site and site-location references are stored as four
                                ' optional text columns.
                                If Not childQB.InvSiteRef_ListID = "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", childQB.InvSiteRef_ListID)
                                    FieldNames &= ",InvSiteRef_ListID"
                                    FieldValues &= ",@InvSiteRef_ListID"
                                End If

                                If Not childQB.InvSiteRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", childQB.InvSiteRef_FullName)
                                    FieldNames &= ",InvSiteRef_FullName"
                                    FieldValues &= ",@InvSiteRef_FullName"
                                End If

                                If Not childQB.InvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", childQB.InvSiteLocRef_ListID)
                                    FieldNames &= ",InvSiteLocRef_ListID"
                                    FieldValues &= ",@InvSiteLocRef_ListID"
                                End If

                                If Not childQB.InvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", childQB.InvSiteLocRef_FullName)
                                    FieldNames &= ",InvSiteLocRef_FullName"
                                    FieldValues &= ",@InvSiteLocRef_FullName"
                                End If

                                ' Serial and lot numbers are text, so values with leading zeros or
                                ' letters are stored unchanged.
                                If Not childQB.SerialNumber = "" Then
                                    .Parameters.AddWithValue("@SerialNumber", childQB.SerialNumber)
                                    FieldNames &= ",SerialNumber"
                                    FieldValues &= ",@SerialNumber"
                                End If

                                If Not childQB.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", childQB.LotNumber)
                                    FieldNames &= ",LotNumber"
                                    FieldValues &= ",@LotNumber"
                                End If

                                If Not childQB.ServiceDate = "" Then
                                    ' ServiceDate is read with the current culture, and an empty
                                    ' value leaves the column out.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(childQB.ServiceDate))
                                    FieldNames &= ",ServiceDate"
                                    FieldValues &= ",@ServiceDate"
                                End If

                                ' The line's sales tax code pair is optional on insert, like each
                                ' reference written to this table.
                                If Not childQB.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", childQB.SalesTaxCodeRef_ListID)
                                    FieldNames &= ",SalesTaxCodeRef_ListID"
                                    FieldValues &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If Not childQB.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", childQB.SalesTaxCodeRef_FullName)
                                    FieldNames &= ",SalesTaxCodeRef_FullName"
                                    FieldValues &= ",@SalesTaxCodeRef_FullName"
                                End If

                                If Not childQB.IsTaxable = "" Then
                                    ' IsTaxable accepts only "true" or "false", in any letter
                                    ' case.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(childQB.IsTaxable))
                                    FieldNames &= ",IsTaxable"
                                    FieldValues &= ",@IsTaxable"
                                End If

                                ' Other1 and Other2 are free text columns, included only when
                                ' present.
                                If Not childQB.Other1 = "" Then
                                    .Parameters.AddWithValue("@Other1", childQB.Other1)
                                    FieldNames &= ",Other1"
                                    FieldValues &= ",@Other1"
                                End If

                                If Not childQB.Other2 = "" Then
                                    .Parameters.AddWithValue("@Other2", childQB.Other2)
                                    FieldNames &= ",Other2"
                                    FieldValues &= ",@Other2"
                                End If

                                ' LinkToTxn_TxnID and LinkToTxn_TxnLineID are copied as given. No
                                ' lookup here checks that the linked transaction exists.
                                If Not childQB.LinkToTxn_TxnID = "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", childQB.LinkToTxn_TxnID)
                                    FieldNames &= ",LinkToTxn_TxnID"
                                    FieldValues &= ",@LinkToTxn_TxnID"
                                End If

                                If Not childQB.LinkToTxn_TxnLineID = "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", childQB.LinkToTxn_TxnLineID)
                                    FieldNames &= ",LinkToTxn_TxnLineID"
                                    FieldValues &= ",@LinkToTxn_TxnLineID"
                                End If

                                ' The custom fields are always listed on line-item inserts, with
                                ' DBNull when empty, so invoicelineret must have all fifteen
                                ' columns.
                                If Not childQB.CustomField1 = "" Then
                                    .Parameters.AddWithValue("@CustomField1", childQB.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField1"
                                FieldValues &= ",@CustomField1"

                                If Not childQB.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", childQB.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField2"
                                FieldValues &= ",@CustomField2"

                                If Not childQB.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", childQB.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField3"
                                FieldValues &= ",@CustomField3"

                                If Not childQB.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", childQB.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField4"
                                FieldValues &= ",@CustomField4"

                                If Not childQB.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", childQB.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField5"
                                FieldValues &= ",@CustomField5"

                                If Not childQB.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", childQB.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField6"
                                FieldValues &= ",@CustomField6"

                                If Not childQB.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", childQB.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField7"
                                FieldValues &= ",@CustomField7"

                                If Not childQB.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", childQB.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField8"
                                FieldValues &= ",@CustomField8"

                                If Not childQB.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", childQB.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField9"
                                FieldValues &= ",@CustomField9"

                                If Not childQB.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", childQB.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField10"
                                FieldValues &= ",@CustomField10"

                                If Not childQB.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", childQB.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField11"
                                FieldValues &= ",@CustomField11"

                                If Not childQB.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", childQB.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField12"
                                FieldValues &= ",@CustomField12"

                                If Not childQB.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", childQB.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField13"
                                FieldValues &= ",@CustomField13"

                                If Not childQB.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", childQB.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField14"
                                FieldValues &= ",@CustomField14"

                                If Not childQB.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", childQB.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField15"
                                FieldValues &= ",@CustomField15"

                                ' PARENT_IDKEY is optional on a line. When it is empty, this
                                ' insert sets no parent key for the row.
                                If Not childQB.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childQB.PARENT_IDKEY)
                                    FieldNames &= ",PARENT_IDKEY"
                                    FieldValues &= ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when set. Top-level lines
                                ' normally leave it empty, so the column is omitted for them.
                                If Not childQB.GroupPARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", childQB.GroupPARENT_IDKEY)
                                    FieldNames &= ",GroupPARENT_IDKEY"
                                    FieldValues &= ",@GroupPARENT_IDKEY"
                                End If

                                ' The SeqNum rule matches the linked-transaction pass: -1 leaves
                                ' the column out, and any other value is sent as text.
                                If childQB.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childQB.SeqNum.ToString)
                                    FieldNames &= ",SeqNum"
                                    FieldValues &= ",@SeqNum"
                                End If

                                ' The two lists must stay in the same order and have the same
                                ' length. Each name in FieldNames pairs by position with the
                                ' placeholder in FieldValues.
                                sqlQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                ' The command uses oConnSQL, the same connection as every other
                                ' statement in this method.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery

                            End With

                            commandSQL.ExecuteNonQuery()
                            ' Disposing the command releases it after its single use and leaves
                            ' the connection open.
                            commandSQL.Dispose()

                        Next

                        ' This event is inside the Try, so it is raised only when every line of
                        ' this invoice went in. After a failure the catch runs instead.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure here stops the remaining line items for this invoice only.
                        ' Line items already inserted for it stay.
                        glog.LogEntry(gError, "Error Populating Sql Sever db. InvoiceLineRet TxnID:" & typeOfListQB.TxnID & ". " & ex.Message, gMyName, False)
                        ' NewError receives only the message. The failing invoice is identified by
                        ' the log entry above.
                        NewError(TableNameQB, "Populating Sql Sever", ex.Message, "")

                    End Try

                End If
            Next

            ' The grouped-line pass runs last, after the linked transactions and top-level lines
            ' of every invoice.
            For Each typeOfListQB In _invoiceList
                ' An invoice with no grouped lines keeps its earlier group rows and their nested
                ' lines.
                If typeOfListQB.invoiceLineGroupRetList.Count > 0 Then
                    ' The Try covers one invoice's groups and all their nested lines.
                    Try
                        ' A cancel in this last pass leaves the linked transactions and line items
                        ' from the earlier passes already written.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here skips group rows and nested lines for this invoice and
                            ' every later one.
                            Exit Sub
                        End If

                        ' Group rows are replaced per invoice. Their nested lines are then
                        ' replaced per group, further down.
                        DeleteChildRecordFromDB("invoicelinegroupret", typeOfListQB.TxnID)
                        RaiseEvent ChildTableEvent("InvoiceLineGroupRet")
                        ' The status line is raised once per invoice, before its first group.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")

                        ' count3 starts again at zero for each invoice and counts groups only.
                        Dim count3 As Long = 0

                        ' Groups are inserted in list order, and each group's nested lines follow
                        ' it at once.
                        For Each childQB In typeOfListQB.invoiceLineGroupRetList
                            count3 += 1
                            ' Only group rows drive this progress event.
                            RaiseEvent ChildRecordEvent(count3, totalInvoiceLineGroupRet)
                            FieldNames = ""
                            FieldValues = ""

                            ' Group rows go to invoicelinegroupret, separate from the line table.
                            sqlQuery = "INSERT INTO invoicelinegroupret ( "

                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()

                                ' As in the line-item insert, TxnLineID must come first because it
                                ' is the only item without a leading comma.
                                If Not childQB.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childQB.TxnLineID)
                                    FieldNames &= "TxnLineID"
                                    FieldValues &= "@TxnLineID"
                                End If

                                ' Each half of the item group reference is optional and written
                                ' only when present.
                                If Not childQB.ItemGroupRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", childQB.ItemGroupRef_ListID)
                                    FieldNames &= ",ItemGroupRef_ListID"
                                    FieldValues &= ",@ItemGroupRef_ListID"
                                End If

                                If Not childQB.ItemGroupRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", childQB.ItemGroupRef_FullName)
                                    FieldNames &= ",ItemGroupRef_FullName"
                                    FieldValues &= ",@ItemGroupRef_FullName"
                                End If

                                If Not childQB.Desc = "" Then
                                    ' The group's Desc uses the same bracketed column name and
                                    ' @FooDesc placeholder as the line-item insert.
                                    .Parameters.AddWithValue("@FooDesc", childQB.Desc)
                                    FieldNames &= ",[Desc]"
                                    FieldValues &= ",@FooDesc"
                                End If

                                ' The group Quantity is read with the current culture, like the
                                ' other numbers.
                                If Not childQB.Quantity = "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childQB.Quantity))
                                    FieldNames &= ",Quantity"
                                    FieldValues &= ",@Quantity"
                                End If

                                If Not childQB.UnitOfMeasure = "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", childQB.UnitOfMeasure)
                                    FieldNames &= ",UnitOfMeasure"
                                    FieldValues &= ",@UnitOfMeasure"
                                End If

                                ' The override unit-of-measure set on a group is stored as two
                                ' optional text columns, as on lines.
                                If Not childQB.OverrideUOMSetRef_ListID = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", childQB.OverrideUOMSetRef_ListID)
                                    FieldNames &= ",OverrideUOMSetRef_ListID"
                                    FieldValues &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If Not childQB.OverrideUOMSetRef_FullName = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", childQB.OverrideUOMSetRef_FullName)
                                    FieldNames &= ",OverrideUOMSetRef_FullName"
                                    FieldValues &= ",@OverrideUOMSetRef_FullName"
                                End If

                                If Not childQB.IsPrintItemsInGroup = "" Then
                                    ' IsPrintItemsInGroup accepts only "true" or "false", in any
                                    ' letter case. Other text throws and stops this invoice's
                                    ' remaining groups.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(childQB.IsPrintItemsInGroup))
                                    FieldNames &= ",IsPrintItemsInGroup"
                                    FieldValues &= ",@IsPrintItemsInGroup"
                                End If

                                ' TotalAmount is taken from the source. It is not summed here from
                                ' the group's nested lines.
                                If Not childQB.TotalAmount = "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(childQB.TotalAmount))
                                    FieldNames &= ",TotalAmount"
                                    FieldValues &= ",@TotalAmount"
                                End If

                                ' The custom fields are always listed on group inserts, so
                                ' invoicelinegroupret must have all fifteen columns.
                                If Not childQB.CustomField1 = "" Then
                                    .Parameters.AddWithValue("@CustomField1", childQB.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField1"
                                FieldValues &= ",@CustomField1"

                                If Not childQB.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", childQB.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField2"
                                FieldValues &= ",@CustomField2"

                                If Not childQB.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", childQB.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField3"
                                FieldValues &= ",@CustomField3"

                                If Not childQB.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", childQB.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField4"
                                FieldValues &= ",@CustomField4"

                                If Not childQB.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", childQB.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField5"
                                FieldValues &= ",@CustomField5"

                                If Not childQB.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", childQB.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField6"
                                FieldValues &= ",@CustomField6"

                                If Not childQB.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", childQB.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField7"
                                FieldValues &= ",@CustomField7"

                                If Not childQB.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", childQB.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField8"
                                FieldValues &= ",@CustomField8"

                                If Not childQB.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", childQB.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField9"
                                FieldValues &= ",@CustomField9"

                                If Not childQB.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", childQB.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField10"
                                FieldValues &= ",@CustomField10"

                                If Not childQB.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", childQB.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField11"
                                FieldValues &= ",@CustomField11"

                                If Not childQB.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", childQB.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField12"
                                FieldValues &= ",@CustomField12"

                                If Not childQB.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", childQB.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField13"
                                FieldValues &= ",@CustomField13"

                                If Not childQB.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", childQB.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField14"
                                FieldValues &= ",@CustomField14"

                                If Not childQB.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", childQB.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                FieldNames &= ",CustomField15"
                                FieldValues &= ",@CustomField15"

                                ' PARENT_IDKEY on a group row is optional, as on line rows.
                                If Not childQB.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childQB.PARENT_IDKEY)
                                    FieldNames &= ",PARENT_IDKEY"
                                    FieldValues &= ",@PARENT_IDKEY"
                                End If

                                ' The group SeqNum follows the same rule: -1 leaves the column
                                ' out.
                                If childQB.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childQB.SeqNum.ToString)
                                    FieldNames &= ",SeqNum"
                                    FieldValues &= ",@SeqNum"
                                End If

                                ' Worked example: a group with only TxnLineID and TotalAmount
                                ' gives "INSERT INTO invoicelinegroupret (
                                ' TxnLineID,TotalAmount,CustomField1,...,CustomField15 ) VALUES (
                                ' @TxnLineID,@TotalAmount,@CustomField1,...,@CustomField15 )".
                                sqlQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                ' The group insert runs on the same shared connection.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlQuery

                            End With

                            ' ExecuteNonQuery returns the number of rows affected. Storing it in
                            ' count overwrites the variable the invoice loop used, but that loop
                            ' has finished and the value is not read again.
                            count = commandSQL.ExecuteNonQuery()
                            ' The group command is disposed before the nested lines build commands
                            ' of their own.
                            commandSQL.Dispose()

                            ' Called with the group's TxnLineID after the group row is inserted
                            ' and before its nested lines go in. This makes the nested lines
                            ' replace their earlier copies one group at a time. The nested lines
                            ' are written to invoicelineret, the same table the line-item pass
                            ' above fills.
                            DeleteChildGroupRecordFromDB("invoicelineret", childQB.TxnLineID)

                            ' No ChildRecordEvent is raised for the nested lines, so progress in
                            ' this pass counts group rows only.
                            For Each childQB1 In childQB.invoiceLineRetList
                                ' The lists are reset for each nested line, because the group
                                ' insert just before filled them.
                                FieldNames = ""
                                FieldValues = ""

                                ' Nested lines go to the same table as the top-level line items.
                                sqlQuery = "INSERT INTO invoicelineret ( "

                                ' Each nested line gets a new command, so the group's parameters
                                ' are not carried into it.
                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' Nested lines follow the same rule as the top-level lines:
                                    ' TxnLineID must be present and first for the column list to
                                    ' be well formed.
                                    If Not childQB1.TxnLineID = "" Then
                                        ' The nested line's TxnLineID is its own identifier,
                                        ' separate from the group's TxnLineID used in the call
                                        ' above.
                                        .Parameters.AddWithValue("@TxnLineID", childQB1.TxnLineID)
                                        FieldNames &= "TxnLineID"
                                        FieldValues &= "@TxnLineID"
                                    End If

                                    If Not childQB1.ItemRef_ListID = "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", childQB1.ItemRef_ListID)
                                        FieldNames &= ",ItemRef_ListID"
                                        FieldValues &= ",@ItemRef_ListID"
                                    End If

                                    If Not childQB1.ItemRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", childQB1.ItemRef_FullName)
                                        FieldNames &= ",ItemRef_FullName"
                                        FieldValues &= ",@ItemRef_FullName"
                                    End If

                                    ' Desc on nested lines uses the bracketed column name, as on
                                    ' top-level lines.
                                    If Not childQB1.Desc = "" Then
                                        .Parameters.AddWithValue("@FooDesc", childQB1.Desc)
                                        FieldNames &= ",[Desc]"
                                        FieldValues &= ",@FooDesc"
                                    End If

                                    ' The nested line Quantity is read with the current culture.
                                    If Not childQB1.Quantity = "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(childQB1.Quantity))
                                        FieldNames &= ",Quantity"
                                        FieldValues &= ",@Quantity"
                                    End If

                                    If Not childQB1.UnitOfMeasure = "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", childQB1.UnitOfMeasure)
                                        FieldNames &= ",UnitOfMeasure"
                                        FieldValues &= ",@UnitOfMeasure"
                                    End If

                                    If Not childQB1.OverrideUOMSetRef_ListID = "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", childQB1.OverrideUOMSetRef_ListID)
                                        FieldNames &= ",OverrideUOMSetRef_ListID"
                                        FieldValues &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If Not childQB1.OverrideUOMSetRef_FullName = "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", childQB1.OverrideUOMSetRef_FullName)
                                        FieldNames &= ",OverrideUOMSetRef_FullName"
                                        FieldValues &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    ' Rate and RatePercent on nested lines are optional decimals,
                                    ' as on top-level lines.
                                    If Not childQB1.Rate = "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(childQB1.Rate))
                                        FieldNames &= ",Rate"
                                        FieldValues &= ",@Rate"
                                    End If

                                    If Not childQB1.RatePercent = "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(childQB1.RatePercent))
                                        FieldNames &= ",RatePercent"
                                        FieldValues &= ",@RatePercent"
                                    End If

                                    If Not childQB1.ClassRef_ListID = "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", childQB1.ClassRef_ListID)
                                        FieldNames &= ",ClassRef_ListID"
                                        FieldValues &= ",@ClassRef_ListID"
                                    End If

                                    If Not childQB1.ClassRef_FullName = "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", childQB1.ClassRef_FullName)
                                        FieldNames &= ",ClassRef_FullName"
                                        FieldValues &= ",@ClassRef_FullName"
                                    End If

                                    ' The nested line Amount is taken from the source, not
                                    ' computed from Quantity and Rate.
                                    If Not childQB1.Amount = "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childQB1.Amount))
                                        FieldNames &= ",Amount"
                                        FieldValues &= ",@Amount"
                                    End If

                                    If Not childQB1.TaxAmount = "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(childQB1.TaxAmount))
                                        FieldNames &= ",TaxAmount"
                                        FieldValues &= ",@TaxAmount"
                                    End If

                                    If Not childQB1.InvSiteRef_ListID = "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", childQB1.InvSiteRef_ListID)
                                        FieldNames &= ",InvSiteRef_ListID"
                                        FieldValues &= ",@InvSiteRef_ListID"
                                    End If

                                    If Not childQB1.InvSiteRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", childQB1.InvSiteRef_FullName)
                                        FieldNames &= ",InvSiteRef_FullName"
                                        FieldValues &= ",@InvSiteRef_FullName"
                                    End If

                                    If Not childQB1.InvSiteLocRef_ListID = "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", childQB1.InvSiteLocRef_ListID)
                                        FieldNames &= ",InvSiteLocRef_ListID"
                                        FieldValues &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If Not childQB1.InvSiteLocRef_FullName = "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", childQB1.InvSiteLocRef_FullName)
                                        FieldNames &= ",InvSiteLocRef_FullName"
                                        FieldValues &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If Not childQB1.SerialNumber = "" Then
                                        .Parameters.AddWithValue("@SerialNumber", childQB1.SerialNumber)
                                        FieldNames &= ",SerialNumber"
                                        FieldValues &= ",@SerialNumber"
                                    End If

                                    If Not childQB1.LotNumber = "" Then
                                        .Parameters.AddWithValue("@LotNumber", childQB1.LotNumber)
                                        FieldNames &= ",LotNumber"
                                        FieldValues &= ",@LotNumber"
                                    End If

                                    ' The nested line's ServiceDate is read with the current
                                    ' culture and is left out when empty.
                                    If Not childQB1.ServiceDate = "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(childQB1.ServiceDate))
                                        FieldNames &= ",ServiceDate"
                                        FieldValues &= ",@ServiceDate"
                                    End If

                                    If Not childQB1.SalesTaxCodeRef_ListID = "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", childQB1.SalesTaxCodeRef_ListID)
                                        FieldNames &= ",SalesTaxCodeRef_ListID"
                                        FieldValues &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If Not childQB1.SalesTaxCodeRef_FullName = "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", childQB1.SalesTaxCodeRef_FullName)
                                        FieldNames &= ",SalesTaxCodeRef_FullName"
                                        FieldValues &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' IsTaxable on a nested line accepts only "true" or "false".
                                    ' Other text throws and ends this invoice's remaining groups.
                                    If Not childQB1.IsTaxable = "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(childQB1.IsTaxable))
                                        FieldNames &= ",IsTaxable"
                                        FieldValues &= ",@IsTaxable"
                                    End If

                                    If Not childQB1.Other1 = "" Then
                                        .Parameters.AddWithValue("@Other1", childQB1.Other1)
                                        FieldNames &= ",Other1"
                                        FieldValues &= ",@Other1"
                                    End If

                                    If Not childQB1.Other2 = "" Then
                                        .Parameters.AddWithValue("@Other2", childQB1.Other2)
                                        FieldNames &= ",Other2"
                                        FieldValues &= ",@Other2"
                                    End If

                                    ' The link fields on nested lines are copied as given.
                                    If Not childQB1.LinkToTxn_TxnID = "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnID", childQB1.LinkToTxn_TxnID)
                                        FieldNames &= ",LinkToTxn_TxnID"
                                        FieldValues &= ",@LinkToTxn_TxnID"
                                    End If

                                    If Not childQB1.LinkToTxn_TxnLineID = "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnLineID", childQB1.LinkToTxn_TxnLineID)
                                        FieldNames &= ",LinkToTxn_TxnLineID"
                                        FieldValues &= ",@LinkToTxn_TxnLineID"
                                    End If

                                    ' Custom fields are always listed on nested lines as well, so
                                    ' invoicelineret needs all fifteen columns for both kinds of
                                    ' line.
                                    If Not childQB1.CustomField1 = "" Then
                                        .Parameters.AddWithValue("@CustomField1", childQB1.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField1"
                                    FieldValues &= ",@CustomField1"

                                    If Not childQB1.CustomField2 = "" Then
                                        .Parameters.AddWithValue("@CustomField2", childQB1.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField2"
                                    FieldValues &= ",@CustomField2"

                                    If Not childQB1.CustomField3 = "" Then
                                        .Parameters.AddWithValue("@CustomField3", childQB1.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField3"
                                    FieldValues &= ",@CustomField3"

                                    If Not childQB1.CustomField4 = "" Then
                                        .Parameters.AddWithValue("@CustomField4", childQB1.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField4"
                                    FieldValues &= ",@CustomField4"

                                    If Not childQB1.CustomField5 = "" Then
                                        .Parameters.AddWithValue("@CustomField5", childQB1.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField5"
                                    FieldValues &= ",@CustomField5"

                                    If Not childQB1.CustomField6 = "" Then
                                        .Parameters.AddWithValue("@CustomField6", childQB1.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField6"
                                    FieldValues &= ",@CustomField6"

                                    If Not childQB1.CustomField7 = "" Then
                                        .Parameters.AddWithValue("@CustomField7", childQB1.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField7"
                                    FieldValues &= ",@CustomField7"

                                    If Not childQB1.CustomField8 = "" Then
                                        .Parameters.AddWithValue("@CustomField8", childQB1.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField8"
                                    FieldValues &= ",@CustomField8"

                                    If Not childQB1.CustomField9 = "" Then
                                        .Parameters.AddWithValue("@CustomField9", childQB1.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField9"
                                    FieldValues &= ",@CustomField9"

                                    If Not childQB1.CustomField10 = "" Then
                                        .Parameters.AddWithValue("@CustomField10", childQB1.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField10"
                                    FieldValues &= ",@CustomField10"

                                    If Not childQB1.CustomField11 = "" Then
                                        .Parameters.AddWithValue("@CustomField11", childQB1.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField11"
                                    FieldValues &= ",@CustomField11"

                                    If Not childQB1.CustomField12 = "" Then
                                        .Parameters.AddWithValue("@CustomField12", childQB1.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField12"
                                    FieldValues &= ",@CustomField12"

                                    If Not childQB1.CustomField13 = "" Then
                                        .Parameters.AddWithValue("@CustomField13", childQB1.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField13"
                                    FieldValues &= ",@CustomField13"

                                    If Not childQB1.CustomField14 = "" Then
                                        .Parameters.AddWithValue("@CustomField14", childQB1.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField14"
                                    FieldValues &= ",@CustomField14"

                                    If Not childQB1.CustomField15 = "" Then
                                        .Parameters.AddWithValue("@CustomField15", childQB1.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    FieldNames &= ",CustomField15"
                                    FieldValues &= ",@CustomField15"

                                    ' PARENT_IDKEY on a nested line is optional.
                                    If Not childQB1.PARENT_IDKEY = "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", childQB1.PARENT_IDKEY)
                                        FieldNames &= ",PARENT_IDKEY"
                                        FieldValues &= ",@PARENT_IDKEY"
                                    End If

                                    ' Nested lines carry GroupPARENT_IDKEY when it is set,
                                    ' alongside PARENT_IDKEY.
                                    If Not childQB1.GroupPARENT_IDKEY = "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", childQB1.GroupPARENT_IDKEY)
                                        FieldNames &= ",GroupPARENT_IDKEY"
                                        FieldValues &= ",@GroupPARENT_IDKEY"
                                    End If

                                    ' The nested line SeqNum follows the same -1 rule as every
                                    ' other SeqNum in this method.
                                    If childQB1.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", childQB1.SeqNum.ToString)
                                        FieldNames &= ",SeqNum"
                                        FieldValues &= ",@SeqNum"
                                    End If

                                    ' Nested lines use the same column set as top-level lines, so
                                    ' both kinds of row share one table layout.
                                    sqlQuery += FieldNames & " ) VALUES ( " & FieldValues & " )"

                                    ' Nested line inserts use the shared connection too.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlQuery

                                End With

                                ' The rows-affected result is stored in count again and not read
                                ' afterwards.
                                count = commandSQL.ExecuteNonQuery()
                                ' Each nested line command is disposed after its single insert.
                                commandSQL.Dispose()

                            Next

                        Next

                        ' Raised once per invoice, after every group and nested line went in
                        ' without error.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure in a group or any of its nested lines stops every remaining
                        ' group of this invoice. Groups and lines already inserted stay.
                        glog.LogEntry(gError, "Error Populating Sql Sever db. InvoiceLineGroupRet TxnID:" & typeOfListQB.TxnID & ". " & ex.Message, gMyName, False)
                        ' NewError receives the message only. The invoice is identified in the log
                        ' entry above.
                        NewError(TableNameQB, "Populating Sql Sever", ex.Message, "")

                    End Try

                End If
            Next

        End If

    End Sub

#End Region

End Class
