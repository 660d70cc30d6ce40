#Region "Imports"
Imports System.Data.OleDb
#End Region

Partial Public Class Invoices

#Region "Populate Rows to Access Database"

    ''' <summary>
    ''' Writes each invoice in _invoiceList to the invoice table, updating it when a row with its
    ''' TxnID is found and inserting it otherwise. When gSupportSubTablesPopulate is set, it then
    ''' rewrites the linked transaction, line and line-group child tables in three further passes
    ''' over the same list. oConnAccess must already be open, or the first command throws. An empty
    ''' list writes nothing and raises no events. A Nothing list throws at the first For Each,
    ''' outside any Try.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _invoiceList As List(Of Invoice))
        '-- Used to insert or update data retrieved from QuickBooks into Access.

        '-- Declarations
        Dim sSQLcmd As String = ""
        '-- InsertstrSQLcmd
        Dim strSQLcmdInsert As String = ""
        ' This holds the VALUES placeholder list that is built alongside strSQLcmdInsert. Both
        ' must gain entries in the same order as the parameters.
        Dim strSQLcmdValues As String = ""
        '-- UpdatestrSQLcmd
        Dim strSQLcmdUpdate As String = ""
        ' sWhere is not reset inside the loop. When the lookup below is skipped, it still holds
        ' the count read for an earlier invoice, or 0 if no lookup has run yet. A value of 0 sends
        ' the invoice to the INSERT branch.
        Dim sWhere As Object = 0
        '-- Variables to hold the record counts.
        Dim lLinkedTxnCount As Long = 0
        ' This total covers top-level invoice lines only. Lines nested in groups are not included.
        Dim lInvoiceLineRetCount As Long = 0
        ' This total counts groups, not the item lines inside them.
        Dim lInvoiceLineGroupRetCount As Long = 0

        '-- Cycle through the list of objects to populate the Access DB tables.
        For Each QBInvoice As Invoice In _invoiceList

            ' The Try covers one invoice only. A bad value or a failed statement costs just that
            ' invoice, and the loop goes on with the next one.
            Try
                '-- Check to see if the user has tried to abort the process.
                If gCancel Then

                    ' Return leaves the whole method, so the child-table passes are skipped as
                    ' well. Rows written for earlier invoices stay. Cancellation is checked only
                    ' here, before each invoice, so an invoice already being written is finished
                    ' first.
                    RaiseEvent CancelEvent()
                    Return
                End If

                '-- Clear our strSQLcmd variable to start fresh
                strSQLcmdUpdate = ""

                '-- Send status of what we are currently doing during the process.
                RaiseEvent StatusEvent("Sending to database: Invoice")

                '-- Determine if we need to updateor insert.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The existence lookup runs when any one of the three flags holds. It is
                    ' skipped only when user data is unsupported, gAppendData is non-empty and the
                    ' table is flagged as having no records.
                    sSQLcmd = "SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"
                    ' A new command is built for each lookup, so the @TxnID parameter never
                    ' carries over from the previous invoice.
                    commandAccess = New OleDbCommand(sSQLcmd, oConnAccess)
                    ' An empty TxnID is still looked up. It simply matches any rows stored with an
                    ' empty TxnID.
                    commandAccess.Parameters.AddWithValue("@TxnID", QBInvoice.TxnID)
                    ' COUNT(*) always returns one row, so the result is 0 for an unknown TxnID
                    ' rather than Nothing. The value is boxed in an Object and compared late-bound
                    ' against 0 below.
                    sWhere = commandAccess.ExecuteScalar
                    ' By this point the count has already been copied into sWhere, so the lookup
                    ' command can be released before the branch test below reads the value.
                    ' commandAccess is not declared in this method. Whichever branch runs next
                    ' points it at a new OleDbCommand, so neither the lookup's @TxnID parameter
                    ' nor its SELECT text reaches the write that follows.
                    commandAccess.Dispose()
                End If

                '-- If an record exists in the Access DB then use the UPDATE command, else use the INSERT command.
                If sWhere > 0 Then

                    '-- Use the Update ADO command.
                    strSQLcmdUpdate = "UPDATE invoice Set "

                    ' Each block below adds its parameter at the moment it appends that
                    ' parameter's placeholder to strSQLcmdUpdate, which keeps the two in the same
                    ' order. Any new field must follow the same pairing. For example, with only
                    ' TxnID, TimeCreated and TimeModified set, the text built is "UPDATE invoice
                    ' Set TimeCreated
                    ' =@TimeCreated,TimeModified=@TimeModified,CustomerRef_ListID=@CustomerRef_ListID,..."
                    ' and ends with " WHERE TxnID=@TxnID". This branch also runs when the count is
                    ' above 1, and the WHERE then updates every row with that TxnID.
                    commandAccess = New OleDbCommand
                    ' In this branch, reference and free-text fields appear in every statement,
                    ' while parsed values (dates, numbers, flags) and a few optional text fields
                    ' appear only when present. For example, with a non-empty TxnID and every
                    ' optional field empty, the statement still holds 62 SET clauses plus the
                    ' WHERE, for 63 parameters in all. With every optional field present it can
                    ' grow by up to 25 more clauses.
                    With commandAccess
                        '-- Clear the SQL Parameters for good measure, in case we are in a loop a second time or when some idiot who does not know what they are doing try to reuse the command object.
                        .Parameters.Clear()

                        ' Dates, numbers, booleans and the other fields guarded this way are left
                        ' out of the SET list when empty. An update therefore keeps whatever value
                        ' the row already holds, instead of nulling it.
                        If QBInvoice.TimeCreated <> "" Then
                            '-- MM/dd/yyyy hh:mm:ss
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(QBInvoice.TimeCreated))
                            ' This is the only SET clause appended without a leading comma. Every
                            ' clause after it begins with ",", so this clause must stay first for
                            ' the list to join correctly.
                            strSQLcmdUpdate &= "TimeCreated =@TimeCreated"
                        End If

                        ' TimeModified is skipped when empty, so an update keeps the stored value.
                        ' Culture rules for Convert.ToDateTime apply as for TimeCreated.
                        If QBInvoice.TimeModified <> "" Then
                            '-- MM/dd/yyyy hh:mm:ss
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(QBInvoice.TimeModified))
                            ' When TimeCreated is empty, this is the first clause appended, so for
                            ' now the text reads "UPDATE invoice Set ,TimeModified=@TimeModified".
                            ' The Replace call after the LSData step removes that stray comma
                            ' before the command is run. The parameter order is unaffected,
                            ' because @TimeModified is still the first parameter added.
                            strSQLcmdUpdate &= ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed through exactly as received text, with no parsing
                        ' step. No value in this field can make the invoice fail on its own,
                        ' unlike the date, number and flag fields around it.
                        If QBInvoice.EditSequence <> "" Then
                            ' EditSequence is written only when present. An empty value leaves the
                            ' stored sequence unchanged rather than nulling it.
                            .Parameters.AddWithValue("@EditSequence", QBInvoice.EditSequence)
                            strSQLcmdUpdate &= ",EditSequence=@EditSequence"
                        End If

                        ' TxnNumber is the only field in this method read through Int32.Parse.
                        ' Every other numeric text field, on the invoice and on its child rows,
                        ' goes through Convert.ToDecimal. A TxnNumber such as " 42 " therefore
                        ' parses to 42, while "42.0" throws.
                        If QBInvoice.TxnNumber <> "" Then
                            ' Int32.Parse accepts an optional sign and surrounding spaces only.
                            ' "1,234", non-digits or anything above 2147483647 throw, and the
                            ' catch below then skips this invoice.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(QBInvoice.TxnNumber))
                            ' The clause is appended only after the parse has succeeded. A failed
                            ' parse therefore never leaves a placeholder without a matching
                            ' parameter, because the exception leaves the whole With block at
                            ' once.
                            strSQLcmdUpdate &= ",TxnNumber=@TxnNumber"
                        End If

                        ' The CustomerRef_ListID clause is always part of the SET list. An empty
                        ' source value writes NULL.
                        If QBInvoice.CustomerRef_ListID <> "" Then
                            ' Any non-empty text is passed unchanged, with no trimming. A value
                            ' made only of spaces is stored as those spaces rather than as NULL,
                            ' because " " is not equal to "".
                            .Parameters.AddWithValue("@CustomerRef_ListID", QBInvoice.CustomerRef_ListID)
                        Else
                            ' An empty text value is sent as DBNull while the column is still
                            ' listed. On update, a field cleared at the source is therefore
                            ' cleared in Access too, rather than keeping its old text.
                            .Parameters.AddWithValue("@CustomerRef_ListID", System.Convert.DBNull)
                        End If
                        ' Appending outside the If/Else means that each of the two paths adds
                        ' exactly one parameter for this single placeholder. The parameter count
                        ' and the placeholder count stay equal whichever path runs, which
                        ' positional binding depends on.
                        strSQLcmdUpdate &= ",CustomerRef_ListID=@CustomerRef_ListID"

                        ' The ListID and FullName of a reference are handled separately. If the
                        ' source supplies only one of them, the other column is set to NULL on
                        ' update, so a stored row may end up holding a ListID with no name, or a
                        ' name with no ListID.
                        If QBInvoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", QBInvoice.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomerRef_FullName=@CustomerRef_FullName"

                        ' The class, AR account and template references follow the same
                        ' always-listed pattern as the customer pair. For example, an invoice with
                        ' no class sets both ClassRef columns to NULL on every update, even if an
                        ' earlier run had filled them.
                        If QBInvoice.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", QBInvoice.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ClassRef_ListID=@ClassRef_ListID"

                        If QBInvoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", QBInvoice.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ClassRef_FullName=@ClassRef_FullName"

                        ' The AR account pair is written unconditionally, like the class pair, so
                        ' after each update these two columns reflect the latest source values,
                        ' including empty ones sent as DBNull.
                        If QBInvoice.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", QBInvoice.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ARAccountRef_ListID=@ARAccountRef_ListID"

                        If QBInvoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", QBInvoice.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ARAccountRef_FullName=@ARAccountRef_FullName"

                        ' The template ListID and FullName strings are not checked against any
                        ' list here. Whatever text arrives is stored as given, and empty text
                        ' becomes NULL.
                        If QBInvoice.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", QBInvoice.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",TemplateRef_ListID=@TemplateRef_ListID"

                        If QBInvoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", QBInvoice.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' TxnDate is date-only text parsed with the current culture. An empty
                        ' value leaves the stored date untouched on update.
                        If QBInvoice.TxnDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(QBInvoice.TxnDate))
                            ' TxnDate, DueDate, ShipDate and SuggestedDiscountDate are the four
                            ' date columns in this statement, besides the two timestamps. All of
                            ' them are left out of the SET list when empty rather than cleared, so
                            ' a stored date survives an update that carries none.
                            strSQLcmdUpdate &= ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is always in the SET list, so an empty value clears the stored
                        ' reference.
                        If QBInvoice.RefNumber <> "" Then
                            ' RefNumber stays text even when it looks numeric. A reference such as
                            ' "00123" keeps its leading zeros, and a value with letters or dashes
                            ' passes through unchanged.
                            .Parameters.AddWithValue("@RefNumber", QBInvoice.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",RefNumber=@RefNumber"

                        ' Each of the ten bill-to parts (five lines, city, state, postal code,
                        ' country and note) is listed on every update. For example, if the source
                        ' address shrinks from three lines to two, the now-empty third line is
                        ' sent as DBNull and Addr3 is cleared in Access.
                        If QBInvoice.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", QBInvoice.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Addr1=@BillAddress_Addr1"

                        ' The remaining address lines repeat the Addr1 pattern. Each adds one
                        ' parameter in one branch or the other, then one clause, so the ten
                        ' bill-to parts always add exactly ten parameters between them.
                        If QBInvoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", QBInvoice.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Addr2=@BillAddress_Addr2"

                        If QBInvoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", QBInvoice.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Addr3=@BillAddress_Addr3"

                        If QBInvoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", QBInvoice.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Addr4=@BillAddress_Addr4"

                        If QBInvoice.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", QBInvoice.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Addr5=@BillAddress_Addr5"

                        If QBInvoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", QBInvoice.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_City=@BillAddress_City"

                        If QBInvoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", QBInvoice.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_State=@BillAddress_State"

                        ' PostalCode is stored as text, so a code such as "02134" keeps its
                        ' leading zero, and a code mixing letters, digits and spaces passes
                        ' through unchanged.
                        If QBInvoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", QBInvoice.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If QBInvoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", QBInvoice.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Country=@BillAddress_Country"

                        ' The note is the last of the ten bill-to parts. Like the others, it is
                        ' cleared when the source sends it empty.
                        If QBInvoice.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", QBInvoice.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",BillAddress_Note=@BillAddress_Note"

                        ' The ship-to block mirrors the bill-to block part for part. An invoice
                        ' with no ship address therefore sets all ten ShipAddress columns to NULL
                        ' on update, and a partly filled one clears only the parts that are empty.
                        If QBInvoice.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", QBInvoice.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If QBInvoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", QBInvoice.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If QBInvoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", QBInvoice.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If QBInvoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", QBInvoice.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If QBInvoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", QBInvoice.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If QBInvoice.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", QBInvoice.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_City=@ShipAddress_City"

                        If QBInvoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", QBInvoice.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_State=@ShipAddress_State"

                        If QBInvoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", QBInvoice.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If QBInvoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", QBInvoice.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Country=@ShipAddress_Country"

                        ' After this clause the twenty address parts have added twenty parameters
                        ' and twenty clauses, whatever their values. The optional flags that
                        ' follow may add none.
                        If QBInvoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", QBInvoice.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipAddress_Note=@ShipAddress_Note"

                        ' IsPending is skipped when empty, so the stored flag is kept. Any text
                        ' other than True or False throws and drops the invoice.
                        If QBInvoice.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any case and
                            ' with surrounding spaces ignored. Values such as "1" or "0" throw
                            ' FormatException and drop the invoice.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(QBInvoice.IsPending))
                            ' The clause is appended only after Convert.ToBoolean has succeeded. A
                            ' value that throws therefore leaves no dangling placeholder behind;
                            ' the exception abandons the statement for this invoice.
                            strSQLcmdUpdate &= ",IsPending=@IsPending"
                        End If

                        ' IsFinanceCharge uses the same conversion as IsPending. For example, "
                        ' false " writes False, while "Y" throws. The invoice row is then not
                        ' written, neither row counter moves, and its child counts are not added
                        ' to the running totals.
                        If QBInvoice.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(QBInvoice.IsFinanceCharge))
                            strSQLcmdUpdate &= ",IsFinanceCharge=@IsFinanceCharge"
                        End If

                        ' PONumber is always listed, so clearing the purchase order number at the
                        ' source clears it in Access on the next update, unlike the date and
                        ' amount fields, which keep their stored values.
                        If QBInvoice.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", QBInvoice.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",PONumber=@PONumber"

                        ' The terms, sales rep and ship method references that follow are paired
                        ' ListID and FullName text fields. Each is always listed and is set to
                        ' NULL when empty, so each pair always adds exactly two parameters.
                        If QBInvoice.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", QBInvoice.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",TermsRef_ListID=@TermsRef_ListID"

                        If QBInvoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", QBInvoice.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",TermsRef_FullName=@TermsRef_FullName"

                        ' DueDate is read with the current culture. A string whose day and month
                        ' are both 12 or less is taken in that culture's own order, and
                        ' unparseable text throws, skipping the invoice entirely.
                        If QBInvoice.DueDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(QBInvoice.DueDate))
                            strSQLcmdUpdate &= ",DueDate=@DueDate"
                        End If

                        If QBInvoice.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", QBInvoice.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If QBInvoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", QBInvoice.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        ' FOB is free text and always listed, so an empty value clears the stored
                        ' one.
                        If QBInvoice.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", QBInvoice.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",FOB=@FOB"

                        ' ShipDate, like DueDate, is dropped from the SET list when empty, so an
                        ' update never clears a stored ship date.
                        If QBInvoice.ShipDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(QBInvoice.ShipDate))
                            strSQLcmdUpdate &= ",ShipDate=@ShipDate"
                        End If

                        ' The ship method pair is always listed, like the terms and sales rep
                        ' pairs before it.
                        If QBInvoice.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", QBInvoice.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        If QBInvoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", QBInvoice.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        If QBInvoice.Subtotal <> "" Then
                            ' Convert.ToDecimal follows the current culture's separators. For
                            ' example, "1234.50" reads as 1234.5 where the decimal separator is a
                            ' point, but throws where it is a comma.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(QBInvoice.Subtotal))
                            ' With Subtotal present, the text gains ",Subtotal=@Subtotal" and the
                            ' parameter carries a Decimal. The value therefore reaches Access as a
                            ' number rather than as the original string, and the column receives
                            ' the parsed amount.
                            strSQLcmdUpdate &= ",Subtotal=@Subtotal"
                        End If

                        ' The item sales tax reference is another always-listed text pair, nulled
                        ' when empty.
                        If QBInvoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", QBInvoice.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If QBInvoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", QBInvoice.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        ' SalesTaxPercentage is parsed like the other amounts, with the current
                        ' culture. An empty value keeps the stored percentage.
                        If QBInvoice.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(QBInvoice.SalesTaxPercentage))
                            strSQLcmdUpdate &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' Amounts travel as Decimal parameters, so a value such as "19.99" is
                        ' passed exactly, with no binary floating-point rounding on the way to the
                        ' column.
                        If QBInvoice.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(QBInvoice.SalesTaxTotal))
                            strSQLcmdUpdate &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Convert.ToDecimal accepts a leading sign and group separators. Under a
                        ' culture whose group separator is a comma and whose decimal separator is
                        ' a point, "-1,234.50" becomes -1234.50. A value outside the Decimal range
                        ' throws OverflowException and drops the invoice like any other parse
                        ' failure.
                        If QBInvoice.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(QBInvoice.AppliedAmount))
                            strSQLcmdUpdate &= ",AppliedAmount=@AppliedAmount"
                        End If

                        ' BalanceRemaining and AppliedAmount are written as sent. Nothing here
                        ' recomputes one from the other or from Subtotal and SalesTaxTotal, so the
                        ' columns hold whatever the source reported.
                        If QBInvoice.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(QBInvoice.BalanceRemaining))
                            strSQLcmdUpdate &= ",BalanceRemaining=@BalanceRemaining"
                        End If

                        ' The currency reference pair is always listed, like the other references,
                        ' so an invoice with no currency nulls both columns.
                        If QBInvoice.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", QBInvoice.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If QBInvoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", QBInvoice.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' ExchangeRate is parsed like the other amounts. For example, "1.25"
                        ' becomes 1.25 under a point-decimal culture, and an empty rate keeps the
                        ' stored one.
                        If QBInvoice.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(QBInvoice.ExchangeRate))
                            strSQLcmdUpdate &= ",ExchangeRate=@ExchangeRate"
                        End If

                        ' BalRemainingInHomeCurrency is handled independently of ExchangeRate. An
                        ' empty value keeps the stored amount even when a new rate is written in
                        ' the same update.
                        If QBInvoice.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(QBInvoice.BalRemainingInHomeCurrency))
                            strSQLcmdUpdate &= ",BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If

                        ' Memo text is always listed, so an empty memo clears the stored one. The
                        ' parameter is added before the clause text, in the same order as every
                        ' other field.
                        If QBInvoice.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", QBInvoice.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", System.Convert.DBNull)
                        End If
                        ' Memo is a type keyword in Access SQL, so the column name is bracketed.
                        ' The parameter carries a different name, which does no harm because
                        ' binding is positional; the name only has to be unique within this
                        ' command.
                        strSQLcmdUpdate &= ",[Memo]=@FooMemo"

                        ' IsPaid follows the same True/False parsing rule. An empty value keeps
                        ' the stored flag.
                        If QBInvoice.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(QBInvoice.IsPaid))
                            strSQLcmdUpdate &= ",IsPaid=@IsPaid"
                        End If

                        ' The customer message pair follows the always-listed pattern, so both
                        ' columns are rewritten on each update.
                        If QBInvoice.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", QBInvoice.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If QBInvoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", QBInvoice.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded each keep the stored flag
                        ' when empty, and each throws on any text other than True or False,
                        ' ignoring case and surrounding spaces.
                        If QBInvoice.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(QBInvoice.IsToBePrinted))
                            strSQLcmdUpdate &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If QBInvoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(QBInvoice.IsToBeEmailed))
                            strSQLcmdUpdate &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If QBInvoice.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(QBInvoice.IsTaxIncluded))
                            strSQLcmdUpdate &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code pair is always listed and nulled when empty.
                        If QBInvoice.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", QBInvoice.CustSalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"

                        If QBInvoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", QBInvoice.CustSalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"

                        ' SuggestedDiscountAmount is parsed like the other amounts, and an empty
                        ' value keeps the stored amount.
                        If QBInvoice.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(QBInvoice.SuggestedDiscountAmount))
                            strSQLcmdUpdate &= ",SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If

                        ' SuggestedDiscountDate is parsed with the current culture, and an empty
                        ' value keeps the stored date on update.
                        If QBInvoice.SuggestedDiscountDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(QBInvoice.SuggestedDiscountDate))
                            strSQLcmdUpdate &= ",SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If

                        ' Other is free text and always listed, so an empty value writes NULL.
                        If QBInvoice.Other <> "" Then
                            .Parameters.AddWithValue("@Other", QBInvoice.Other)
                        Else
                            .Parameters.AddWithValue("@Other", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",Other=@Other"

                        If QBInvoice.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", QBInvoice.ExternalGUID)
                            ' Unlike the nearby text fields, ExternalGUID is written only when
                            ' non-empty, so an update never clears a stored value.
                            strSQLcmdUpdate &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' Custom fields are always in the SET list. An empty source value writes
                        ' NULL, so cleared custom fields clear in Access.
                        If QBInvoice.CustomField1 <> "" Then
                            ' Each custom field adds one parameter from one branch or the other,
                            ' followed by one clause, so the parameter list stays aligned with the
                            ' text whichever branch runs.
                            .Parameters.AddWithValue("@CustomField1", QBInvoice.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField1=@CustomField1"

                        If QBInvoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", QBInvoice.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField2=@CustomField2"

                        If QBInvoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", QBInvoice.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField3=@CustomField3"

                        If QBInvoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", QBInvoice.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField4=@CustomField4"

                        If QBInvoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", QBInvoice.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField5=@CustomField5"

                        If QBInvoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", QBInvoice.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField6=@CustomField6"

                        If QBInvoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", QBInvoice.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField7=@CustomField7"

                        If QBInvoice.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", QBInvoice.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField8=@CustomField8"

                        If QBInvoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", QBInvoice.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField9=@CustomField9"

                        ' From here to CustomField15, each block adds one parameter and one clause
                        ' whatever the value. Every update therefore carries all fifteen
                        ' custom-field clauses, and a table missing any of these columns fails the
                        ' whole statement for every invoice.
                        If QBInvoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", QBInvoice.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField10=@CustomField10"

                        If QBInvoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", QBInvoice.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField11=@CustomField11"

                        If QBInvoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", QBInvoice.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField12=@CustomField12"

                        If QBInvoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", QBInvoice.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField13=@CustomField13"

                        If QBInvoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", QBInvoice.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField14=@CustomField14"

                        If QBInvoice.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", QBInvoice.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        strSQLcmdUpdate &= ",CustomField15=@CustomField15"

                        '-- This is where we will assign a value to the UserData column. If it is present then is it never reversed.
                        If QBInvoice.UserData <> "" Then
                            ' Because this clause is omitted for an empty UserData, an update with
                            ' no user data leaves the column exactly as it was.
                            .Parameters.AddWithValue("@UserData", QBInvoice.UserData)
                            strSQLcmdUpdate &= ",UserData=@UserData"
                        End If

                        ' LSData is touched only when this option is on. With it off, an update
                        ' leaves the column unchanged and an insert leaves it at its default.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' Equal creation and modification times mark the row "QBAdded", and an
                            ' earlier creation time marks it "QBUpdated". A creation time later
                            ' than the modification time writes no LSData, so the stored value
                            ' stays. For example, identical timestamps give QBAdded, and a
                            ' TimeModified one second later gives QBUpdated. DateTime.Parse throws
                            ' FormatException on an empty TimeCreated or TimeModified, even though
                            ' the blocks above simply skip those fields. The catch then logs the
                            ' error and this invoice is not written.
                            If DateTime.Compare(DateTime.Parse(QBInvoice.TimeCreated), DateTime.Parse(QBInvoice.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                ' This clause is appended before the WHERE clause, so @LSData sits
                                ' ahead of @TxnID in the parameter order, just as its placeholder
                                ' does in the text.
                                strSQLcmdUpdate = strSQLcmdUpdate & ",LSData=@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(QBInvoice.TimeCreated), DateTime.Parse(QBInvoice.TimeModified)) < 0 Then
                                ' This branch is reached when TimeCreated is earlier than
                                ' TimeModified. For example, a TimeCreated one minute before
                                ' TimeModified writes "QBUpdated". Each Compare call parses both
                                ' strings again, with the same culture rules as the conversions
                                ' above.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                strSQLcmdUpdate = strSQLcmdUpdate & ",LSData=@LSData"
                            End If
                        End If
                        ' The Replace changes the text only when the first appended clause began
                        ' with a comma, which happens whenever TimeCreated is empty. For example,
                        ' "UPDATE invoice Set ,TimeModified=@TimeModified,..." becomes "UPDATE
                        ' invoice Set TimeModified=@TimeModified,...". Because the
                        ' CustomerRef_ListID clause is always appended, the SET list is never
                        ' empty, so a clause always follows Set.
                        strSQLcmdUpdate = strSQLcmdUpdate.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")

                        If QBInvoice.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", QBInvoice.TxnID)
                            ' The OleDb provider binds parameters to placeholders by position, not
                            ' by name. @TxnID has to be the last parameter added because its
                            ' placeholder ends the statement, in the WHERE clause. If this block
                            ' moved above the SET fields, every value would shift onto the wrong
                            ' column.
                            strSQLcmdUpdate &= " WHERE TxnID=@TxnID"
                        End If

                        ' The command text is assigned only after every field block has run,
                        ' because the statement is not complete until then.
                        .Connection = oConnAccess
                        ' The statement is plain text with placeholders, not a stored query name,
                        ' so CommandType.Text is set together with the finished text and the
                        ' connection.
                        .CommandType = CommandType.Text
                        .CommandText = strSQLcmdUpdate
                    End With
                    ' If the statement fails, the exception skips the counter increment below. The
                    ' invoice then counts as neither updated nor added.
                    commandAccess.ExecuteNonQuery()
                    ' Disposing releases this command object only. The shared oConnAccess stays
                    ' open for the next invoice's lookup and write, which build their own commands
                    ' on it.
                    commandAccess.Dispose()

                    '-- Keep track of the counts in the Results area.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    '-- Initialize the HAS VALUE as empty strings
                    strSQLcmdInsert = ""
                    ' Both lists restart empty for each invoice, so no column from the previous
                    ' insert can leak into this one.
                    strSQLcmdValues = ""

                    '-- Build a insert SQL Command object
                    strSQLcmdInsert = "INSERT INTO invoice ( "

                    ' The column list in strSQLcmdInsert and the placeholder list in
                    ' strSQLcmdValues grow in lockstep, and each parameter is added at the same
                    ' moment as its pair. The provider binds parameters by position, so all three
                    ' sequences must stay in the same order.
                    commandAccess = New OleDbCommand
                    ' This branch builds two lists instead of one: a column list and a VALUES
                    ' list. Empty fields are left out of both, so the column count varies per
                    ' invoice. For example, with only TxnID present the statement names 16
                    ' columns: TxnID plus the fifteen custom fields.
                    With commandAccess
                        '-- Clear the SQL Parameters for good measure, in case we are in a loop a second time or when some idiot who does not know what they are doing try to reuse the command object.
                        .Parameters.Clear()

                        ' TxnID is the only column appended without a leading comma, and every
                        ' later column and placeholder starts with ",". It must therefore stay the
                        ' first block, and its parameter must stay first to line up positionally
                        ' with the first placeholder.
                        If QBInvoice.TxnID <> "" Then
                            ' TxnID is written only when present. When it is present, it is the
                            ' first parameter, so it binds to the first placeholder in VALUES,
                            ' which is @TxnID.
                            .Parameters.AddWithValue("@TxnID", QBInvoice.TxnID)
                            strSQLcmdInsert &= "TxnID"
                            strSQLcmdValues &= "@TxnID"
                        End If

                        ' TimeCreated is left out when empty. The LSData step below still parses
                        ' it, though, and throws if that option is on.
                        If QBInvoice.TimeCreated <> "" Then
                            '-- MM/dd/yyyy hh:mm:ss
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(QBInvoice.TimeCreated))
                            ' With TxnID present, the two lists now read "TxnID,TimeCreated" and
                            ' "@TxnID,@TimeCreated", and the parameters sit in the same order.
                            strSQLcmdInsert &= ",TimeCreated"
                            strSQLcmdValues &= ",@TimeCreated"
                        End If

                        If QBInvoice.TimeModified <> "" Then
                            '-- MM/dd/yyyy hh:mm:ss
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(QBInvoice.TimeModified))
                            strSQLcmdInsert &= ",TimeModified"
                            strSQLcmdValues &= ",@TimeModified"
                        End If

                        If QBInvoice.EditSequence <> "" Then
                            ' EditSequence is inserted as the received text, and is left out when
                            ' empty.
                            .Parameters.AddWithValue("@EditSequence", QBInvoice.EditSequence)
                            strSQLcmdInsert &= ",EditSequence"
                            strSQLcmdValues &= ",@EditSequence"
                        End If

                        ' The same Int32.Parse rules apply as in the update: no separators, no
                        ' decimals, at most 2147483647.
                        If QBInvoice.TxnNumber <> "" Then
                            ' A TxnNumber such as " 42 " inserts as 42, because surrounding spaces
                            ' are allowed, while "42.0" throws and the invoice is not inserted.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(QBInvoice.TxnNumber))
                            strSQLcmdInsert &= ",TxnNumber"
                            strSQLcmdValues &= ",@TxnNumber"
                        End If

                        If QBInvoice.CustomerRef_ListID <> "" Then
                            ' Unlike the UPDATE, empty reference and text fields are left out of
                            ' the INSERT entirely rather than sent as DBNull. The omitted columns
                            ' get their table default.
                            .Parameters.AddWithValue("@CustomerRef_ListID", QBInvoice.CustomerRef_ListID)
                            strSQLcmdInsert &= ",CustomerRef_ListID"
                            strSQLcmdValues &= ",@CustomerRef_ListID"
                        End If

                        ' Each FullName is omitted on its own when empty, so a row may be inserted
                        ' with a ListID but no name, or the reverse, if the source sends only one.
                        If QBInvoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", QBInvoice.CustomerRef_FullName)
                            strSQLcmdInsert &= ",CustomerRef_FullName"
                            strSQLcmdValues &= ",@CustomerRef_FullName"
                        End If

                        If QBInvoice.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", QBInvoice.ClassRef_ListID)
                            strSQLcmdInsert &= ",ClassRef_ListID"
                            strSQLcmdValues &= ",@ClassRef_ListID"
                        End If

                        If QBInvoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", QBInvoice.ClassRef_FullName)
                            strSQLcmdInsert &= ",ClassRef_FullName"
                            strSQLcmdValues &= ",@ClassRef_FullName"
                        End If

                        If QBInvoice.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", QBInvoice.ARAccountRef_ListID)
                            strSQLcmdInsert &= ",ARAccountRef_ListID"
                            strSQLcmdValues &= ",@ARAccountRef_ListID"
                        End If

                        If QBInvoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", QBInvoice.ARAccountRef_FullName)
                            strSQLcmdInsert &= ",ARAccountRef_FullName"
                            strSQLcmdValues &= ",@ARAccountRef_FullName"
                        End If

                        ' The template pair is inserted only for the parts present; an invoice
                        ' with no template leaves both columns at their defaults.
                        If QBInvoice.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", QBInvoice.TemplateRef_ListID)
                            strSQLcmdInsert &= ",TemplateRef_ListID"
                            strSQLcmdValues &= ",@TemplateRef_ListID"
                        End If

                        If QBInvoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", QBInvoice.TemplateRef_FullName)
                            strSQLcmdInsert &= ",TemplateRef_FullName"
                            strSQLcmdValues &= ",@TemplateRef_FullName"
                        End If

                        ' TxnDate is parsed with the current culture. An empty value omits the
                        ' column from the insert.
                        If QBInvoice.TxnDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(QBInvoice.TxnDate))
                            strSQLcmdInsert &= ",TxnDate"
                            strSQLcmdValues &= ",@TxnDate"
                        End If

                        ' RefNumber is text, so leading zeros survive the insert just as they do
                        ' on update.
                        If QBInvoice.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", QBInvoice.RefNumber)
                            strSQLcmdInsert &= ",RefNumber"
                            strSQLcmdValues &= ",@RefNumber"
                        End If

                        ' Each address part is independent on insert. For example, an address with
                        ' only Addr1 and City inserts just those two of the ten bill-to columns,
                        ' and the other eight take their table defaults.
                        If QBInvoice.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", QBInvoice.BillAddress_Addr1)
                            strSQLcmdInsert &= ",BillAddress_Addr1"
                            strSQLcmdValues &= ",@BillAddress_Addr1"
                        End If

                        If QBInvoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", QBInvoice.BillAddress_Addr2)
                            strSQLcmdInsert &= ",BillAddress_Addr2"
                            strSQLcmdValues &= ",@BillAddress_Addr2"
                        End If

                        If QBInvoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", QBInvoice.BillAddress_Addr3)
                            strSQLcmdInsert &= ",BillAddress_Addr3"
                            strSQLcmdValues &= ",@BillAddress_Addr3"
                        End If

                        If QBInvoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", QBInvoice.BillAddress_Addr4)
                            strSQLcmdInsert &= ",BillAddress_Addr4"
                            strSQLcmdValues &= ",@BillAddress_Addr4"
                        End If

                        If QBInvoice.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", QBInvoice.BillAddress_Addr5)
                            strSQLcmdInsert &= ",BillAddress_Addr5"
                            strSQLcmdValues &= ",@BillAddress_Addr5"
                        End If

                        If QBInvoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", QBInvoice.BillAddress_City)
                            strSQLcmdInsert &= ",BillAddress_City"
                            strSQLcmdValues &= ",@BillAddress_City"
                        End If

                        If QBInvoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", QBInvoice.BillAddress_State)
                            strSQLcmdInsert &= ",BillAddress_State"
                            strSQLcmdValues &= ",@BillAddress_State"
                        End If

                        If QBInvoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", QBInvoice.BillAddress_PostalCode)
                            strSQLcmdInsert &= ",BillAddress_PostalCode"
                            strSQLcmdValues &= ",@BillAddress_PostalCode"
                        End If

                        If QBInvoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", QBInvoice.BillAddress_Country)
                            strSQLcmdInsert &= ",BillAddress_Country"
                            strSQLcmdValues &= ",@BillAddress_Country"
                        End If

                        If QBInvoice.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", QBInvoice.BillAddress_Note)
                            strSQLcmdInsert &= ",BillAddress_Note"
                            strSQLcmdValues &= ",@BillAddress_Note"
                        End If

                        ' The ship-to parts follow the same rule: only non-empty parts are named
                        ' in the INSERT, so an invoice without a ship address adds none of the ten
                        ' ship columns.
                        If QBInvoice.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", QBInvoice.ShipAddress_Addr1)
                            strSQLcmdInsert &= ",ShipAddress_Addr1"
                            strSQLcmdValues &= ",@ShipAddress_Addr1"
                        End If

                        If QBInvoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", QBInvoice.ShipAddress_Addr2)
                            strSQLcmdInsert &= ",ShipAddress_Addr2"
                            strSQLcmdValues &= ",@ShipAddress_Addr2"
                        End If

                        If QBInvoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", QBInvoice.ShipAddress_Addr3)
                            strSQLcmdInsert &= ",ShipAddress_Addr3"
                            strSQLcmdValues &= ",@ShipAddress_Addr3"
                        End If

                        If QBInvoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", QBInvoice.ShipAddress_Addr4)
                            strSQLcmdInsert &= ",ShipAddress_Addr4"
                            strSQLcmdValues &= ",@ShipAddress_Addr4"
                        End If

                        If QBInvoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", QBInvoice.ShipAddress_Addr5)
                            strSQLcmdInsert &= ",ShipAddress_Addr5"
                            strSQLcmdValues &= ",@ShipAddress_Addr5"
                        End If

                        If QBInvoice.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", QBInvoice.ShipAddress_City)
                            strSQLcmdInsert &= ",ShipAddress_City"
                            strSQLcmdValues &= ",@ShipAddress_City"
                        End If

                        If QBInvoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", QBInvoice.ShipAddress_State)
                            strSQLcmdInsert &= ",ShipAddress_State"
                            strSQLcmdValues &= ",@ShipAddress_State"
                        End If

                        If QBInvoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", QBInvoice.ShipAddress_PostalCode)
                            strSQLcmdInsert &= ",ShipAddress_PostalCode"
                            strSQLcmdValues &= ",@ShipAddress_PostalCode"
                        End If

                        If QBInvoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", QBInvoice.ShipAddress_Country)
                            strSQLcmdInsert &= ",ShipAddress_Country"
                            strSQLcmdValues &= ",@ShipAddress_Country"
                        End If

                        If QBInvoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", QBInvoice.ShipAddress_Note)
                            strSQLcmdInsert &= ",ShipAddress_Note"
                            strSQLcmdValues &= ",@ShipAddress_Note"
                        End If

                        ' IsPending accepts only True or False text, and anything else throws
                        ' before the insert runs.
                        If QBInvoice.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(QBInvoice.IsPending))
                            strSQLcmdInsert &= ",IsPending"
                            strSQLcmdValues &= ",@IsPending"
                        End If

                        ' IsFinanceCharge is included only when present. An omitted flag takes the
                        ' column default, since no DBNull path exists for it here.
                        If QBInvoice.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(QBInvoice.IsFinanceCharge))
                            strSQLcmdInsert &= ",IsFinanceCharge"
                            strSQLcmdValues &= ",@IsFinanceCharge"
                        End If

                        ' PONumber is left out when empty. The insert has no DBNull branch for it,
                        ' unlike the update.
                        If QBInvoice.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", QBInvoice.PONumber)
                            strSQLcmdInsert &= ",PONumber"
                            strSQLcmdValues &= ",@PONumber"
                        End If

                        If QBInvoice.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", QBInvoice.TermsRef_ListID)
                            strSQLcmdInsert &= ",TermsRef_ListID"
                            strSQLcmdValues &= ",@TermsRef_ListID"
                        End If

                        If QBInvoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", QBInvoice.TermsRef_FullName)
                            strSQLcmdInsert &= ",TermsRef_FullName"
                            strSQLcmdValues &= ",@TermsRef_FullName"
                        End If

                        ' DueDate is omitted when empty and otherwise parsed with the current
                        ' culture, exactly as on update.
                        If QBInvoice.DueDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(QBInvoice.DueDate))
                            strSQLcmdInsert &= ",DueDate"
                            strSQLcmdValues &= ",@DueDate"
                        End If

                        If QBInvoice.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", QBInvoice.SalesRepRef_ListID)
                            strSQLcmdInsert &= ",SalesRepRef_ListID"
                            strSQLcmdValues &= ",@SalesRepRef_ListID"
                        End If

                        If QBInvoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", QBInvoice.SalesRepRef_FullName)
                            strSQLcmdInsert &= ",SalesRepRef_FullName"
                            strSQLcmdValues &= ",@SalesRepRef_FullName"
                        End If

                        If QBInvoice.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", QBInvoice.FOB)
                            strSQLcmdInsert &= ",FOB"
                            strSQLcmdValues &= ",@FOB"
                        End If

                        ' ShipDate is optional in the insert in the same way as DueDate.
                        If QBInvoice.ShipDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(QBInvoice.ShipDate))
                            strSQLcmdInsert &= ",ShipDate"
                            strSQLcmdValues &= ",@ShipDate"
                        End If

                        If QBInvoice.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", QBInvoice.ShipMethodRef_ListID)
                            strSQLcmdInsert &= ",ShipMethodRef_ListID"
                            strSQLcmdValues &= ",@ShipMethodRef_ListID"
                        End If

                        If QBInvoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", QBInvoice.ShipMethodRef_FullName)
                            strSQLcmdInsert &= ",ShipMethodRef_FullName"
                            strSQLcmdValues &= ",@ShipMethodRef_FullName"
                        End If

                        ' Subtotal follows the current culture's decimal separator, and an empty
                        ' value omits the column.
                        If QBInvoice.Subtotal <> "" Then
                            ' Subtotal is sent as a Decimal, not as the original text, so the
                            ' column receives the parsed number.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(QBInvoice.Subtotal))
                            strSQLcmdInsert &= ",Subtotal"
                            strSQLcmdValues &= ",@Subtotal"
                        End If

                        If QBInvoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", QBInvoice.ItemSalesTaxRef_ListID)
                            strSQLcmdInsert &= ",ItemSalesTaxRef_ListID"
                            strSQLcmdValues &= ",@ItemSalesTaxRef_ListID"
                        End If

                        If QBInvoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", QBInvoice.ItemSalesTaxRef_FullName)
                            strSQLcmdInsert &= ",ItemSalesTaxRef_FullName"
                            strSQLcmdValues &= ",@ItemSalesTaxRef_FullName"
                        End If

                        If QBInvoice.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(QBInvoice.SalesTaxPercentage))
                            strSQLcmdInsert &= ",SalesTaxPercentage"
                            strSQLcmdValues &= ",@SalesTaxPercentage"
                        End If

                        If QBInvoice.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(QBInvoice.SalesTaxTotal))
                            strSQLcmdInsert &= ",SalesTaxTotal"
                            strSQLcmdValues &= ",@SalesTaxTotal"
                        End If

                        ' AppliedAmount, BalanceRemaining and the other amounts use
                        ' Convert.ToDecimal, which accepts group separators. "1,234.50" inserts as
                        ' 1234.50 under a culture whose group separator is a comma and whose
                        ' decimal separator is a point.
                        If QBInvoice.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(QBInvoice.AppliedAmount))
                            strSQLcmdInsert &= ",AppliedAmount"
                            strSQLcmdValues &= ",@AppliedAmount"
                        End If

                        If QBInvoice.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(QBInvoice.BalanceRemaining))
                            strSQLcmdInsert &= ",BalanceRemaining"
                            strSQLcmdValues &= ",@BalanceRemaining"
                        End If

                        If QBInvoice.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", QBInvoice.CurrencyRef_ListID)
                            strSQLcmdInsert &= ",CurrencyRef_ListID"
                            strSQLcmdValues &= ",@CurrencyRef_ListID"
                        End If

                        If QBInvoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", QBInvoice.CurrencyRef_FullName)
                            strSQLcmdInsert &= ",CurrencyRef_FullName"
                            strSQLcmdValues &= ",@CurrencyRef_FullName"
                        End If

                        ' An invoice without a rate simply leaves ExchangeRate out of both lists,
                        ' and the column takes its default.
                        If QBInvoice.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(QBInvoice.ExchangeRate))
                            strSQLcmdInsert &= ",ExchangeRate"
                            strSQLcmdValues &= ",@ExchangeRate"
                        End If

                        If QBInvoice.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(QBInvoice.BalRemainingInHomeCurrency))
                            strSQLcmdInsert &= ",BalRemainingInHomeCurrency"
                            strSQLcmdValues &= ",@BalRemainingInHomeCurrency"
                        End If

                        ' The Memo column is bracketed, as in the update, because Memo is an
                        ' Access SQL type keyword.
                        If QBInvoice.Memo <> "" Then
                            ' Unlike the update, an empty memo is simply left out of the insert
                            ' rather than sent as DBNull.
                            .Parameters.AddWithValue("@FooMemo", QBInvoice.Memo)
                            strSQLcmdInsert &= ",[Memo]"
                            strSQLcmdValues &= ",@FooMemo"
                        End If

                        ' IsPaid is inserted only when present. Text other than True or False
                        ' throws before ExecuteNonQuery runs, so nothing is inserted for the
                        ' invoice and gRowsAdded stays unchanged.
                        If QBInvoice.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(QBInvoice.IsPaid))
                            strSQLcmdInsert &= ",IsPaid"
                            strSQLcmdValues &= ",@IsPaid"
                        End If

                        If QBInvoice.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", QBInvoice.CustomerMsgRef_ListID)
                            strSQLcmdInsert &= ",CustomerMsgRef_ListID"
                            strSQLcmdValues &= ",@CustomerMsgRef_ListID"
                        End If

                        If QBInvoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", QBInvoice.CustomerMsgRef_FullName)
                            strSQLcmdInsert &= ",CustomerMsgRef_FullName"
                            strSQLcmdValues &= ",@CustomerMsgRef_FullName"
                        End If

                        ' The print, email and tax-included flags follow the same rule: present
                        ' values are parsed, empty ones are left out.
                        If QBInvoice.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(QBInvoice.IsToBePrinted))
                            strSQLcmdInsert &= ",IsToBePrinted"
                            strSQLcmdValues &= ",@IsToBePrinted"
                        End If

                        If QBInvoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(QBInvoice.IsToBeEmailed))
                            strSQLcmdInsert &= ",IsToBeEmailed"
                            strSQLcmdValues &= ",@IsToBeEmailed"
                        End If

                        If QBInvoice.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(QBInvoice.IsTaxIncluded))
                            strSQLcmdInsert &= ",IsTaxIncluded"
                            strSQLcmdValues &= ",@IsTaxIncluded"
                        End If

                        If QBInvoice.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", QBInvoice.CustSalesTaxCodeRef_ListID)
                            strSQLcmdInsert &= ",CustSalesTaxCodeRef_ListID"
                            strSQLcmdValues &= ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If QBInvoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", QBInvoice.CustSalesTaxCodeRef_FullName)
                            strSQLcmdInsert &= ",CustSalesTaxCodeRef_FullName"
                            strSQLcmdValues &= ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If QBInvoice.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(QBInvoice.SuggestedDiscountAmount))
                            strSQLcmdInsert &= ",SuggestedDiscountAmount"
                            strSQLcmdValues &= ",@SuggestedDiscountAmount"
                        End If

                        ' SuggestedDiscountDate is omitted when empty, so a new row gets the
                        ' column default.
                        If QBInvoice.SuggestedDiscountDate <> "" Then
                            '-- MM/dd/yyyy
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(QBInvoice.SuggestedDiscountDate))
                            strSQLcmdInsert &= ",SuggestedDiscountDate"
                            strSQLcmdValues &= ",@SuggestedDiscountDate"
                        End If

                        ' Other is omitted when empty, unlike the update, where an empty value
                        ' writes NULL.
                        If QBInvoice.Other <> "" Then
                            .Parameters.AddWithValue("@Other", QBInvoice.Other)
                            strSQLcmdInsert &= ",Other"
                            strSQLcmdValues &= ",@Other"
                        End If

                        ' ExternalGUID is inserted as text when present and omitted otherwise,
                        ' matching its update handling.
                        If QBInvoice.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", QBInvoice.ExternalGUID)
                            strSQLcmdInsert &= ",ExternalGUID"
                            strSQLcmdValues &= ",@ExternalGUID"
                        End If

                        If QBInvoice.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", QBInvoice.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        ' The fifteen CustomField columns are named on every insert, either with a
                        ' value or DBNull. The invoice table must therefore contain all of them,
                        ' even when the source sends none.
                        strSQLcmdInsert &= ",CustomField1"
                        strSQLcmdValues &= ",@CustomField1"

                        If QBInvoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", QBInvoice.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField2"
                        strSQLcmdValues &= ",@CustomField2"

                        If QBInvoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", QBInvoice.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField3"
                        strSQLcmdValues &= ",@CustomField3"

                        If QBInvoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", QBInvoice.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField4"
                        strSQLcmdValues &= ",@CustomField4"

                        If QBInvoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", QBInvoice.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField5"
                        strSQLcmdValues &= ",@CustomField5"

                        If QBInvoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", QBInvoice.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField6"
                        strSQLcmdValues &= ",@CustomField6"

                        If QBInvoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", QBInvoice.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField7"
                        strSQLcmdValues &= ",@CustomField7"

                        If QBInvoice.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", QBInvoice.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField8"
                        strSQLcmdValues &= ",@CustomField8"

                        If QBInvoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", QBInvoice.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField9"
                        strSQLcmdValues &= ",@CustomField9"

                        If QBInvoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", QBInvoice.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField10"
                        strSQLcmdValues &= ",@CustomField10"

                        If QBInvoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", QBInvoice.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField11"
                        strSQLcmdValues &= ",@CustomField11"

                        If QBInvoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", QBInvoice.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField12"
                        strSQLcmdValues &= ",@CustomField12"

                        If QBInvoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", QBInvoice.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField13"
                        strSQLcmdValues &= ",@CustomField13"

                        If QBInvoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", QBInvoice.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField14"
                        strSQLcmdValues &= ",@CustomField14"

                        If QBInvoice.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", QBInvoice.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        strSQLcmdInsert &= ",CustomField15"
                        strSQLcmdValues &= ",@CustomField15"

                        '-- This is where we will assign a value to the UserData column. If it is present then is it never reversed.
                        If QBInvoice.UserData <> "" Then
                            ' UserData is inserted only when present; otherwise the column takes
                            ' its table default.
                            .Parameters.AddWithValue("@UserData", QBInvoice.UserData)
                            strSQLcmdInsert &= ",UserData"
                            strSQLcmdValues &= ",@UserData"
                        End If

                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' The same rule as on update applies: equal times give "QBAdded" and
                            ' an earlier creation time gives "QBUpdated". Otherwise LSData is left
                            ' out of the column list and takes its column default. An empty
                            ' TimeCreated or TimeModified makes DateTime.Parse throw, and the
                            ' invoice is then not inserted.
                            If DateTime.Compare(DateTime.Parse(QBInvoice.TimeCreated), DateTime.Parse(QBInvoice.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                ' LSData goes last in both lists, so its parameter, added just
                                ' before, lines up positionally.
                                strSQLcmdInsert = strSQLcmdInsert & ",LSData"
                                strSQLcmdValues = strSQLcmdValues & ",@LSData"
                            ElseIf DateTime.Compare(DateTime.Parse(QBInvoice.TimeCreated), DateTime.Parse(QBInvoice.TimeModified)) < 0 Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                strSQLcmdInsert = strSQLcmdInsert & ",LSData"
                                strSQLcmdValues = strSQLcmdValues & ",@LSData"
                            End If
                        End If

                        ' This closes both lists into one statement. For example, with only TxnID
                        ' and TimeCreated set plus the fifteen custom fields, the statement reads
                        ' "INSERT INTO invoice ( TxnID,TimeCreated,CustomField1,... ) VALUES (
                        ' @TxnID,@TimeCreated,@CustomField1,... )".
                        strSQLcmdInsert &= " ) VALUES ( " & strSQLcmdValues & " )"
                        ' The connection is attached only now. The command had none while its
                        ' parameters and text were being assembled, and none is needed until it
                        ' runs.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLcmdInsert
                    End With
                    ' gRowsAdded grows only after the insert succeeds, so the progress total below
                    ' never counts a failed invoice.
                    commandAccess.ExecuteNonQuery()
                    ' Each insert gets its own command, released here, so the next invoice starts
                    ' from a new command with an empty parameter collection.
                    commandAccess.Dispose()

                    '-- Keep track of the counts in the Results area.
                    gRowsAdded = gRowsAdded + 1
                End If

                '-- Update Progress Bar Form
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                '-- Get the number of child rows in each collection for future looping purposes
                lLinkedTxnCount += QBInvoice.linkedTxnList.Count
                ' These running totals grow only for invoices whose own row was written, because
                ' they follow the write inside the same Try. They serve as the totals for the
                ' child progress bars.
                lInvoiceLineRetCount += QBInvoice.invoiceLineRetList.Count
                lInvoiceLineGroupRetCount += QBInvoice.invoiceLineGroupRetList.Count

            Catch ex As Exception
                ' The failure is both logged and recorded through NewError, then the loop carries
                ' on. Neither row counter was incremented for this invoice, and its child counts
                ' were not added either.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & QBInvoice.TxnID & ". " & ex.Message, gMyName, False)
                ' The log line carries the failing TxnID and the exception message. NewError is
                ' passed TableNameQB, a fixed operation text and the same message, so both records
                ' exist for each failed invoice.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        '-- Populate any child tables
        If gSupportSubTablesPopulate = True Then
            '-- First loop - inserts - LinkedTxns
            For Each oInvoice As Invoice In _invoiceList
                '-- Process the LinkedTxn List objects
                If oInvoice.linkedTxnList.Count > 0 Then
                    ' The old child rows for this invoice are deleted before any new row is
                    ' inserted. If an insert throws, the catch ends this invoice's work, leaving
                    ' only the rows inserted before the failure.
                    Try

                        ' In each child pass, cancellation is checked once per invoice that has
                        ' children, before its old rows are deleted. A cancel is therefore
                        ' honoured only between invoices, never between a delete and the inserts
                        ' that follow it.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving, so listeners are told of the
                            ' cancel even when it stops a child pass rather than the invoice loop.
                            RaiseEvent CancelEvent()
                            ' Returning from inside this pass also skips the line and group passes
                            ' for every invoice, including invoices whose links were never
                            ' reached.
                            Return
                        End If

                        '-- Removed the child records
                        DeleteChildRecordFromDB("linkedtxnret", oInvoice.TxnID)

                        ' ChildTableEvent is raised only after the DeleteChildRecordFromDB call
                        ' returns. If that call throws, the error is logged and no child table
                        ' name is announced for this invoice.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' n restarts for each invoice, while the total passed with it was summed
                        ' over all invoices in the first loop.
                        Dim n As Long = 0
                        ' This pass walks the whole list again, including invoices whose own row
                        ' failed in the first loop.
                        For Each LT As LinkedTxn In oInvoice.linkedTxnList
                            '-- Update the Child Progress bar
                            n = n + 1
                            ' The child progress reports this invoice's position n against the
                            ' running total held in lLinkedTxnCount.
                            RaiseEvent ChildRecordEvent(n, lLinkedTxnCount)
                            '-- Initialize the has value as empty strings
                            strSQLcmdInsert = ""
                            strSQLcmdValues = ""

                            '-- Build a insert SQL Command object for the linkedTxn child table
                            strSQLcmdInsert = "INSERT INTO linkedtxnret ( "

                            ' A new command is created per child row, so the parameters and text
                            ' from the previous row never carry over.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnID is the only column without a leading comma here, so this
                                ' block must stay first, both in the text and in the parameter
                                ' order.
                                If LT.TxnID <> "" Then
                                    ' This TxnID is the linked transaction's own TxnID, taken from
                                    ' LT, not the parent invoice's. The parent's TxnID appears in
                                    ' this pass only in the DeleteChildRecordFromDB call and in
                                    ' the error log.
                                    .Parameters.AddWithValue("@TxnID", LT.TxnID)
                                    strSQLcmdInsert &= "TxnID"
                                    strSQLcmdValues &= "@TxnID"
                                End If

                                ' TxnType and LinkType are plain text, each omitted when empty.
                                If LT.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", LT.TxnType)
                                    strSQLcmdInsert &= ",TxnType"
                                    strSQLcmdValues &= ",@TxnType"
                                End If

                                ' The date is parsed with the current culture, and unparseable
                                ' text throws and ends this invoice's linked rows.
                                If LT.TxnDate <> "" Then
                                    '-- MM/dd/yyyy
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(LT.TxnDate))
                                    strSQLcmdInsert &= ",TxnDate"
                                    strSQLcmdValues &= ",@TxnDate"
                                End If

                                ' RefNumber here is the linked transaction's reference, stored as
                                ' text, so leading zeros are kept.
                                If LT.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", LT.RefNumber)
                                    strSQLcmdInsert &= ",RefNumber"
                                    strSQLcmdValues &= ",@RefNumber"
                                End If

                                ' LinkType is stored as the received text; no check limits it to a
                                ' fixed set of values here.
                                If LT.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", LT.LinkType)
                                    strSQLcmdInsert &= ",LinkType"
                                    strSQLcmdValues &= ",@LinkType"
                                End If

                                ' Amount follows the current culture's decimal separator. A bad
                                ' value throws and stops the remaining linked rows of this
                                ' invoice.
                                If LT.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(LT.Amount))
                                    strSQLcmdInsert &= ",Amount"
                                    strSQLcmdValues &= ",@Amount"
                                End If

                                ' PARENT_IDKEY is omitted when empty, so the column takes its
                                ' default.
                                If LT.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", LT.PARENT_IDKEY)
                                    strSQLcmdInsert &= ",PARENT_IDKEY"
                                    strSQLcmdValues &= ",@PARENT_IDKEY"
                                End If

                                '-- Set all the fields that are part of every table
                                If LT.SeqNum <> -1 Then
                                    ' A SeqNum of -1 means no sequence number, and the column is
                                    ' then omitted. Any other value is passed as text.
                                    .Parameters.AddWithValue("@SeqNum", LT.SeqNum.ToString)
                                    ' For example, a SeqNum of 0 is kept and written as "0". Only
                                    ' -1 leaves the column out.
                                    strSQLcmdInsert &= ",SeqNum"
                                    strSQLcmdValues &= ",@SeqNum"
                                End If

                                ' For example, a link with TxnID, TxnType and Amount set becomes
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                strSQLcmdInsert &= " ) VALUES ( " & strSQLcmdValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLcmdInsert
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' This is reached only when every row for this invoice was written. A
                        ' failure skips it and leaves the child table name from above in place.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The error is logged under the parent invoice's TxnID, and the pass
                        ' continues with the next invoice.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' This uses the same NewError arguments as the invoice loop, so errors
                        ' from invoices and from their child rows are reported with the same table
                        ' name and operation text.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            '-- Second loop - inserts - InvoiceLineRet
            For Each oInvoice As Invoice In _invoiceList
                '-- Process the InvoiceLineRet List objects
                If oInvoice.invoiceLineRetList.Count > 0 Then
                    ' This has the same per-invoice scope as the LinkedTxn pass: one failing line
                    ' ends the remaining lines of that invoice only.
                    Try

                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel here skips the remaining line inserts for later invoices
                            ' and the whole group pass. Lines already written for earlier invoices
                            ' stay.
                            Return
                        End If

                        '-- Removed the child records
                        DeleteChildRecordFromDB("invoicelineret", oInvoice.TxnID)

                        ' The pass announces InvoiceLineRet each time an invoice with lines
                        ' starts, and clears the name with an empty string after that invoice's
                        ' last line.
                        RaiseEvent ChildTableEvent("InvoiceLineRet")
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")

                        ' Only top-level lines are counted and reported here. Lines inside groups
                        ' are written in the third pass without progress events.
                        Dim n As Long = 0
                        ' An invoice with no top-level lines skips this block entirely, even when
                        ' it has groups. Its group item lines are handled in the third pass.
                        For Each InvLR As InvoiceLineRet In oInvoice.invoiceLineRetList
                            '-- Update the Child Progress bar
                            n = n + 1
                            RaiseEvent ChildRecordEvent(n, lInvoiceLineRetCount)
                            '-- Initialize the has value as empty strings
                            strSQLcmdInsert = ""
                            strSQLcmdValues = ""

                            '-- Build a insert SQL Command object for the invoiceLineRet child table
                            strSQLcmdInsert = "INSERT INTO invoicelineret ( "

                            ' A fresh command is built per line, keeping each statement's
                            ' parameter list self-contained.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma and must remain the
                                ' first block.
                                If InvLR.TxnLineID <> "" Then
                                    ' TxnLineID is the line's own identifier, kept as text. No
                                    ' column in this statement takes oInvoice.TxnID directly; only
                                    ' fields carried by InvLR are written.
                                    .Parameters.AddWithValue("@TxnLineID", InvLR.TxnLineID)
                                    strSQLcmdInsert &= "TxnLineID"
                                    strSQLcmdValues &= "@TxnLineID"
                                End If

                                If InvLR.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", InvLR.ItemRef_ListID)
                                    strSQLcmdInsert &= ",ItemRef_ListID"
                                    strSQLcmdValues &= ",@ItemRef_ListID"
                                End If

                                If InvLR.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", InvLR.ItemRef_FullName)
                                    strSQLcmdInsert &= ",ItemRef_FullName"
                                    strSQLcmdValues &= ",@ItemRef_FullName"
                                End If

                                If InvLR.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", InvLR.Desc)
                                    ' DESC is the SQL sort-order keyword, so the column name is
                                    ' bracketed. The parameter name only needs to be unique within
                                    ' this command.
                                    strSQLcmdInsert &= ",[Desc]"
                                    strSQLcmdValues &= ",@FooDesc"
                                End If

                                If InvLR.Quantity <> "" Then
                                    ' Quantity uses the current culture's decimal separator. For
                                    ' example, "2.5" reads as 2.5 under a point-decimal culture.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(InvLR.Quantity))
                                    strSQLcmdInsert &= ",Quantity"
                                    strSQLcmdValues &= ",@Quantity"
                                End If

                                ' UnitOfMeasure and the override unit-of-measure set reference are
                                ' text fields, each omitted when empty.
                                If InvLR.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", InvLR.UnitOfMeasure)
                                    strSQLcmdInsert &= ",UnitOfMeasure"
                                    strSQLcmdValues &= ",@UnitOfMeasure"
                                End If

                                If InvLR.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", InvLR.OverrideUOMSetRef_ListID)
                                    strSQLcmdInsert &= ",OverrideUOMSetRef_ListID"
                                    strSQLcmdValues &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If InvLR.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", InvLR.OverrideUOMSetRef_FullName)
                                    strSQLcmdInsert &= ",OverrideUOMSetRef_FullName"
                                    strSQLcmdValues &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate is parsed as a decimal with the current culture, and an
                                ' empty value omits the column.
                                If InvLR.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(InvLR.Rate))
                                    strSQLcmdInsert &= ",Rate"
                                    strSQLcmdValues &= ",@Rate"
                                End If

                                ' RatePercent is a Decimal like Rate. A line may carry either,
                                ' both or neither, and each is written on its own.
                                If InvLR.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(InvLR.RatePercent))
                                    strSQLcmdInsert &= ",RatePercent"
                                    strSQLcmdValues &= ",@RatePercent"
                                End If

                                ' The line's class reference is its own. Nothing here copies the
                                ' invoice's ClassRef onto lines that lack one.
                                If InvLR.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", InvLR.ClassRef_ListID)
                                    strSQLcmdInsert &= ",ClassRef_ListID"
                                    strSQLcmdValues &= ",@ClassRef_ListID"
                                End If

                                If InvLR.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", InvLR.ClassRef_FullName)
                                    strSQLcmdInsert &= ",ClassRef_FullName"
                                    strSQLcmdValues &= ",@ClassRef_FullName"
                                End If

                                ' Amount and TaxAmount are written as sent; the line's Amount is
                                ' not recomputed from Quantity and Rate.
                                If InvLR.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(InvLR.Amount))
                                    strSQLcmdInsert &= ",Amount"
                                    strSQLcmdValues &= ",@Amount"
                                End If

                                If InvLR.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(InvLR.TaxAmount))
                                    strSQLcmdInsert &= ",TaxAmount"
                                    strSQLcmdValues &= ",@TaxAmount"
                                End If

                                ' The site and site-location references are four independent text
                                ' fields, each omitted when empty.
                                If InvLR.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", InvLR.InvSiteRef_ListID)
                                    strSQLcmdInsert &= ",InvSiteRef_ListID"
                                    strSQLcmdValues &= ",@InvSiteRef_ListID"
                                End If

                                If InvLR.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", InvLR.InvSiteRef_FullName)
                                    strSQLcmdInsert &= ",InvSiteRef_FullName"
                                    strSQLcmdValues &= ",@InvSiteRef_FullName"
                                End If

                                If InvLR.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", InvLR.InvSiteLocRef_ListID)
                                    strSQLcmdInsert &= ",InvSiteLocRef_ListID"
                                    strSQLcmdValues &= ",@InvSiteLocRef_ListID"
                                End If

                                If InvLR.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", InvLR.InvSiteLocRef_FullName)
                                    strSQLcmdInsert &= ",InvSiteLocRef_FullName"
                                    strSQLcmdValues &= ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are text and omitted when empty.
                                If InvLR.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", InvLR.SerialNumber)
                                    strSQLcmdInsert &= ",SerialNumber"
                                    strSQLcmdValues &= ",@SerialNumber"
                                End If

                                If InvLR.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", InvLR.LotNumber)
                                    strSQLcmdInsert &= ",LotNumber"
                                    strSQLcmdValues &= ",@LotNumber"
                                End If

                                ' ServiceDate is parsed with the current culture. A bad date
                                ' throws and ends the remaining lines of this invoice, while
                                ' earlier lines stay written.
                                If InvLR.ServiceDate <> "" Then
                                    '-- MM/dd/yyyy
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(InvLR.ServiceDate))
                                    strSQLcmdInsert &= ",ServiceDate"
                                    strSQLcmdValues &= ",@ServiceDate"
                                End If

                                If InvLR.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", InvLR.SalesTaxCodeRef_ListID)
                                    strSQLcmdInsert &= ",SalesTaxCodeRef_ListID"
                                    strSQLcmdValues &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If InvLR.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", InvLR.SalesTaxCodeRef_FullName)
                                    strSQLcmdInsert &= ",SalesTaxCodeRef_FullName"
                                    strSQLcmdValues &= ",@SalesTaxCodeRef_FullName"
                                End If

                                ' IsTaxable accepts only True or False text, and anything else
                                ' throws and ends this invoice's lines.
                                If InvLR.IsTaxable <> "" Then
                                    ' Unlike the invoice flags, IsTaxable has no kept-value path
                                    ' here: a new row either gets the parsed flag or the column
                                    ' default.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(InvLR.IsTaxable))
                                    strSQLcmdInsert &= ",IsTaxable"
                                    strSQLcmdValues &= ",@IsTaxable"
                                End If

                                ' Other1 and Other2 are free text, omitted when empty.
                                If InvLR.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", InvLR.Other1)
                                    strSQLcmdInsert &= ",Other1"
                                    strSQLcmdValues &= ",@Other1"
                                End If

                                If InvLR.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", InvLR.Other2)
                                    strSQLcmdInsert &= ",Other2"
                                    strSQLcmdValues &= ",@Other2"
                                End If

                                ' The link-to-transaction IDs are stored as text and omitted when
                                ' empty.
                                If InvLR.LinkToTxn_TxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", InvLR.LinkToTxn_TxnID)
                                    strSQLcmdInsert &= ",LinkToTxn_TxnID"
                                    strSQLcmdValues &= ",@LinkToTxn_TxnID"
                                End If

                                If InvLR.LinkToTxn_TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", InvLR.LinkToTxn_TxnLineID)
                                    strSQLcmdInsert &= ",LinkToTxn_TxnLineID"
                                    strSQLcmdValues &= ",@LinkToTxn_TxnLineID"
                                End If

                                ' Line custom fields are always named, so invoicelineret must have
                                ' all fifteen CustomField columns.
                                If InvLR.CustomField1 <> "" Then
                                    ' Each line's custom field adds one parameter from one branch
                                    ' or the other, then one column and one placeholder, keeping
                                    ' the three sequences aligned.
                                    .Parameters.AddWithValue("@CustomField1", InvLR.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField1"
                                strSQLcmdValues &= ",@CustomField1"

                                If InvLR.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", InvLR.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField2"
                                strSQLcmdValues &= ",@CustomField2"

                                If InvLR.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", InvLR.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField3"
                                strSQLcmdValues &= ",@CustomField3"

                                If InvLR.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", InvLR.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField4"
                                strSQLcmdValues &= ",@CustomField4"

                                If InvLR.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", InvLR.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField5"
                                strSQLcmdValues &= ",@CustomField5"

                                If InvLR.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", InvLR.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField6"
                                strSQLcmdValues &= ",@CustomField6"

                                If InvLR.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", InvLR.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField7"
                                strSQLcmdValues &= ",@CustomField7"

                                If InvLR.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", InvLR.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField8"
                                strSQLcmdValues &= ",@CustomField8"

                                If InvLR.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", InvLR.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField9"
                                strSQLcmdValues &= ",@CustomField9"

                                If InvLR.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", InvLR.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField10"
                                strSQLcmdValues &= ",@CustomField10"

                                If InvLR.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", InvLR.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField11"
                                strSQLcmdValues &= ",@CustomField11"

                                If InvLR.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", InvLR.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField12"
                                strSQLcmdValues &= ",@CustomField12"

                                If InvLR.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", InvLR.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField13"
                                strSQLcmdValues &= ",@CustomField13"

                                If InvLR.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", InvLR.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField14"
                                strSQLcmdValues &= ",@CustomField14"

                                If InvLR.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", InvLR.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField15"
                                strSQLcmdValues &= ",@CustomField15"

                                ' PARENT_IDKEY is written only when the line carries one;
                                ' otherwise the column takes its default.
                                If InvLR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", InvLR.PARENT_IDKEY)
                                    strSQLcmdInsert &= ",PARENT_IDKEY"
                                    strSQLcmdValues &= ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when the line carries one.
                                ' Otherwise the column is omitted and takes its default.
                                If InvLR.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", InvLR.GroupPARENT_IDKEY)
                                    strSQLcmdInsert &= ",GroupPARENT_IDKEY"
                                    strSQLcmdValues &= ",@GroupPARENT_IDKEY"
                                End If

                                '-- Set all the fields that are part of every table
                                If InvLR.SeqNum <> -1 Then
                                    ' -1 marks an unset SeqNum, which omits the column. Any other
                                    ' value goes in as text.
                                    .Parameters.AddWithValue("@SeqNum", InvLR.SeqNum.ToString)
                                    strSQLcmdInsert &= ",SeqNum"
                                    strSQLcmdValues &= ",@SeqNum"
                                End If

                                ' For example, a line with TxnLineID, ItemRef_ListID and the
                                ' custom fields becomes "INSERT INTO invoicelineret (
                                ' TxnLineID,ItemRef_ListID,CustomField1,... ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@CustomField1,... )".
                                strSQLcmdInsert &= " ) VALUES ( " & strSQLcmdValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLcmdInsert
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The error is logged under the parent invoice's TxnID, and the pass moves
                        ' on to the next invoice.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            '-- Third loop - inserts - invoiceLineGroupRet
            For Each oInvoice As Invoice In _invoiceList
                '-- Process the InvoiceLineGroupRet List objects
                If oInvoice.invoiceLineGroupRetList.Count > 0 Then
                    ' This Try is per invoice, like the other child passes. It covers the delete,
                    ' every group row and every group item line of that invoice.
                    Try

                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Returning here leaves groups of later invoices unwritten, while
                            ' groups written for earlier invoices stay in place.
                            Return
                        End If

                        '-- Removed the child records
                        DeleteChildRecordFromDB("invoicelinegroupret", oInvoice.TxnID)

                        RaiseEvent ChildTableEvent("InvoiceLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")

                        Dim n As Long = 0
                        ' Each group row is inserted, then its item lines, before the next group
                        ' starts. An exception anywhere in a group or its lines ends the rest of
                        ' this invoice's groups.
                        For Each InvLGR As InvoiceLineGroupRet In oInvoice.invoiceLineGroupRetList
                            '-- Update the Child Progress bar
                            n = n + 1
                            ' Progress counts groups against the running total from the first
                            ' loop.
                            RaiseEvent ChildRecordEvent(n, lInvoiceLineGroupRetCount)
                            '-- Initialize the has value as empty strings
                            strSQLcmdInsert = ""
                            strSQLcmdValues = ""

                            '-- Build a insert SQL Command object for the invoiceLineGroupRet child table
                            strSQLcmdInsert = "INSERT INTO invoicelinegroupret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' The group's TxnLineID opens both lists. The same value is later
                                ' passed to DeleteChildGroupRecordFromDB once this group row is
                                ' written.
                                If InvLGR.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", InvLGR.TxnLineID)
                                    strSQLcmdInsert &= "TxnLineID"
                                    strSQLcmdValues &= "@TxnLineID"
                                End If

                                ' The ItemGroupRef ListID and FullName are text fields, each
                                ' omitted when empty.
                                If InvLGR.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", InvLGR.ItemGroupRef_ListID)
                                    strSQLcmdInsert &= ",ItemGroupRef_ListID"
                                    strSQLcmdValues &= ",@ItemGroupRef_ListID"
                                End If

                                If InvLGR.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", InvLGR.ItemGroupRef_FullName)
                                    strSQLcmdInsert &= ",ItemGroupRef_FullName"
                                    strSQLcmdValues &= ",@ItemGroupRef_FullName"
                                End If

                                ' Desc is bracketed here for the same keyword reason as in the
                                ' line pass, and uses the same @FooDesc parameter name.
                                If InvLGR.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", InvLGR.Desc)
                                    strSQLcmdInsert &= ",[Desc]"
                                    strSQLcmdValues &= ",@FooDesc"
                                End If

                                ' A group's Quantity is a Decimal under the current culture. A bad
                                ' value throws before the group row is written, so none of its
                                ' item lines are written either.
                                If InvLGR.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(InvLGR.Quantity))
                                    strSQLcmdInsert &= ",Quantity"
                                    strSQLcmdValues &= ",@Quantity"
                                End If

                                If InvLGR.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", InvLGR.UnitOfMeasure)
                                    strSQLcmdInsert &= ",UnitOfMeasure"
                                    strSQLcmdValues &= ",@UnitOfMeasure"
                                End If

                                If InvLGR.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", InvLGR.OverrideUOMSetRef_ListID)
                                    strSQLcmdInsert &= ",OverrideUOMSetRef_ListID"
                                    strSQLcmdValues &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If InvLGR.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", InvLGR.OverrideUOMSetRef_FullName)
                                    strSQLcmdInsert &= ",OverrideUOMSetRef_FullName"
                                    strSQLcmdValues &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' IsPrintItemsInGroup accepts only True or False text, and other
                                ' values throw before the group row is written.
                                If InvLGR.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(InvLGR.IsPrintItemsInGroup))
                                    strSQLcmdInsert &= ",IsPrintItemsInGroup"
                                    strSQLcmdValues &= ",@IsPrintItemsInGroup"
                                End If

                                If InvLGR.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with the current culture. An empty
                                    ' value omits the column.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(InvLGR.TotalAmount))
                                    strSQLcmdInsert &= ",TotalAmount"
                                    strSQLcmdValues &= ",@TotalAmount"
                                End If

                                ' The group row also always names all fifteen custom-field
                                ' columns, so invoicelinegroupret must contain them.
                                If InvLGR.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", InvLGR.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField1"
                                strSQLcmdValues &= ",@CustomField1"

                                If InvLGR.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", InvLGR.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField2"
                                strSQLcmdValues &= ",@CustomField2"

                                If InvLGR.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", InvLGR.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField3"
                                strSQLcmdValues &= ",@CustomField3"

                                If InvLGR.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", InvLGR.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField4"
                                strSQLcmdValues &= ",@CustomField4"

                                If InvLGR.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", InvLGR.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField5"
                                strSQLcmdValues &= ",@CustomField5"

                                If InvLGR.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", InvLGR.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField6"
                                strSQLcmdValues &= ",@CustomField6"

                                If InvLGR.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", InvLGR.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField7"
                                strSQLcmdValues &= ",@CustomField7"

                                If InvLGR.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", InvLGR.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField8"
                                strSQLcmdValues &= ",@CustomField8"

                                If InvLGR.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", InvLGR.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField9"
                                strSQLcmdValues &= ",@CustomField9"

                                If InvLGR.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", InvLGR.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField10"
                                strSQLcmdValues &= ",@CustomField10"

                                If InvLGR.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", InvLGR.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField11"
                                strSQLcmdValues &= ",@CustomField11"

                                If InvLGR.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", InvLGR.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField12"
                                strSQLcmdValues &= ",@CustomField12"

                                If InvLGR.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", InvLGR.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField13"
                                strSQLcmdValues &= ",@CustomField13"

                                If InvLGR.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", InvLGR.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField14"
                                strSQLcmdValues &= ",@CustomField14"

                                If InvLGR.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", InvLGR.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                strSQLcmdInsert &= ",CustomField15"
                                strSQLcmdValues &= ",@CustomField15"

                                ' PARENT_IDKEY is written for the group only when present.
                                If InvLGR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", InvLGR.PARENT_IDKEY)
                                    strSQLcmdInsert &= ",PARENT_IDKEY"
                                    strSQLcmdValues &= ",@PARENT_IDKEY"
                                End If

                                '-- Set all the fields that are part of every table
                                If InvLGR.SeqNum <> -1 Then
                                    ' A SeqNum of -1 omits the column, and any other value is
                                    ' passed as text.
                                    .Parameters.AddWithValue("@SeqNum", InvLGR.SeqNum.ToString)
                                    strSQLcmdInsert &= ",SeqNum"
                                    strSQLcmdValues &= ",@SeqNum"
                                End If

                                ' For example, a group with only TxnLineID and TotalAmount set
                                ' becomes "INSERT INTO invoicelinegroupret (
                                ' TxnLineID,TotalAmount,CustomField1,...,CustomField15 ) VALUES (
                                ' @TxnLineID,@TotalAmount,@CustomField1,...,@CustomField15 )".
                                strSQLcmdInsert &= " ) VALUES ( " & strSQLcmdValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLcmdInsert
                            End With
                            ' The group row is written first. Its old item lines are then removed
                            ' by the group's TxnLineID and its current lines inserted into
                            ' invoicelineret, the same table the second pass fills with top-level
                            ' lines.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                            '-- We need to remove the line items for each group prior to saving.
                            DeleteChildGroupRecordFromDB("invoicelineret", InvLGR.TxnLineID)

                            '-- Save the Group Item lines
                            For Each InvoiceLine As InvoiceLineRet In InvLGR.invoiceLineRetList

                                '-- Initialize the has value as empty strings
                                strSQLcmdInsert = ""
                                strSQLcmdValues = ""

                                '-- Build a insert SQL Command object for the Item child table
                                strSQLcmdInsert = "INSERT INTO invoicelineret ( "

                                ' No ChildRecordEvent is raised for group item lines, so the child
                                ' progress bar advances once per group, not once per line.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()

                                    ' As in the top-level lines, TxnLineID opens both lists
                                    ' without a comma and must stay first.
                                    If InvoiceLine.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", InvoiceLine.TxnLineID)
                                        strSQLcmdInsert &= "TxnLineID"
                                        strSQLcmdValues &= "@TxnLineID"
                                    End If

                                    If InvoiceLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", InvoiceLine.ItemRef_ListID)
                                        strSQLcmdInsert &= ",ItemRef_ListID"
                                        strSQLcmdValues &= ",@ItemRef_ListID"
                                    End If

                                    If InvoiceLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", InvoiceLine.ItemRef_FullName)
                                        strSQLcmdInsert &= ",ItemRef_FullName"
                                        strSQLcmdValues &= ",@ItemRef_FullName"
                                    End If

                                    ' The item line's Desc uses the same bracketed column and
                                    ' @FooDesc parameter as top-level lines.
                                    If InvoiceLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", InvoiceLine.Desc)
                                        strSQLcmdInsert &= ",[Desc]"
                                        strSQLcmdValues &= ",@FooDesc"
                                    End If

                                    ' Group item lines are parsed with the same rules as top-level
                                    ' lines: Decimal for quantities and amounts under the current
                                    ' culture, and any bad value throws.
                                    If InvoiceLine.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(InvoiceLine.Quantity))
                                        strSQLcmdInsert &= ",Quantity"
                                        strSQLcmdValues &= ",@Quantity"
                                    End If

                                    If InvoiceLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", InvoiceLine.UnitOfMeasure)
                                        strSQLcmdInsert &= ",UnitOfMeasure"
                                        strSQLcmdValues &= ",@UnitOfMeasure"
                                    End If

                                    If InvoiceLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", InvoiceLine.OverrideUOMSetRef_ListID)
                                        strSQLcmdInsert &= ",OverrideUOMSetRef_ListID"
                                        strSQLcmdValues &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If InvoiceLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", InvoiceLine.OverrideUOMSetRef_FullName)
                                        strSQLcmdInsert &= ",OverrideUOMSetRef_FullName"
                                        strSQLcmdValues &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If InvoiceLine.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(InvoiceLine.Rate))
                                        strSQLcmdInsert &= ",Rate"
                                        strSQLcmdValues &= ",@Rate"
                                    End If

                                    If InvoiceLine.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(InvoiceLine.RatePercent))
                                        strSQLcmdInsert &= ",RatePercent"
                                        strSQLcmdValues &= ",@RatePercent"
                                    End If

                                    If InvoiceLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", InvoiceLine.ClassRef_ListID)
                                        strSQLcmdInsert &= ",ClassRef_ListID"
                                        strSQLcmdValues &= ",@ClassRef_ListID"
                                    End If

                                    If InvoiceLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", InvoiceLine.ClassRef_FullName)
                                        strSQLcmdInsert &= ",ClassRef_FullName"
                                        strSQLcmdValues &= ",@ClassRef_FullName"
                                    End If

                                    ' Each item line's Amount is stored as sent; it is not summed
                                    ' into the group's TotalAmount here.
                                    If InvoiceLine.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(InvoiceLine.Amount))
                                        strSQLcmdInsert &= ",Amount"
                                        strSQLcmdValues &= ",@Amount"
                                    End If

                                    If InvoiceLine.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(InvoiceLine.TaxAmount))
                                        strSQLcmdInsert &= ",TaxAmount"
                                        strSQLcmdValues &= ",@TaxAmount"
                                    End If

                                    If InvoiceLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", InvoiceLine.InvSiteRef_ListID)
                                        strSQLcmdInsert &= ",InvSiteRef_ListID"
                                        strSQLcmdValues &= ",@InvSiteRef_ListID"
                                    End If

                                    If InvoiceLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", InvoiceLine.InvSiteRef_FullName)
                                        strSQLcmdInsert &= ",InvSiteRef_FullName"
                                        strSQLcmdValues &= ",@InvSiteRef_FullName"
                                    End If

                                    If InvoiceLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", InvoiceLine.InvSiteLocRef_ListID)
                                        strSQLcmdInsert &= ",InvSiteLocRef_ListID"
                                        strSQLcmdValues &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If InvoiceLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", InvoiceLine.InvSiteLocRef_FullName)
                                        strSQLcmdInsert &= ",InvSiteLocRef_FullName"
                                        strSQLcmdValues &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If InvoiceLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", InvoiceLine.SerialNumber)
                                        strSQLcmdInsert &= ",SerialNumber"
                                        strSQLcmdValues &= ",@SerialNumber"
                                    End If

                                    If InvoiceLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", InvoiceLine.LotNumber)
                                        strSQLcmdInsert &= ",LotNumber"
                                        strSQLcmdValues &= ",@LotNumber"
                                    End If

                                    ' ServiceDate on an item line is optional and parsed with the
                                    ' current culture.
                                    If InvoiceLine.ServiceDate <> "" Then
                                        '-- MM/dd/yyyy
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(InvoiceLine.ServiceDate))
                                        strSQLcmdInsert &= ",ServiceDate"
                                        strSQLcmdValues &= ",@ServiceDate"
                                    End If

                                    If InvoiceLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", InvoiceLine.SalesTaxCodeRef_ListID)
                                        strSQLcmdInsert &= ",SalesTaxCodeRef_ListID"
                                        strSQLcmdValues &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If InvoiceLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", InvoiceLine.SalesTaxCodeRef_FullName)
                                        strSQLcmdInsert &= ",SalesTaxCodeRef_FullName"
                                        strSQLcmdValues &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' IsTaxable on an item line follows the same True/False rule.
                                    ' A bad value stops this group and every later group of the
                                    ' invoice.
                                    If InvoiceLine.IsTaxable <> "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(InvoiceLine.IsTaxable))
                                        strSQLcmdInsert &= ",IsTaxable"
                                        strSQLcmdValues &= ",@IsTaxable"
                                    End If

                                    If InvoiceLine.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", InvoiceLine.Other1)
                                        strSQLcmdInsert &= ",Other1"
                                        strSQLcmdValues &= ",@Other1"
                                    End If

                                    If InvoiceLine.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", InvoiceLine.Other2)
                                        strSQLcmdInsert &= ",Other2"
                                        strSQLcmdValues &= ",@Other2"
                                    End If

                                    If InvoiceLine.LinkToTxn_TxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnID", InvoiceLine.LinkToTxn_TxnID)
                                        strSQLcmdInsert &= ",LinkToTxn_TxnID"
                                        strSQLcmdValues &= ",@LinkToTxn_TxnID"
                                    End If

                                    If InvoiceLine.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnLineID", InvoiceLine.LinkToTxn_TxnLineID)
                                        strSQLcmdInsert &= ",LinkToTxn_TxnLineID"
                                        strSQLcmdValues &= ",@LinkToTxn_TxnLineID"
                                    End If

                                    ' Group item lines also always name all fifteen custom fields,
                                    ' with DBNull for empty ones.
                                    If InvoiceLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", InvoiceLine.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField1"
                                    strSQLcmdValues &= ",@CustomField1"

                                    If InvoiceLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", InvoiceLine.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField2"
                                    strSQLcmdValues &= ",@CustomField2"

                                    If InvoiceLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", InvoiceLine.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField3"
                                    strSQLcmdValues &= ",@CustomField3"

                                    If InvoiceLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", InvoiceLine.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField4"
                                    strSQLcmdValues &= ",@CustomField4"

                                    If InvoiceLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", InvoiceLine.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField5"
                                    strSQLcmdValues &= ",@CustomField5"

                                    If InvoiceLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", InvoiceLine.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField6"
                                    strSQLcmdValues &= ",@CustomField6"

                                    If InvoiceLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", InvoiceLine.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField7"
                                    strSQLcmdValues &= ",@CustomField7"

                                    If InvoiceLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", InvoiceLine.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField8"
                                    strSQLcmdValues &= ",@CustomField8"

                                    If InvoiceLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", InvoiceLine.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField9"
                                    strSQLcmdValues &= ",@CustomField9"

                                    If InvoiceLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", InvoiceLine.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField10"
                                    strSQLcmdValues &= ",@CustomField10"

                                    If InvoiceLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", InvoiceLine.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField11"
                                    strSQLcmdValues &= ",@CustomField11"

                                    If InvoiceLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", InvoiceLine.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField12"
                                    strSQLcmdValues &= ",@CustomField12"

                                    If InvoiceLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", InvoiceLine.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField13"
                                    strSQLcmdValues &= ",@CustomField13"

                                    If InvoiceLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", InvoiceLine.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField14"
                                    strSQLcmdValues &= ",@CustomField14"

                                    If InvoiceLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", InvoiceLine.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                    End If
                                    strSQLcmdInsert &= ",CustomField15"
                                    strSQLcmdValues &= ",@CustomField15"

                                    ' PARENT_IDKEY is written for the item line only when present.
                                    If InvoiceLine.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", InvoiceLine.PARENT_IDKEY)
                                        strSQLcmdInsert &= ",PARENT_IDKEY"
                                        strSQLcmdValues &= ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is written only when present on the item
                                    ' line. The group's own TxnLineID is used separately, by the
                                    ' delete before this loop.
                                    If InvoiceLine.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", InvoiceLine.GroupPARENT_IDKEY)
                                        strSQLcmdInsert &= ",GroupPARENT_IDKEY"
                                        strSQLcmdValues &= ",@GroupPARENT_IDKEY"
                                    End If

                                    '-- Set all the fields that are part of every table
                                    If InvoiceLine.SeqNum <> -1 Then
                                        ' An unset SeqNum of -1 omits the column. Otherwise the
                                        ' value is sent as text.
                                        .Parameters.AddWithValue("@SeqNum", InvoiceLine.SeqNum.ToString)
                                        strSQLcmdInsert &= ",SeqNum"
                                        strSQLcmdValues &= ",@SeqNum"
                                    End If

                                    ' The item line statement takes the same shape as a top-level
                                    ' line's, so both kinds share one table and one column set.
                                    strSQLcmdInsert &= " ) VALUES ( " & strSQLcmdValues & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQLcmdInsert
                                End With
                                ' If this insert fails, the group row above is already written,
                                ' and the remaining lines and groups of this invoice are skipped.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()

                                '-- End of the group cycle
                            Next
                        Next

                        ' This is reached only after every group and group line of this invoice
                        ' was written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The error is logged with the parent invoice TxnID. Groups and lines
                        ' written before the failure remain in their tables.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & oInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' This catch covers all of the invoice's group work. A failure in one
                        ' group's item line is therefore logged under the invoice TxnID, not under
                        ' the group's TxnLineID.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub

#End Region

End Class
