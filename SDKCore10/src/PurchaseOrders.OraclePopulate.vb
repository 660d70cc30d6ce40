Imports Oracle.ManagedDataAccess.Client

Partial Public Class PurchaseOrders

#Region "POPULATE DATABASE"
    ''' <summary>
    ''' Writes each purchase order to the purchaseorder table. An order is updated when a row with
    ''' its TxnID exists, otherwise it is inserted. When sub-tables are enabled, the method then
    ''' replaces each order's linked transactions, lines and line groups. One order's failure is
    ''' logged and does not stop the others.
    ''' </summary>
    Private Sub OraclePopulate(_purchaseOrderList As List(Of PurchaseOrder))

        ' These builders are shared by every statement in the method. Each one is reset before
        ' use, so a statement never inherits text from the one before.
        Dim ssql As String = ""
        ' insertSQL is both the text handed to each command and the text written to the error log.
        ' Whatever it holds when an exception is raised is what the log shows, even if that text
        ' was built for an earlier statement.
        Dim insertSQL As String = ""
        ' fieldSQL collects an INSERT's column names in the same order as their parameters are
        ' added, for example TxnID,TimeCreated,TimeModified for an order that has only those three
        ' fields filled.
        Dim fieldSQL As String = ""
        ' valueSQL follows fieldSQL with one colon-prefixed placeholder per column, for example
        ' :TxnID,:TimeCreated,:TimeModified. The two lists therefore always hold the same number
        ' of entries, and those entries match the parameters one for one.
        Dim valueSQL As String = ""
        ' myCount is declared outside the loop and only reassigned when the existence check runs,
        ' so its value carries from one order to the next. Its starting value of 0 sends the first
        ' order to INSERT when no check is made.
        Dim myCount As Object = 0
        ' These totals are gathered in the first loop and passed as the second figure to
        ' ChildRecordEvent.
        Dim totalLinkedTxnRecord As Long = 0
        ' This total sums the line counts of orders that reached the end of the first loop. For
        ' example, orders with 2 and 3 lines give 5, the second figure reported throughout the
        ' order-line pass.
        Dim totalPurchaseOrderLineRetRecord As Long = 0
        ' This is the same kind of total for line groups. It is only read as the second figure of
        ' ChildRecordEvent in the group pass.
        Dim totalPurchaseOrderLineGroupRetRecord As Long = 0

        ' The first loop writes only each order's own row. Its children are handled in the later
        ' passes, which walk the same list in the same order.
        For Each dRec In _purchaseOrderList
            ' Each order has its own Try. A failure is therefore contained to that one order's
            ' header work, and the For Each moves on to the next element.
            Try
                ' Cancellation is checked once per order, before any database work for it. Rows
                ' already written stay in place, and Exit Sub also skips every child-table pass.
                If gCancel Then
                    ' CancelEvent is raised before leaving, so listeners learn of the stop. No
                    ' RecordEvent is raised for this order, because nothing was sent for it.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try. There is no Finally, so no further
                    ' event, counter or log entry follows the cancel.
                    Exit Sub
                End If

                ' insertSQL is cleared before the existence check. If that query throws, the error
                ' log then shows empty SQL rather than the statement from the previous order.
                insertSQL = ""
                ' The status text is raised once per order, before the existence check. For a list
                ' of 50 orders the same message is raised 50 times.
                RaiseEvent StatusEvent("Sending to database: PurchaseOrder")

                ' The existence check runs only when one of these three settings holds. When it is
                ' skipped, myCount keeps the value from the last check that did run, and it starts
                ' at 0. If none of the settings is true on any pass, every order takes the INSERT
                ' branch.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' COUNT(*) returns exactly one row whether or not anything matches.
                    ' ExecuteScalar therefore always yields a number: 0 for an unseen TxnID, and 1
                    ' or more when rows exist.
                    ssql = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = :TxnID"
                    ' commandOracle is reassigned for every statement in this method, so it only
                    ' ever refers to the command most recently built.
                    commandOracle = New OracleCommand(ssql, oConnOracle)
                    ' TxnID is passed as a bind variable, never spliced into the text. This is the
                    ' command's only parameter, so positional binding cannot misalign it.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", dRec.TxnID))
                    ' ExecuteScalar returns the first column of the first row, here the match
                    ' count, and stores it in the Object myCount. The comparison below reads that
                    ' value.
                    myCount = commandOracle.ExecuteScalar
                End If
                ' myCount is an Object holding the COUNT(*) result, so this comparison is late
                ' bound and needs Option Strict Off. A count of zero means no stored row has this
                ' TxnID, and the order is inserted instead.
                If (myCount > 0) Then
                    ' The text begins with the SET keyword and no assignment. Each non-empty field
                    ' then appends one assignment in the fixed order of the blocks below, so the
                    ' clause grows only as far as the order's filled fields reach.
                    insertSQL = "UPDATE purchaseorder Set "

                    ' A new command is built for the UPDATE, so no parameter from the existence
                    ' check carries over into its positional list.
                    commandOracle = New OracleCommand
                    ' Binding is positional, so each Parameters.Add below must come in the same
                    ' order as its placeholder appears in insertSQL. Each If adds its parameter
                    ' and its SET fragment together, which keeps the two in step. Moving one
                    ' without the other shifts every later value into the wrong column.
                    With commandOracle
                        ' The command was just created, so its parameter list is already empty.
                        ' Clearing it still guarantees that the first Add takes the first
                        ' positional slot, which is what the SET text expects.
                        .Parameters.Clear()
                        ' Only non-empty fields go into SET, so an empty value from the source
                        ' leaves the stored column unchanged rather than clearing it. Dates are
                        ' parsed with Convert.ToDateTime under the current culture. A value that
                        ' does not parse throws, and the Catch below skips the whole order.
                        If dRec.TimeCreated <> "" Then
                            ' Convert.ToDateTime turns a string carrying a UTC offset into the
                            ' machine's local time. For example, 10:00 at +00:00 is stored as
                            ' 12:00 on a machine two hours ahead of UTC. A string with no offset
                            ' is taken as it stands.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dRec.TimeCreated)))
                            ' TimeCreated is the only SET fragment written without a leading
                            ' comma. When present, it opens the list cleanly. When empty, the next
                            ' fragment starts with a comma, and the Replace after the last block
                            ' removes it.
                            insertSQL += "TimeCreated=:TimeCreated"
                        End If

                        ' In Visual Basic a Nothing string compares equal to "" under <>. A field
                        ' left as Nothing is therefore skipped exactly like an empty one, here and
                        ' in every other field test in this method.
                        If dRec.TimeModified <> "" Then
                            ' TimeModified is parsed the same way as TimeCreated, so a string
                            ' carrying a UTC offset is shifted to the machine's local time before
                            ' it is bound.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dRec.TimeModified)))
                            insertSQL += ",TimeModified=:TimeModified"
                        End If

                        If dRec.EditSequence <> "" Then
                            ' EditSequence is bound as the string received, with no numeric
                            ' conversion. The column type then decides whether Oracle stores it as
                            ' text or converts it.
                            .Parameters.Add(New OracleParameter("EditSequence", dRec.EditSequence))
                            insertSQL += ",EditSequence=:EditSequence"
                        End If

                        If dRec.TxnNumber <> "" Then
                            ' TxnNumber is bound as text, like EditSequence. Only the fields
                            ' wrapped in Convert.ToDateTime, Convert.ToDecimal or
                            ' Convert.ToBoolean are turned into typed values before binding.
                            .Parameters.Add(New OracleParameter("TxnNumber", dRec.TxnNumber))
                            insertSQL += ",TxnNumber=:TxnNumber"
                        End If

                        ' Reference fields come in ListID and FullName pairs, and each half is
                        ' tested on its own. An order with a FullName but an empty ListID updates
                        ' only the name column and leaves the stored ListID as it was.
                        If dRec.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", dRec.VendorRef_ListID))
                            insertSQL += ",VendorRef_ListID=:VendorRef_ListID"
                        End If

                        If dRec.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", dRec.VendorRef_FullName))
                            insertSQL += ",VendorRef_FullName=:VendorRef_FullName"
                        End If

                        If dRec.ClassRef_ListID <> "" Then
                            ' The class pair follows the same rule as the vendor pair: either half
                            ' can be written without the other.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", dRec.ClassRef_ListID))
                            insertSQL += ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If dRec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", dRec.ClassRef_FullName))
                            insertSQL += ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If dRec.InvSiteRef_ListID <> "" Then
                            ' The inventory-site pair and the site-location pair below are four
                            ' independent fields. Any mix of them can appear in the SET clause.
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", dRec.InvSiteRef_ListID))
                            insertSQL += ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If

                        If dRec.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", dRec.InvSiteRef_FullName))
                            insertSQL += ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If

                        If dRec.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", dRec.InvSiteLocRef_ListID))
                            insertSQL += ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If

                        If dRec.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", dRec.InvSiteLocRef_FullName))
                            insertSQL += ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If

                        If dRec.ShipToEntityRef_ListID <> "" Then
                            ' The ship-to entity pair is handled like the other references. An
                            ' empty half keeps its stored column untouched on update.
                            .Parameters.Add(New OracleParameter("ShipToEntityRef_ListID", dRec.ShipToEntityRef_ListID))
                            insertSQL += ",ShipToEntityRef_ListID=:ShipToEntityRef_ListID"
                        End If

                        If dRec.ShipToEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipToEntityRef_FullName", dRec.ShipToEntityRef_FullName))
                            insertSQL += ",ShipToEntityRef_FullName=:ShipToEntityRef_FullName"
                        End If

                        If dRec.TemplateRef_ListID <> "" Then
                            ' The template pair is optional in the same way. Both halves empty
                            ' means no template assignment appears in the statement.
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", dRec.TemplateRef_ListID))
                            insertSQL += ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If

                        If dRec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", dRec.TemplateRef_FullName))
                            insertSQL += ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If

                        If dRec.TxnDate <> "" Then
                            ' TxnDate goes through the same culture-dependent parse as the
                            ' timestamps. A date-only string yields midnight of that day, with no
                            ' time part.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dRec.TxnDate)))
                            insertSQL += ",TxnDate=:TxnDate"
                        End If

                        If dRec.RefNumber <> "" Then
                            ' RefNumber is bound as text. An empty RefNumber adds nothing, so the
                            ' stored reference stays as it is.
                            .Parameters.Add(New OracleParameter("RefNumber", dRec.RefNumber))
                            insertSQL += ",RefNumber=:RefNumber"
                        End If

                        If dRec.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", dRec.VendorAddress_Addr1))
                            insertSQL += ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If

                        If dRec.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", dRec.VendorAddress_Addr2))
                            insertSQL += ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If

                        If dRec.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", dRec.VendorAddress_Addr3))
                            insertSQL += ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If

                        If dRec.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", dRec.VendorAddress_Addr4))
                            insertSQL += ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If

                        If dRec.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", dRec.VendorAddress_Addr5))
                            insertSQL += ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If

                        If dRec.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", dRec.VendorAddress_City))
                            insertSQL += ",VendorAddress_City=:VendorAddress_City"
                        End If

                        If dRec.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", dRec.VendorAddress_State))
                            insertSQL += ",VendorAddress_State=:VendorAddress_State"
                        End If

                        If dRec.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", dRec.VendorAddress_PostalCode))
                            insertSQL += ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If

                        If dRec.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", dRec.VendorAddress_Country))
                            insertSQL += ",VendorAddress_Country=:VendorAddress_Country"
                        End If

                        If dRec.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", dRec.VendorAddress_Note))
                            insertSQL += ",VendorAddress_Note=:VendorAddress_Note"
                        End If

                        If dRec.ShipAddress_Addr1 <> "" Then
                            ' The ship address is tested field by field, separately from the
                            ' vendor address. Filling one address says nothing about whether the
                            ' other appears in the statement.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", dRec.ShipAddress_Addr1))
                            insertSQL += ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If

                        If dRec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", dRec.ShipAddress_Addr2))
                            insertSQL += ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If

                        If dRec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", dRec.ShipAddress_Addr3))
                            insertSQL += ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If

                        If dRec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", dRec.ShipAddress_Addr4))
                            insertSQL += ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If

                        If dRec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", dRec.ShipAddress_Addr5))
                            insertSQL += ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If

                        If dRec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", dRec.ShipAddress_City))
                            insertSQL += ",ShipAddress_City=:ShipAddress_City"
                        End If

                        If dRec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", dRec.ShipAddress_State))
                            insertSQL += ",ShipAddress_State=:ShipAddress_State"
                        End If

                        If dRec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", dRec.ShipAddress_PostalCode))
                            insertSQL += ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If

                        If dRec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", dRec.ShipAddress_Country))
                            insertSQL += ",ShipAddress_Country=:ShipAddress_Country"
                        End If

                        If dRec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", dRec.ShipAddress_Note))
                            insertSQL += ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        If dRec.TermsRef_ListID <> "" Then
                            ' The terms pair follows the same independent-halves rule as the other
                            ' references.
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", dRec.TermsRef_ListID))
                            insertSQL += ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If dRec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", dRec.TermsRef_FullName))
                            insertSQL += ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        If dRec.DueDate <> "" Then
                            ' DueDate is parsed like TxnDate. If DueDate fails to parse, the whole
                            ' order is skipped, including fields such as ExpectedDate that would
                            ' have been valid.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(dRec.DueDate)))
                            insertSQL += ",DueDate=:DueDate"
                        End If

                        If dRec.ExpectedDate <> "" Then
                            ' ExpectedDate is parsed separately from DueDate. Either can be absent
                            ' while the other is written.
                            .Parameters.Add(New OracleParameter("ExpectedDate", Convert.ToDateTime(dRec.ExpectedDate)))
                            insertSQL += ",ExpectedDate=:ExpectedDate"
                        End If

                        If dRec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", dRec.ShipMethodRef_ListID))
                            insertSQL += ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If

                        If dRec.ShipMethodRef_FullName <> "" Then
                            ' The ship-method pair is optional in the same way as the other
                            ' references.
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", dRec.ShipMethodRef_FullName))
                            insertSQL += ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If

                        If dRec.FOB <> "" Then
                            ' FOB is bound as the text received.
                            .Parameters.Add(New OracleParameter("FOB", dRec.FOB))
                            insertSQL += ",FOB=:FOB"
                        End If

                        If dRec.TotalAmount <> "" Then
                            ' Amounts go through Convert.ToDecimal under the current culture.
                            ' Where the decimal separator is a comma and the period is the group
                            ' separator, "12.50" parses as 1250, not 12.5. A non-numeric string
                            ' throws and skips the order.
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(dRec.TotalAmount)))
                            insertSQL += ",TotalAmount=:TotalAmount"
                        End If

                        If dRec.CurrencyRef_ListID <> "" Then
                            ' The currency pair is independent of the amounts. An order can carry
                            ' amounts with no currency reference, or the reverse.
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dRec.CurrencyRef_ListID))
                            insertSQL += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If dRec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dRec.CurrencyRef_FullName))
                            insertSQL += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If dRec.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed under the current culture, like TotalAmount.
                            ' In a culture that uses a period for decimals and a comma for
                            ' grouping, "1,25" reads as 125 rather than 1.25.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dRec.ExchangeRate)))
                            insertSQL += ",ExchangeRate=:ExchangeRate"
                        End If

                        If dRec.TotalAmountInHomeCurrency <> "" Then
                            ' The three money fields are converted independently. The code does
                            ' not check that TotalAmountInHomeCurrency equals TotalAmount times
                            ' ExchangeRate.
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dRec.TotalAmountInHomeCurrency)))
                            insertSQL += ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If

                        If dRec.Memo <> "" Then
                            ' Memo is bound as text. This method checks only for empty, not for
                            ' length; the column definition governs anything longer.
                            .Parameters.Add(New OracleParameter("Memo", dRec.Memo))
                            insertSQL += ",Memo=:Memo"
                        End If

                        If dRec.VendorMsg <> "" Then
                            .Parameters.Add(New OracleParameter("VendorMsg", dRec.VendorMsg))
                            insertSQL += ",VendorMsg=:VendorMsg"
                        End If

                        If dRec.IsToBePrinted <> "" Then
                            ' The Is* flags are bound as the strings received, for example "true",
                            ' with no conversion. The column type decides how Oracle stores them.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", dRec.IsToBePrinted))
                            insertSQL += ",IsToBePrinted=:IsToBePrinted"
                        End If

                        If dRec.IsToBeEmailed <> "" Then
                            ' IsToBeEmailed is bound as a string, like IsToBePrinted. The two
                            ' flags are written independently of each other.
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", dRec.IsToBeEmailed))
                            insertSQL += ",IsToBeEmailed=:IsToBeEmailed"
                        End If

                        If dRec.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is also passed through as received text.
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", dRec.IsTaxIncluded))
                            insertSQL += ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        If dRec.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales-tax-code pair on the order header follows the same
                            ' independent-halves rule.
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", dRec.SalesTaxCodeRef_ListID))
                            insertSQL += ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If

                        If dRec.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", dRec.SalesTaxCodeRef_FullName))
                            insertSQL += ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If

                        If dRec.Other1 <> "" Then
                            ' Other1 and Other2 are free text bound as received. Each appears in
                            ' the SET clause only when non-empty.
                            .Parameters.Add(New OracleParameter("Other1", dRec.Other1))
                            insertSQL += ",Other1=:Other1"
                        End If

                        If dRec.Other2 <> "" Then
                            .Parameters.Add(New OracleParameter("Other2", dRec.Other2))
                            insertSQL += ",Other2=:Other2"
                        End If

                        If dRec.IsManuallyClosed <> "" Then
                            ' IsManuallyClosed and IsFullyReceived are bound as strings, like the
                            ' other Is* flags on the header.
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", dRec.IsManuallyClosed))
                            insertSQL += ",IsManuallyClosed=:IsManuallyClosed"
                        End If

                        If dRec.IsFullyReceived <> "" Then
                            .Parameters.Add(New OracleParameter("IsFullyReceived", dRec.IsFullyReceived))
                            insertSQL += ",IsFullyReceived=:IsFullyReceived"
                        End If

                        If dRec.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a string and is not converted to a Guid, so
                            ' its stored form depends on the column type.
                            .Parameters.Add(New OracleParameter("ExternalGUID", dRec.ExternalGUID))
                            insertSQL += ",ExternalGUID=:ExternalGUID"
                        End If

                        If dRec.CustomField1 <> "" Then
                            ' Each custom field adds a fragment only when non-empty. An update can
                            ' therefore carry anywhere from zero to fifteen custom-field
                            ' assignments, each with its own placeholder and parameter.
                            .Parameters.Add(New OracleParameter("CustomField1", dRec.CustomField1))
                            insertSQL += ",CustomField1=:CustomField1"
                        End If

                        If dRec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", dRec.CustomField2))
                            insertSQL += ",CustomField2=:CustomField2"
                        End If

                        If dRec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", dRec.CustomField3))
                            insertSQL += ",CustomField3=:CustomField3"
                        End If

                        If dRec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", dRec.CustomField4))
                            insertSQL += ",CustomField4=:CustomField4"
                        End If

                        If dRec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", dRec.CustomField5))
                            insertSQL += ",CustomField5=:CustomField5"
                        End If

                        If dRec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", dRec.CustomField6))
                            insertSQL += ",CustomField6=:CustomField6"
                        End If

                        If dRec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", dRec.CustomField7))
                            insertSQL += ",CustomField7=:CustomField7"
                        End If

                        If dRec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", dRec.CustomField8))
                            insertSQL += ",CustomField8=:CustomField8"
                        End If

                        If dRec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", dRec.CustomField9))
                            insertSQL += ",CustomField9=:CustomField9"
                        End If

                        If dRec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", dRec.CustomField10))
                            insertSQL += ",CustomField10=:CustomField10"
                        End If

                        If dRec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", dRec.CustomField11))
                            insertSQL += ",CustomField11=:CustomField11"
                        End If

                        If dRec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", dRec.CustomField12))
                            insertSQL += ",CustomField12=:CustomField12"
                        End If

                        If dRec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", dRec.CustomField13))
                            insertSQL += ",CustomField13=:CustomField13"
                        End If

                        If dRec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", dRec.CustomField14))
                            insertSQL += ",CustomField14=:CustomField14"
                        End If

                        If dRec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", dRec.CustomField15))
                            insertSQL += ",CustomField15=:CustomField15"
                        End If

                        ' As with the other optional fields, an empty UserData leaves the stored
                        ' value unchanged on update.
                        If dRec.UserData <> "" Then
                            ' UserData is the last optional column, so its parameter is the last
                            ' one before TxnID. Any new column added after it would need to keep
                            ' that same relation to the WHERE parameter.
                            .Parameters.Add(New OracleParameter("UserData", dRec.UserData))
                            insertSQL += ",UserData=:UserData"
                        End If
                        ' Worked case: with TimeCreated empty and TimeModified filled, the text
                        ' reads "UPDATE purchaseorder Set ,TimeModified=:TimeModified", and this
                        ' Replace turns it into "UPDATE purchaseorder Set
                        ' TimeModified=:TimeModified". With TimeCreated filled, the pattern is
                        ' absent and the text is unchanged.
                        insertSQL = insertSQL.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")
                        If dRec.TxnID <> "" Then
                            ' ODP.NET binds parameters by position unless BindByName is set, and
                            ' this command leaves it at its default of false. TxnID must therefore
                            ' be the last parameter added, so that it lines up with the WHERE
                            ' placeholder at the end of the text. Any column added later has to go
                            ' before this block, in both the parameter list and the SET text.
                            .Parameters.Add(New OracleParameter("TxnID", dRec.TxnID))
                            ' The WHERE clause matches on TxnID alone. If the count query found 2
                            ' rows, both receive the same values, and gRowsUpdated still rises by
                            ' 1.
                            insertSQL += " WHERE TxnID=:TxnID"
                        End If
                        ' oConnOracle is assigned to every command in this method, and the method
                        ' never opens or closes it. Execution therefore relies on the connection
                        ' already being open when OraclePopulate is called.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' CommandText is set only after every fragment has been appended, so the
                        ' command carries the finished statement, including the WHERE clause when
                        ' TxnID is present.
                        .CommandText = insertSQL
                    End With
                    ' If ExecuteNonQuery throws, Dispose and the counter increment are both
                    ' skipped. gRowsUpdated therefore counts only orders whose UPDATE ran without
                    ' error. It counts orders, not rows affected.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns, whether or
                    ' not a row matched.
                    gRowsUpdated += 1
                Else
                    fieldSQL = ""
                    valueSQL = ""
                    ' The opening parenthesis of the column list is already in place. fieldSQL,
                    ' the VALUES keyword and valueSQL are appended in one step after the last
                    ' field block.
                    insertSQL = "INSERT INTO purchaseorder ( "

                    commandOracle = New OracleCommand
                    ' As in the UPDATE branch, binding is by position. Each block adds its
                    ' parameter, its column name and its placeholder together, so fieldSQL,
                    ' valueSQL and the parameter list always keep the same order.
                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, so it opens
                        ' both the column list and the value list.
                        If dRec.TxnID <> "" Then
                            ' TxnID is added first, so it takes the first positional slot and
                            ' lines up with :TxnID at the head of valueSQL.
                            .Parameters.Add(New OracleParameter("TxnID", dRec.TxnID))
                            fieldSQL += "TxnID"
                            valueSQL += ":TxnID"
                        End If

                        If dRec.TimeCreated <> "" Then
                            ' The conversion runs inside Parameters.Add, before the statement
                            ' executes. A TimeCreated that does not parse throws while the INSERT
                            ' is still being built, so nothing is written for that order.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dRec.TimeCreated)))
                            fieldSQL += ",TimeCreated"
                            valueSQL += ",:TimeCreated"
                        End If

                        If dRec.TimeModified <> "" Then
                            ' TimeModified is handled as on update: the same culture rules and the
                            ' same local-time shift for strings with an offset.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dRec.TimeModified)))
                            fieldSQL += ",TimeModified"
                            valueSQL += ",:TimeModified"
                        End If

                        If dRec.EditSequence <> "" Then
                            ' EditSequence and TxnNumber are inserted as text, exactly as they are
                            ' bound in the update branch.
                            .Parameters.Add(New OracleParameter("EditSequence", dRec.EditSequence))
                            fieldSQL += ",EditSequence"
                            valueSQL += ",:EditSequence"
                        End If

                        If dRec.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", dRec.TxnNumber))
                            fieldSQL += ",TxnNumber"
                            valueSQL += ",:TxnNumber"
                        End If

                        If dRec.VendorRef_ListID <> "" Then
                            ' On insert, an empty ListID or FullName leaves its column out of the
                            ' list altogether. The new row gets that column's default, or NULL
                            ' where none is defined.
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", dRec.VendorRef_ListID))
                            fieldSQL += ",VendorRef_ListID"
                            valueSQL += ",:VendorRef_ListID"
                        End If

                        If dRec.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", dRec.VendorRef_FullName))
                            fieldSQL += ",VendorRef_FullName"
                            valueSQL += ",:VendorRef_FullName"
                        End If

                        If dRec.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", dRec.ClassRef_ListID))
                            fieldSQL += ",ClassRef_ListID"
                            valueSQL += ",:ClassRef_ListID"
                        End If

                        If dRec.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", dRec.ClassRef_FullName))
                            fieldSQL += ",ClassRef_FullName"
                            valueSQL += ",:ClassRef_FullName"
                        End If

                        If dRec.InvSiteRef_ListID <> "" Then
                            ' The inventory-site and site-location halves are listed
                            ' independently. Any subset of the four can appear in one insert.
                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", dRec.InvSiteRef_ListID))
                            fieldSQL += ",InvSiteRef_ListID"
                            valueSQL += ",:InvSiteRef_ListID"
                        End If

                        If dRec.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", dRec.InvSiteRef_FullName))
                            fieldSQL += ",InvSiteRef_FullName"
                            valueSQL += ",:InvSiteRef_FullName"
                        End If

                        If dRec.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", dRec.InvSiteLocRef_ListID))
                            fieldSQL += ",InvSiteLocRef_ListID"
                            valueSQL += ",:InvSiteLocRef_ListID"
                        End If

                        If dRec.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", dRec.InvSiteLocRef_FullName))
                            fieldSQL += ",InvSiteLocRef_FullName"
                            valueSQL += ",:InvSiteLocRef_FullName"
                        End If

                        If dRec.ShipToEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipToEntityRef_ListID", dRec.ShipToEntityRef_ListID))
                            fieldSQL += ",ShipToEntityRef_ListID"
                            valueSQL += ",:ShipToEntityRef_ListID"
                        End If

                        If dRec.ShipToEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipToEntityRef_FullName", dRec.ShipToEntityRef_FullName))
                            fieldSQL += ",ShipToEntityRef_FullName"
                            valueSQL += ",:ShipToEntityRef_FullName"
                        End If

                        If dRec.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", dRec.TemplateRef_ListID))
                            fieldSQL += ",TemplateRef_ListID"
                            valueSQL += ",:TemplateRef_ListID"
                        End If

                        If dRec.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", dRec.TemplateRef_FullName))
                            fieldSQL += ",TemplateRef_FullName"
                            valueSQL += ",:TemplateRef_FullName"
                        End If

                        If dRec.TxnDate <> "" Then
                            ' TxnDate is converted the same way as in the update branch, so both
                            ' branches store a given input string as the same value.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dRec.TxnDate)))
                            fieldSQL += ",TxnDate"
                            valueSQL += ",:TxnDate"
                        End If

                        If dRec.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", dRec.RefNumber))
                            fieldSQL += ",RefNumber"
                            valueSQL += ",:RefNumber"
                        End If

                        If dRec.VendorAddress_Addr1 <> "" Then
                            ' Empty address lines are left out one by one. A vendor address with
                            ' only Addr1 and Addr2 filled adds just those two columns, and Addr3
                            ' to Addr5 are absent from the statement.
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", dRec.VendorAddress_Addr1))
                            fieldSQL += ",VendorAddress_Addr1"
                            valueSQL += ",:VendorAddress_Addr1"
                        End If

                        If dRec.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", dRec.VendorAddress_Addr2))
                            fieldSQL += ",VendorAddress_Addr2"
                            valueSQL += ",:VendorAddress_Addr2"
                        End If

                        If dRec.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", dRec.VendorAddress_Addr3))
                            fieldSQL += ",VendorAddress_Addr3"
                            valueSQL += ",:VendorAddress_Addr3"
                        End If

                        If dRec.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", dRec.VendorAddress_Addr4))
                            fieldSQL += ",VendorAddress_Addr4"
                            valueSQL += ",:VendorAddress_Addr4"
                        End If

                        If dRec.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", dRec.VendorAddress_Addr5))
                            fieldSQL += ",VendorAddress_Addr5"
                            valueSQL += ",:VendorAddress_Addr5"
                        End If

                        If dRec.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", dRec.VendorAddress_City))
                            fieldSQL += ",VendorAddress_City"
                            valueSQL += ",:VendorAddress_City"
                        End If

                        If dRec.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", dRec.VendorAddress_State))
                            fieldSQL += ",VendorAddress_State"
                            valueSQL += ",:VendorAddress_State"
                        End If

                        If dRec.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", dRec.VendorAddress_PostalCode))
                            fieldSQL += ",VendorAddress_PostalCode"
                            valueSQL += ",:VendorAddress_PostalCode"
                        End If

                        If dRec.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", dRec.VendorAddress_Country))
                            fieldSQL += ",VendorAddress_Country"
                            valueSQL += ",:VendorAddress_Country"
                        End If

                        If dRec.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", dRec.VendorAddress_Note))
                            fieldSQL += ",VendorAddress_Note"
                            valueSQL += ",:VendorAddress_Note"
                        End If

                        If dRec.ShipAddress_Addr1 <> "" Then
                            ' The ship address is tested field by field, separately from the
                            ' vendor address, just as on update.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", dRec.ShipAddress_Addr1))
                            fieldSQL += ",ShipAddress_Addr1"
                            valueSQL += ",:ShipAddress_Addr1"
                        End If

                        If dRec.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", dRec.ShipAddress_Addr2))
                            fieldSQL += ",ShipAddress_Addr2"
                            valueSQL += ",:ShipAddress_Addr2"
                        End If

                        If dRec.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", dRec.ShipAddress_Addr3))
                            fieldSQL += ",ShipAddress_Addr3"
                            valueSQL += ",:ShipAddress_Addr3"
                        End If

                        If dRec.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", dRec.ShipAddress_Addr4))
                            fieldSQL += ",ShipAddress_Addr4"
                            valueSQL += ",:ShipAddress_Addr4"
                        End If

                        If dRec.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", dRec.ShipAddress_Addr5))
                            fieldSQL += ",ShipAddress_Addr5"
                            valueSQL += ",:ShipAddress_Addr5"
                        End If

                        If dRec.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", dRec.ShipAddress_City))
                            fieldSQL += ",ShipAddress_City"
                            valueSQL += ",:ShipAddress_City"
                        End If

                        If dRec.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", dRec.ShipAddress_State))
                            fieldSQL += ",ShipAddress_State"
                            valueSQL += ",:ShipAddress_State"
                        End If

                        If dRec.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", dRec.ShipAddress_PostalCode))
                            fieldSQL += ",ShipAddress_PostalCode"
                            valueSQL += ",:ShipAddress_PostalCode"
                        End If

                        If dRec.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", dRec.ShipAddress_Country))
                            fieldSQL += ",ShipAddress_Country"
                            valueSQL += ",:ShipAddress_Country"
                        End If

                        If dRec.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", dRec.ShipAddress_Note))
                            fieldSQL += ",ShipAddress_Note"
                            valueSQL += ",:ShipAddress_Note"
                        End If

                        If dRec.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", dRec.TermsRef_ListID))
                            fieldSQL += ",TermsRef_ListID"
                            valueSQL += ",:TermsRef_ListID"
                        End If

                        If dRec.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", dRec.TermsRef_FullName))
                            fieldSQL += ",TermsRef_FullName"
                            valueSQL += ",:TermsRef_FullName"
                        End If

                        If dRec.DueDate <> "" Then
                            ' DueDate and ExpectedDate are each converted only when present. A bad
                            ' value in either ends the insert for the whole order before it runs.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(dRec.DueDate)))
                            fieldSQL += ",DueDate"
                            valueSQL += ",:DueDate"
                        End If

                        If dRec.ExpectedDate <> "" Then
                            .Parameters.Add(New OracleParameter("ExpectedDate", Convert.ToDateTime(dRec.ExpectedDate)))
                            fieldSQL += ",ExpectedDate"
                            valueSQL += ",:ExpectedDate"
                        End If

                        If dRec.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", dRec.ShipMethodRef_ListID))
                            fieldSQL += ",ShipMethodRef_ListID"
                            valueSQL += ",:ShipMethodRef_ListID"
                        End If

                        If dRec.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", dRec.ShipMethodRef_FullName))
                            fieldSQL += ",ShipMethodRef_FullName"
                            valueSQL += ",:ShipMethodRef_FullName"
                        End If

                        If dRec.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", dRec.FOB))
                            fieldSQL += ",FOB"
                            valueSQL += ",:FOB"
                        End If

                        If dRec.TotalAmount <> "" Then
                            ' Only the empty string omits TotalAmount. A value of "0" parses to 0
                            ' and is written as zero, so a zero total and a missing total end up
                            ' different in the table.
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(dRec.TotalAmount)))
                            fieldSQL += ",TotalAmount"
                            valueSQL += ",:TotalAmount"
                        End If

                        If dRec.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dRec.CurrencyRef_ListID))
                            fieldSQL += ",CurrencyRef_ListID"
                            valueSQL += ",:CurrencyRef_ListID"
                        End If

                        If dRec.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dRec.CurrencyRef_FullName))
                            fieldSQL += ",CurrencyRef_FullName"
                            valueSQL += ",:CurrencyRef_FullName"
                        End If

                        If dRec.ExchangeRate <> "" Then
                            ' ExchangeRate and TotalAmountInHomeCurrency are parsed under the
                            ' current culture, like TotalAmount, and are stored without any check
                            ' against each other.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dRec.ExchangeRate)))
                            fieldSQL += ",ExchangeRate"
                            valueSQL += ",:ExchangeRate"
                        End If

                        If dRec.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dRec.TotalAmountInHomeCurrency)))
                            fieldSQL += ",TotalAmountInHomeCurrency"
                            valueSQL += ",:TotalAmountInHomeCurrency"
                        End If

                        If dRec.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", dRec.Memo))
                            fieldSQL += ",Memo"
                            valueSQL += ",:Memo"
                        End If

                        If dRec.VendorMsg <> "" Then
                            .Parameters.Add(New OracleParameter("VendorMsg", dRec.VendorMsg))
                            fieldSQL += ",VendorMsg"
                            valueSQL += ",:VendorMsg"
                        End If

                        If dRec.IsToBePrinted <> "" Then
                            ' The Is* flags are inserted as the strings received, matching the
                            ' update branch.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", dRec.IsToBePrinted))
                            fieldSQL += ",IsToBePrinted"
                            valueSQL += ",:IsToBePrinted"
                        End If

                        If dRec.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", dRec.IsToBeEmailed))
                            fieldSQL += ",IsToBeEmailed"
                            valueSQL += ",:IsToBeEmailed"
                        End If

                        If dRec.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", dRec.IsTaxIncluded))
                            fieldSQL += ",IsTaxIncluded"
                            valueSQL += ",:IsTaxIncluded"
                        End If

                        If dRec.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", dRec.SalesTaxCodeRef_ListID))
                            fieldSQL += ",SalesTaxCodeRef_ListID"
                            valueSQL += ",:SalesTaxCodeRef_ListID"
                        End If

                        If dRec.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", dRec.SalesTaxCodeRef_FullName))
                            fieldSQL += ",SalesTaxCodeRef_FullName"
                            valueSQL += ",:SalesTaxCodeRef_FullName"
                        End If

                        If dRec.Other1 <> "" Then
                            .Parameters.Add(New OracleParameter("Other1", dRec.Other1))
                            fieldSQL += ",Other1"
                            valueSQL += ",:Other1"
                        End If

                        If dRec.Other2 <> "" Then
                            .Parameters.Add(New OracleParameter("Other2", dRec.Other2))
                            fieldSQL += ",Other2"
                            valueSQL += ",:Other2"
                        End If

                        If dRec.IsManuallyClosed <> "" Then
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", dRec.IsManuallyClosed))
                            fieldSQL += ",IsManuallyClosed"
                            valueSQL += ",:IsManuallyClosed"
                        End If

                        If dRec.IsFullyReceived <> "" Then
                            .Parameters.Add(New OracleParameter("IsFullyReceived", dRec.IsFullyReceived))
                            fieldSQL += ",IsFullyReceived"
                            valueSQL += ",:IsFullyReceived"
                        End If

                        If dRec.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text, as on update.
                            .Parameters.Add(New OracleParameter("ExternalGUID", dRec.ExternalGUID))
                            fieldSQL += ",ExternalGUID"
                            valueSQL += ",:ExternalGUID"
                        End If

                        ' The UPDATE branch leaves out empty custom fields and so keeps what is
                        ' stored. The INSERT always lists CustomField1 to CustomField15 and binds
                        ' DBNull for an empty one, so a new row receives all fifteen columns, with
                        ' NULL where the source had nothing.
                        If dRec.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", dRec.CustomField1))
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                            ' NULL. The parameter still takes its slot, so the positions of all
                            ' later parameters stay fixed.
                            .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                        End If
                        ' The column name and placeholder are appended outside the If. They are
                        ' therefore present whether the value or DBNull was bound, which puts all
                        ' fifteen custom columns in every header insert.
                        fieldSQL += ",CustomField1"
                        valueSQL += ",:CustomField1"

                        If dRec.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", dRec.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField2"
                        valueSQL += ",:CustomField2"

                        If dRec.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", dRec.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField3"
                        valueSQL += ",:CustomField3"

                        If dRec.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", dRec.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField4"
                        valueSQL += ",:CustomField4"

                        If dRec.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", dRec.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField5"
                        valueSQL += ",:CustomField5"

                        If dRec.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", dRec.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField6"
                        valueSQL += ",:CustomField6"

                        If dRec.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", dRec.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField7"
                        valueSQL += ",:CustomField7"

                        If dRec.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", dRec.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField8"
                        valueSQL += ",:CustomField8"

                        If dRec.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", dRec.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField9"
                        valueSQL += ",:CustomField9"

                        If dRec.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", dRec.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField10"
                        valueSQL += ",:CustomField10"

                        If dRec.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", dRec.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField11"
                        valueSQL += ",:CustomField11"

                        If dRec.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", dRec.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField12"
                        valueSQL += ",:CustomField12"

                        If dRec.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", dRec.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField13"
                        valueSQL += ",:CustomField13"

                        If dRec.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", dRec.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField14"
                        valueSQL += ",:CustomField14"

                        If dRec.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", dRec.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                        End If
                        fieldSQL += ",CustomField15"
                        ' After this block the column list holds at least the fifteen custom-field
                        ' entries. An order with only a TxnID still produces sixteen columns and
                        ' sixteen parameters.
                        valueSQL += ",:CustomField15"

                        ' UserData is listed only when non-empty, so an order without it gets the
                        ' column default, or NULL if there is none, on insert.
                        If dRec.UserData <> "" Then
                            ' UserData is the final column. Its parameter is added last and so
                            ' matches the last placeholder in valueSQL.
                            .Parameters.Add(New OracleParameter("UserData", dRec.UserData))
                            fieldSQL += ",UserData"
                            valueSQL += ",:UserData"
                        End If
                        ' This yields, for example, INSERT INTO purchaseorder (
                        ' TxnID,TimeCreated,TimeModified ) VALUES (
                        ' :TxnID,:TimeCreated,:TimeModified ). Both lists are built in the same
                        ' order as the parameters were added.
                        insertSQL += fieldSQL & " ) VALUES ( " & valueSQL & " )"
                        ' The insert uses the same open connection as every other statement in the
                        ' method. Nothing here opens or closes it.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' The finished text is assigned only once both lists are complete, so
                        ' columns and placeholders are joined in one place.
                        .CommandText = insertSQL
                    End With
                    ' gRowsAdded counts only orders whose INSERT completed. A failed insert goes
                    ' straight to the Catch.
                    commandOracle.ExecuteNonQuery()
                    ' Dispose is reached only when the insert returns normally.
                    commandOracle.Dispose()
                    ' This method never resets gRowsAdded or gRowsUpdated, so both continue from
                    ' their values on entry. If they hold 3 and 0, two inserts here report
                    ' progress of 4 and then 5.
                    gRowsAdded += 1
                End If

                ' Progress counts inserted and updated orders together against gtotalRecord.
                ' Failed orders never advance it, so it can finish below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only once the order row has been written, because an exception
                ' above jumps past them. The child passes below still walk the whole list,
                ' including orders whose own row failed.
                totalLinkedTxnRecord += dRec.linkedTxnList.Count()
                ' Each total adds this order's list size. For example, orders with 2 and 3 lines
                ' give a line total of 5, and every ChildRecordEvent in the line pass reports that
                ' 5.
                totalPurchaseOrderLineRetRecord += dRec.purchaseOrderLineRetList.Count()
                ' An order whose header write failed adds nothing here. Its groups are still
                ' written in the group pass, but they do not count toward the reported total.
                totalPurchaseOrderLineGroupRetRecord += dRec.purchaseOrderLineGroupRetList.Count()

            Catch ex As Exception
                ' A failure anywhere in this order is logged and the loop moves on to the next
                ' order. That covers the count query, a date or number parse, or either statement.
                ' The log carries the last SQL text built, which has placeholders only and no
                ' values. Counters, the progress event and the child totals are skipped for that
                ' order.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dRec.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                ' Only ex.Message reaches NewError. The SQL text goes only to the log entry above.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next

        ' Child tables are written in three separate passes over the full list, one per table. All
        ' linked transactions are written first, then all order lines, then all line groups, and
        ' never per order across tables. With the setting off, only the purchaseorder rows are
        ' written.
        If gSupportSubTablesPopulate = True Then

            'LinkedTxn
            For Each dRec In _purchaseOrderList
                ' An order with an empty linked-transaction list is skipped entirely, so
                ' DeleteChildRecordFromDB is not called for it. Any linkedtxnret rows already
                ' stored under its TxnID stay in place.
                If dRec.linkedTxnList.Count > 0 Then
                    ' The Try sits inside the count test. An order with no linked rows never
                    ' enters it, so the cancel check is not reached for that order in this pass.
                    Try
                        ' Cancellation is checked again for each order in each pass. A cancel
                        ' during the linked pass stops before the line and group passes.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the line and group passes for every order,
                            ' including orders whose linked rows were already replaced.
                            Exit Sub
                        End If

                        ' Child rows are replaced, not merged: all stored rows for this TxnID are
                        ' deleted before the current list is inserted. Each statement runs on its
                        ' own with no transaction in this method. A failure part-way leaves the
                        ' delete and the rows inserted before it, and the Catch skips the rest of
                        ' this order's rows.
                        DeleteChildRecordFromDB("linkedtxnret", dRec.TxnID)
                        ' The table-name and status events are raised after the delete. If the
                        ' delete throws, neither event is raised for this order.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        Dim totalLinkedTxnRecordCount As Long = 0
                        For Each linkedTxnXMLRet In dRec.linkedTxnList
                            totalLinkedTxnRecordCount += 1
                            ' The count restarts at 1 for each order and is raised before the row
                            ' is written. A row that then fails has still been reported.
                            RaiseEvent ChildRecordEvent(totalLinkedTxnRecordCount, totalLinkedTxnRecord)

                            fieldSQL = ""
                            valueSQL = ""
                            ' Each child row gets its own command and its own column list. Rows of
                            ' the same table can therefore list different columns, depending on
                            ' which fields are empty.
                            insertSQL = "INSERT INTO linkedtxnret ( "

                            ' Each linked row gets a fresh command. No parameter from the previous
                            ' row can shift the positions in this row's statement.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' This row's own TxnID opens the column list, just as the order's
                                ' TxnID opens the header insert. It is read from the linked row,
                                ' not from dRec.
                                If linkedTxnXMLRet.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", linkedTxnXMLRet.TxnID))
                                    fieldSQL += "TxnID"
                                    valueSQL += ":TxnID"
                                End If

                                If linkedTxnXMLRet.TxnType <> "" Then
                                    ' TxnType is bound as text.
                                    .Parameters.Add(New OracleParameter("TxnType", linkedTxnXMLRet.TxnType))
                                    fieldSQL += ",TxnType"
                                    valueSQL += ",:TxnType"
                                End If

                                If linkedTxnXMLRet.TxnDate <> "" Then
                                    ' The linked transaction's date is parsed like the header
                                    ' dates. A bad value throws and ends this order's linked rows
                                    ' at this point.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(linkedTxnXMLRet.TxnDate)))
                                    fieldSQL += ",TxnDate"
                                    valueSQL += ",:TxnDate"
                                End If

                                If linkedTxnXMLRet.RefNumber <> "" Then
                                    ' RefNumber and LinkType are bound as the text received. Each
                                    ' is left out when empty.
                                    .Parameters.Add(New OracleParameter("RefNumber", linkedTxnXMLRet.RefNumber))
                                    fieldSQL += ",RefNumber"
                                    valueSQL += ",:RefNumber"
                                End If

                                If linkedTxnXMLRet.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", linkedTxnXMLRet.LinkType))
                                    fieldSQL += ",LinkType"
                                    valueSQL += ",:LinkType"
                                End If

                                If linkedTxnXMLRet.Amount <> "" Then
                                    ' Amount is parsed as a decimal under the current culture. A
                                    ' parse failure skips this row and every later linked row of
                                    ' the same order.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(linkedTxnXMLRet.Amount)))
                                    fieldSQL += ",Amount"
                                    valueSQL += ",:Amount"
                                End If

                                If linkedTxnXMLRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the linked row itself, not from
                                    ' dRec. The stored row carries whatever key it arrived with.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", linkedTxnXMLRet.PARENT_IDKEY))
                                    fieldSQL += ",PARENT_IDKEY"
                                    valueSQL += ",:PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 marks a missing sequence number, and the column
                                ' is then left out. Any other value is sent as text, for example 3
                                ' is sent as "3".
                                If linkedTxnXMLRet.SeqNum <> -1 Then
                                    ' SeqNum is sent as a string, not a number, so the database
                                    ' converts it to the column type.
                                    .Parameters.Add(New OracleParameter("SeqNum", linkedTxnXMLRet.SeqNum.ToString))
                                    fieldSQL += ",SeqNum"
                                    valueSQL += ",:SeqNum"
                                End If

                                ' The column list and the placeholder list are joined here. They
                                ' must stay in the same order as the parameters for positional
                                ' binding.
                                insertSQL += fieldSQL & " ) VALUES ( " & valueSQL & " )"
                                ' Child inserts use the same open connection as the header
                                ' statements.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' The text is assigned after both lists are complete, as in the
                                ' header insert.
                                .CommandText = insertSQL
                            End With
                            ' A failing insert leaves the For Each at once. The Catch then skips
                            ' the remaining linked rows for this order, and the delete above is
                            ' not undone.
                            commandOracle.ExecuteNonQuery()
                            ' Dispose runs only after a row's insert returns normally.
                            commandOracle.Dispose()
                        Next

                        ' Clearing the child-table name after each order's rows resets the
                        ' indicator raised at the start of that order.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' insertSQL holds the last statement built. If DeleteChildRecordFromDB
                        ' throws, it still holds the text from the previous order, so the logged
                        ' SQL may not belong to the TxnID shown. Processing continues with the
                        ' next order.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dRec.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        ' The Catch does not raise ChildTableEvent(""). After a failure, the last
                        ' table name stays set until the next order raises its own name.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next

            'PurchaseOrderLineRet
            For Each dRec In _purchaseOrderList
                ' An order with no lines is skipped here, so its stored purchaseorderlineret rows
                ' are not deleted.
                If dRec.purchaseOrderLineRetList.Count > 0 Then
                    ' As in the linked pass, the cancel check is inside the count test. Orders
                    ' with no lines are passed over without checking gCancel.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves the group pass unrun for every order, even
                            ' those whose lines were already written.
                            Exit Sub
                        End If

                        ' All stored lines for this TxnID are removed before the current ones are
                        ' inserted, so lines missing from the source disappear from the table.
                        DeleteChildRecordFromDB("purchaseorderlineret", dRec.TxnID)
                        ' The table name is raised after the delete, so it marks the start of
                        ' inserting, not the start of clearing.
                        RaiseEvent ChildTableEvent("PurchaseOrderLineRet")
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineRet")

                        ' The per-order counter starts again at zero, so ChildRecordEvent reports
                        ' positions within this order's lines only.
                        Dim totalPurchaseOrderLineRetRecordCount As Long = 0
                        For Each purchaseOrderLineRetXMLRet In dRec.purchaseOrderLineRetList
                            totalPurchaseOrderLineRetRecordCount += 1
                            ' With orders of 2 and 3 lines, the events read 1 of 5 and 2 of 5,
                            ' then 1 of 5, 2 of 5 and 3 of 5.
                            RaiseEvent ChildRecordEvent(totalPurchaseOrderLineRetRecordCount, totalPurchaseOrderLineRetRecord)

                            fieldSQL = ""
                            valueSQL = ""
                            insertSQL = "INSERT INTO purchaseorderlineret ( "

                            ' Each line gets a fresh command, so its positional parameter list
                            ' starts empty.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID opens the column list and is the only line column
                                ' written without a leading comma.
                                If purchaseOrderLineRetXMLRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", purchaseOrderLineRetXMLRet.TxnLineID))
                                    fieldSQL += "TxnLineID"
                                    valueSQL += ":TxnLineID"
                                End If

                                If purchaseOrderLineRetXMLRet.ItemRef_ListID <> "" Then
                                    ' The item-reference pair on a line follows the
                                    ' independent-halves rule used on the header.
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", purchaseOrderLineRetXMLRet.ItemRef_ListID))
                                    fieldSQL += ",ItemRef_ListID"
                                    valueSQL += ",:ItemRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", purchaseOrderLineRetXMLRet.ItemRef_FullName))
                                    fieldSQL += ",ItemRef_FullName"
                                    valueSQL += ",:ItemRef_FullName"
                                End If

                                If purchaseOrderLineRetXMLRet.ManufacturerPartNumber <> "" Then
                                    ' ManufacturerPartNumber is bound as text.
                                    .Parameters.Add(New OracleParameter("ManufacturerPartNumber", purchaseOrderLineRetXMLRet.ManufacturerPartNumber))
                                    fieldSQL += ",ManufacturerPartNumber"
                                    valueSQL += ",:ManufacturerPartNumber"
                                End If

                                If purchaseOrderLineRetXMLRet.Desc <> "" Then
                                    ' The source property Desc is written to the Description
                                    ' column, and the parameter takes the column's name. DESC is
                                    ' an Oracle reserved word and could not be used unquoted as a
                                    ' column name.
                                    .Parameters.Add(New OracleParameter("Description", purchaseOrderLineRetXMLRet.Desc))
                                    fieldSQL += ",Description"
                                    valueSQL += ",:Description"
                                End If

                                If purchaseOrderLineRetXMLRet.Quantity <> "" Then
                                    ' Quantity must parse as a decimal. The unit of measure beside
                                    ' it is stored as text and is not used to convert the
                                    ' quantity.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(purchaseOrderLineRetXMLRet.Quantity)))
                                    fieldSQL += ",Quantity"
                                    valueSQL += ",:Quantity"
                                End If

                                If purchaseOrderLineRetXMLRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text, independently of Quantity.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", purchaseOrderLineRetXMLRet.UnitOfMeasure))
                                    fieldSQL += ",UnitOfMeasure"
                                    valueSQL += ",:UnitOfMeasure"
                                End If

                                If purchaseOrderLineRetXMLRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-of-measure set pair is optional. Each half
                                    ' is written only when present.
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", purchaseOrderLineRetXMLRet.OverrideUOMSetRef_ListID))
                                    fieldSQL += ",OverrideUOMSetRef_ListID"
                                    valueSQL += ",:OverrideUOMSetRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", purchaseOrderLineRetXMLRet.OverrideUOMSetRef_FullName))
                                    fieldSQL += ",OverrideUOMSetRef_FullName"
                                    valueSQL += ",:OverrideUOMSetRef_FullName"
                                End If

                                If purchaseOrderLineRetXMLRet.Rate <> "" Then
                                    ' Rate is sent as text exactly as received when it contains a
                                    ' percent sign, for example "10%". Any other value is parsed
                                    ' as a decimal, for example "12.50" becomes 12.50. The same
                                    ' placeholder therefore receives either a string or a number,
                                    ' depending on the value.
                                    If purchaseOrderLineRetXMLRet.Rate.Contains("%") Then
                                        ' A rate containing a percent sign is bound as a string,
                                        ' percent sign included. This method does not strip the
                                        ' sign or divide by 100.
                                        .Parameters.Add(New OracleParameter("Rate", purchaseOrderLineRetXMLRet.Rate))
                                    Else
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(purchaseOrderLineRetXMLRet.Rate)))
                                    End If
                                    fieldSQL += ",Rate"
                                    valueSQL += ",:Rate"
                                End If

                                If purchaseOrderLineRetXMLRet.ClassRef_ListID <> "" Then
                                    ' The line's class pair is read from the line, separately from
                                    ' the header's class pair. A line can carry a class the header
                                    ' does not.
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", purchaseOrderLineRetXMLRet.ClassRef_ListID))
                                    fieldSQL += ",ClassRef_ListID"
                                    valueSQL += ",:ClassRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", purchaseOrderLineRetXMLRet.ClassRef_FullName))
                                    fieldSQL += ",ClassRef_FullName"
                                    valueSQL += ",:ClassRef_FullName"
                                End If

                                If purchaseOrderLineRetXMLRet.Amount <> "" Then
                                    ' Amount is sent as a decimal. An empty string omits the
                                    ' column, so it is stored as NULL or the column default, never
                                    ' as zero.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(purchaseOrderLineRetXMLRet.Amount)))
                                    fieldSQL += ",Amount"
                                    valueSQL += ",:Amount"
                                End If

                                If purchaseOrderLineRetXMLRet.CustomerRef_ListID <> "" Then
                                    ' The customer-reference pair is optional per line, like the
                                    ' other references.
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", purchaseOrderLineRetXMLRet.CustomerRef_ListID))
                                    fieldSQL += ",CustomerRef_ListID"
                                    valueSQL += ",:CustomerRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", purchaseOrderLineRetXMLRet.CustomerRef_FullName))
                                    fieldSQL += ",CustomerRef_FullName"
                                    valueSQL += ",:CustomerRef_FullName"
                                End If

                                If purchaseOrderLineRetXMLRet.ServiceDate <> "" Then
                                    ' ServiceDate is parsed under the current culture. An
                                    ' unparseable value ends this order's lines at this row.
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(purchaseOrderLineRetXMLRet.ServiceDate)))
                                    fieldSQL += ",ServiceDate"
                                    valueSQL += ",:ServiceDate"
                                End If

                                If purchaseOrderLineRetXMLRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales-tax-code pair is written independently of
                                    ' the header's pair.
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", purchaseOrderLineRetXMLRet.SalesTaxCodeRef_ListID))
                                    fieldSQL += ",SalesTaxCodeRef_ListID"
                                    valueSQL += ",:SalesTaxCodeRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", purchaseOrderLineRetXMLRet.SalesTaxCodeRef_FullName))
                                    fieldSQL += ",SalesTaxCodeRef_FullName"
                                    valueSQL += ",:SalesTaxCodeRef_FullName"
                                End If

                                If purchaseOrderLineRetXMLRet.ReceivedQuantity <> "" Then
                                    ' ReceivedQuantity and UnbilledQuantity are parsed as decimals
                                    ' in the same way as Quantity. An empty value leaves the
                                    ' column out instead of writing zero.
                                    .Parameters.Add(New OracleParameter("ReceivedQuantity", Convert.ToDecimal(purchaseOrderLineRetXMLRet.ReceivedQuantity)))
                                    fieldSQL += ",ReceivedQuantity"
                                    valueSQL += ",:ReceivedQuantity"
                                End If

                                If purchaseOrderLineRetXMLRet.IsBilled <> "" Then
                                    ' IsBilled is bound as the string received, like the other Is*
                                    ' flags on lines.
                                    .Parameters.Add(New OracleParameter("IsBilled", purchaseOrderLineRetXMLRet.IsBilled))
                                    fieldSQL += ",IsBilled"
                                    valueSQL += ",:IsBilled"
                                End If

                                If purchaseOrderLineRetXMLRet.Other1 <> "" Then
                                    ' Other1 and Other2 on a line are free text, left out when
                                    ' empty.
                                    .Parameters.Add(New OracleParameter("Other1", purchaseOrderLineRetXMLRet.Other1))
                                    fieldSQL += ",Other1"
                                    valueSQL += ",:Other1"
                                End If

                                If purchaseOrderLineRetXMLRet.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", purchaseOrderLineRetXMLRet.Other2))
                                    fieldSQL += ",Other2"
                                    valueSQL += ",:Other2"
                                End If

                                If purchaseOrderLineRetXMLRet.IsManuallyClosed <> "" Then
                                    ' The line's IsManuallyClosed is bound as a string and is
                                    ' separate from the header flag of the same name.
                                    .Parameters.Add(New OracleParameter("IsManuallyClosed", purchaseOrderLineRetXMLRet.IsManuallyClosed))
                                    fieldSQL += ",IsManuallyClosed"
                                    valueSQL += ",:IsManuallyClosed"
                                End If

                                If purchaseOrderLineRetXMLRet.UnbilledQuantity <> "" Then
                                    .Parameters.Add(New OracleParameter("UnbilledQuantity", Convert.ToDecimal(purchaseOrderLineRetXMLRet.UnbilledQuantity)))
                                    fieldSQL += ",UnbilledQuantity"
                                    valueSQL += ",:UnbilledQuantity"
                                End If

                                If purchaseOrderLineRetXMLRet.InvSiteLocRef_ListID <> "" Then
                                    ' The line's inventory site-location pair is written
                                    ' independently of the header's location.
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", purchaseOrderLineRetXMLRet.InvSiteLocRef_ListID))
                                    fieldSQL += ",InvSiteLocRef_ListID"
                                    valueSQL += ",:InvSiteLocRef_ListID"
                                End If

                                If purchaseOrderLineRetXMLRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", purchaseOrderLineRetXMLRet.InvSiteLocRef_FullName))
                                    fieldSQL += ",InvSiteLocRef_FullName"
                                    valueSQL += ",:InvSiteLocRef_FullName"
                                End If

                                ' Order lines follow the header's insert rule. All fifteen custom
                                ' fields are always listed, with DBNull for empty ones, and each
                                ' Add sits before its column and placeholder so positional order
                                ' holds.
                                If purchaseOrderLineRetXMLRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", purchaseOrderLineRetXMLRet.CustomField1))
                                Else
                                    ' Binding DBNull keeps the custom column in the list with a
                                    ' NULL value, so every line insert lists all fifteen custom
                                    ' columns.
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField1"
                                valueSQL += ",:CustomField1"

                                If purchaseOrderLineRetXMLRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", purchaseOrderLineRetXMLRet.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField2"
                                valueSQL += ",:CustomField2"

                                If purchaseOrderLineRetXMLRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", purchaseOrderLineRetXMLRet.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField3"
                                valueSQL += ",:CustomField3"

                                If purchaseOrderLineRetXMLRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", purchaseOrderLineRetXMLRet.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField4"
                                valueSQL += ",:CustomField4"

                                If purchaseOrderLineRetXMLRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", purchaseOrderLineRetXMLRet.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField5"
                                valueSQL += ",:CustomField5"

                                If purchaseOrderLineRetXMLRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", purchaseOrderLineRetXMLRet.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField6"
                                valueSQL += ",:CustomField6"

                                If purchaseOrderLineRetXMLRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", purchaseOrderLineRetXMLRet.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField7"
                                valueSQL += ",:CustomField7"

                                If purchaseOrderLineRetXMLRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", purchaseOrderLineRetXMLRet.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField8"
                                valueSQL += ",:CustomField8"

                                If purchaseOrderLineRetXMLRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", purchaseOrderLineRetXMLRet.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField9"
                                valueSQL += ",:CustomField9"

                                If purchaseOrderLineRetXMLRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", purchaseOrderLineRetXMLRet.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField10"
                                valueSQL += ",:CustomField10"

                                If purchaseOrderLineRetXMLRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", purchaseOrderLineRetXMLRet.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField11"
                                valueSQL += ",:CustomField11"

                                If purchaseOrderLineRetXMLRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", purchaseOrderLineRetXMLRet.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField12"
                                valueSQL += ",:CustomField12"

                                If purchaseOrderLineRetXMLRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", purchaseOrderLineRetXMLRet.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField13"
                                valueSQL += ",:CustomField13"

                                If purchaseOrderLineRetXMLRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", purchaseOrderLineRetXMLRet.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField14"
                                valueSQL += ",:CustomField14"

                                If purchaseOrderLineRetXMLRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", purchaseOrderLineRetXMLRet.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField15"
                                valueSQL += ",:CustomField15"

                                ' PARENT_IDKEY is written only when non-empty. A line without it
                                ' is still inserted, just without that column.
                                If purchaseOrderLineRetXMLRet.PARENT_IDKEY <> "" Then
                                    ' A line's PARENT_IDKEY is read from the line itself, as with
                                    ' linked rows.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", purchaseOrderLineRetXMLRet.PARENT_IDKEY))
                                    fieldSQL += ",PARENT_IDKEY"
                                    valueSQL += ",:PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when non-empty, so a line
                                ' without it is still inserted without that column.
                                If purchaseOrderLineRetXMLRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", purchaseOrderLineRetXMLRet.GroupPARENT_IDKEY))
                                    fieldSQL += ",GroupPARENT_IDKEY"
                                    valueSQL += ",:GroupPARENT_IDKEY"
                                End If

                                If purchaseOrderLineRetXMLRet.SeqNum <> -1 Then
                                    ' A SeqNum of -1 leaves the column out. Any other value, such
                                    ' as 0, is sent as its text, "0".
                                    .Parameters.Add(New OracleParameter("SeqNum", purchaseOrderLineRetXMLRet.SeqNum.ToString))
                                    fieldSQL += ",SeqNum"
                                    valueSQL += ",:SeqNum"
                                End If

                                ' Same assembly as the header insert, for example INSERT INTO
                                ' purchaseorderlineret ( TxnLineID,ItemRef_ListID ) VALUES (
                                ' :TxnLineID,:ItemRef_ListID ).
                                insertSQL += fieldSQL & " ) VALUES ( " & valueSQL & " )"
                                ' Line inserts use the same open connection as every other
                                ' statement here.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertSQL
                            End With
                            ' A failing line insert jumps to the Catch. Earlier lines of this
                            ' order stay inserted, and later ones are not written.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                        ' Reached only when every line of this order was written, because an
                        ' exception jumps past it.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Only this order's lines are abandoned on failure. The stored rows that
                        ' were deleted are not restored, and the loop moves on to the next order.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dRec.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        ' The line pass, like the linked pass, leaves the table name set after a
                        ' failure, because this Catch does not clear it.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next

            'PurchaseOrderLineGroupRet
            For Each dRec In _purchaseOrderList
                ' An order with no line groups is skipped here, so its stored
                ' purchaseorderlinegroupret rows are not deleted.
                If dRec.purchaseOrderLineGroupRetList.Count > 0 Then
                    ' The cancel check again sits inside the count test, so orders with no groups
                    ' are passed over without it.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' A cancel in this last pass leaves the remaining orders' groups as
                            ' they were stored, neither deleted nor rewritten.
                            Exit Sub
                        End If

                        ' All stored groups for this TxnID are removed first, so the table ends up
                        ' holding only the groups from this run for each order processed.
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", dRec.TxnID)
                        ' The table name is raised after the delete, as in the other passes.
                        RaiseEvent ChildTableEvent("PurchaseOrderLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineGroupRet")

                        Dim totalPurchaseOrderLineGroupRetRecordCount As Long = 0
                        ' This pass starts only after the line pass has gone through the whole
                        ' list. For any order, its lines are therefore inserted before its groups.
                        For Each purchaseOrderLineGroupXMLRet In dRec.purchaseOrderLineGroupRetList
                            totalPurchaseOrderLineGroupRetRecordCount += 1
                            ' The second figure is the group total gathered in the first loop, so
                            ' a failed header leaves its order's groups out of that total.
                            RaiseEvent ChildRecordEvent(totalPurchaseOrderLineGroupRetRecordCount, totalPurchaseOrderLineGroupRetRecord)

                            fieldSQL = ""
                            valueSQL = ""
                            insertSQL = "INSERT INTO purchaseorderlinegroupret ( "

                            ' Each group row gets a fresh command, keeping its positional
                            ' parameters separate from the previous row's.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID opens the group's column list, as it does for lines.
                                If purchaseOrderLineGroupXMLRet.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", purchaseOrderLineGroupXMLRet.TxnLineID))
                                    fieldSQL += "TxnLineID"
                                    valueSQL += ":TxnLineID"
                                End If

                                If purchaseOrderLineGroupXMLRet.ItemGroupRef_ListID <> "" Then
                                    ' The item-group-reference pair is optional. Each half is
                                    ' written only when non-empty.
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", purchaseOrderLineGroupXMLRet.ItemGroupRef_ListID))
                                    fieldSQL += ",ItemGroupRef_ListID"
                                    valueSQL += ",:ItemGroupRef_ListID"
                                End If

                                If purchaseOrderLineGroupXMLRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", purchaseOrderLineGroupXMLRet.ItemGroupRef_FullName))
                                    fieldSQL += ",ItemGroupRef_FullName"
                                    valueSQL += ",:ItemGroupRef_FullName"
                                End If

                                If purchaseOrderLineGroupXMLRet.Desc <> "" Then
                                    ' As for lines, Desc is written to the Description column
                                    ' under a parameter of the same name.
                                    .Parameters.Add(New OracleParameter("Description", purchaseOrderLineGroupXMLRet.Desc))
                                    fieldSQL += ",Description"
                                    valueSQL += ",:Description"
                                End If

                                If purchaseOrderLineGroupXMLRet.Quantity <> "" Then
                                    ' A group's Quantity must parse as a decimal. An empty value
                                    ' omits the column rather than storing zero.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(purchaseOrderLineGroupXMLRet.Quantity)))
                                    fieldSQL += ",Quantity"
                                    valueSQL += ",:Quantity"
                                End If

                                If purchaseOrderLineGroupXMLRet.IsPrintItemsInGroup <> "" Then
                                    ' This is the only flag converted to Boolean. The other Is*
                                    ' fields in this method are bound as the strings received.
                                    ' Convert.ToBoolean accepts "true" or "false" in any case, but
                                    ' throws on "1" or "yes", and that throw ends this order's
                                    ' group rows.
                                    .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(purchaseOrderLineGroupXMLRet.IsPrintItemsInGroup)))
                                    fieldSQL += ",IsPrintItemsInGroup"
                                    valueSQL += ",:IsPrintItemsInGroup"
                                End If

                                If purchaseOrderLineGroupXMLRet.TotalAmount <> "" Then
                                    ' A group's TotalAmount is parsed on its own. It is not summed
                                    ' from, or checked against, the lines of the same order.
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(purchaseOrderLineGroupXMLRet.TotalAmount)))
                                    fieldSQL += ",TotalAmount"
                                    valueSQL += ",:TotalAmount"
                                End If

                                If purchaseOrderLineGroupXMLRet.ServiceDate <> "" Then
                                    ' ServiceDate on a group is parsed under the current culture,
                                    ' as on lines.
                                    .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(purchaseOrderLineGroupXMLRet.ServiceDate)))
                                    fieldSQL += ",ServiceDate"
                                    valueSQL += ",:ServiceDate"
                                End If

                                ' Line groups use the same rule: fifteen custom fields are always
                                ' listed, and DBNull is bound when a field is empty.
                                If purchaseOrderLineGroupXMLRet.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", purchaseOrderLineGroupXMLRet.CustomField1))
                                Else
                                    ' DBNull keeps the column present with a NULL value, matching
                                    ' the header and line inserts.
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField1"
                                valueSQL += ",:CustomField1"

                                If purchaseOrderLineGroupXMLRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", purchaseOrderLineGroupXMLRet.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField2"
                                valueSQL += ",:CustomField2"

                                If purchaseOrderLineGroupXMLRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", purchaseOrderLineGroupXMLRet.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField3"
                                valueSQL += ",:CustomField3"

                                If purchaseOrderLineGroupXMLRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", purchaseOrderLineGroupXMLRet.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField4"
                                valueSQL += ",:CustomField4"

                                If purchaseOrderLineGroupXMLRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", purchaseOrderLineGroupXMLRet.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField5"
                                valueSQL += ",:CustomField5"

                                If purchaseOrderLineGroupXMLRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", purchaseOrderLineGroupXMLRet.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField6"
                                valueSQL += ",:CustomField6"

                                If purchaseOrderLineGroupXMLRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", purchaseOrderLineGroupXMLRet.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField7"
                                valueSQL += ",:CustomField7"

                                If purchaseOrderLineGroupXMLRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", purchaseOrderLineGroupXMLRet.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField8"
                                valueSQL += ",:CustomField8"

                                If purchaseOrderLineGroupXMLRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", purchaseOrderLineGroupXMLRet.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField9"
                                valueSQL += ",:CustomField9"

                                If purchaseOrderLineGroupXMLRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", purchaseOrderLineGroupXMLRet.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField10"
                                valueSQL += ",:CustomField10"

                                If purchaseOrderLineGroupXMLRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", purchaseOrderLineGroupXMLRet.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField11"
                                valueSQL += ",:CustomField11"

                                If purchaseOrderLineGroupXMLRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", purchaseOrderLineGroupXMLRet.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField12"
                                valueSQL += ",:CustomField12"

                                If purchaseOrderLineGroupXMLRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", purchaseOrderLineGroupXMLRet.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField13"
                                valueSQL += ",:CustomField13"

                                If purchaseOrderLineGroupXMLRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", purchaseOrderLineGroupXMLRet.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField14"
                                valueSQL += ",:CustomField14"

                                If purchaseOrderLineGroupXMLRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", purchaseOrderLineGroupXMLRet.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                fieldSQL += ",CustomField15"
                                valueSQL += ",:CustomField15"

                                If purchaseOrderLineGroupXMLRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY and GroupPARENT_IDKEY on a group are read from
                                    ' the group row and stored as received.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", purchaseOrderLineGroupXMLRet.PARENT_IDKEY))
                                    fieldSQL += ",PARENT_IDKEY"
                                    valueSQL += ",:PARENT_IDKEY"
                                End If

                                If purchaseOrderLineGroupXMLRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", purchaseOrderLineGroupXMLRet.GroupPARENT_IDKEY))
                                    fieldSQL += ",GroupPARENT_IDKEY"
                                    valueSQL += ",:GroupPARENT_IDKEY"
                                End If

                                ' As in the other child tables, a SeqNum of -1 leaves the column
                                ' out, and any other value is sent as text.
                                If purchaseOrderLineGroupXMLRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", purchaseOrderLineGroupXMLRet.SeqNum.ToString))
                                    fieldSQL += ",SeqNum"
                                    valueSQL += ",:SeqNum"
                                End If

                                ' Assembled as in the other inserts, for example INSERT INTO
                                ' purchaseorderlinegroupret ( TxnLineID,CustomField1 ) VALUES (
                                ' :TxnLineID,:CustomField1 ), with the remaining custom columns
                                ' following.
                                insertSQL += fieldSQL & " ) VALUES ( " & valueSQL & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = insertSQL
                            End With
                            ' A failing group insert jumps to the Catch. Earlier groups of this
                            ' order remain stored.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                        ' The table name is cleared only after all of this order's groups are
                        ' written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Only this order's groups are abandoned on failure, as in the other child
                        ' passes. Rows already written or deleted stay as they are.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dRec.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        ' Only ex.Message reaches NewError here too. The SQL text appears only in
                        ' the log entry.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                End If
            Next
        End If

    End Sub

#End Region

End Class
