Imports SDKCore10.Module_SDKCore
Imports OracleClient = Oracle.ManagedDataAccess.Client


Partial Public Class Estimates

    ''' <summary>
    ''' Writes each estimate header to the estimate table, updating when its TxnID exists and
    ''' inserting otherwise. When gSupportSubTablesPopulate is set, it then makes three passes that
    ''' replace linked transactions, line items and line groups. Each pass deletes by TxnID before
    ''' inserting. A failure on one estimate is logged and does not stop the others.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _estimateList As List(Of Estimate))
        ' sSql holds the statement being built or just run. It is declared outside the loops so
        ' every Catch can log it. The child passes do not clear it before their delete call, so a
        ' failing delete logs the last statement of an earlier row or estimate.
        Dim sSql As String = ""
        ' sColumns is the comma-joined column list for the INSERT being built. Every insert path
        ' resets it to "" before its first column, because a leftover list would add the previous
        ' row's columns to the new statement.
        Dim sColumns As String = ""
        ' sValues mirrors sColumns with one ":name" placeholder per column, in the same order. The
        ' two strings and the parameter collection must grow together for the statement to bind.
        Dim sValues As String = ""
        ' sCount keeps the existence query apart from sSql, so the count text and the header
        ' statement never overwrite each other.
        Dim sCount As String = ""
        ' oCount holds the boxed COUNT(*) result. It starts at 0, which selects the insert branch
        ' when no check has run.
        Dim oCount As Object = 0

        ' lineCount is the position within the current estimate's child list, and the next three
        ' are totals across all estimates. All four feed ChildRecordEvent.
        Dim lineCount As Long = 0
        ' The linked pass visits every estimate in the list, including ones whose header failed.
        ' Such an estimate can therefore report child positions against a total that leaves out
        ' its own rows.
        Dim linkedTxnCount As Long = 0
        ' estimateLineRetCount counts standalone lines only. Lines nested inside groups are not
        ' added to any counter, and no ChildRecordEvent is raised for them.
        Dim estimateLineRetCount As Long = 0
        ' estimateLineGroupRetCount counts group rows and is the second argument of
        ' ChildRecordEvent in the group pass. Example: estimates with 1 and 2 groups give 3.
        Dim estimateLineGroupRetCount As Long = 0


        ' Estimates are written in list order. Counters and events run per estimate, and the child
        ' passes below walk the same list again in the same order.
        For Each oEstimate In _estimateList

            ' The Try spans the count query, the header statement, the events and the counter
            ' updates. A throw anywhere inside it ends work on this estimate only, and the For
            ' Each carries on with the next one.
            Try
                ' Cancellation is checked before each estimate. Rows already written stay in the
                ' database. Leaving here also skips all child-table passes, so estimates written
                ' in this run keep their older child rows.
                If gCancel = True Then
                    ' Listeners get CancelEvent before the method returns. No further status or
                    ' record events are raised in this call.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves the whole method from inside the Try, not just this loop.
                    Exit Sub
                End If

                ' sSql is cleared so that a failure in this iteration does not log the previous
                ' estimate's statement. If the count query fails, the log shows an empty
                ' statement, because that text is held in sCount.
                sSql = ""
                ' The same status text is raised once per estimate, before its header row is
                ' written.
                RaiseEvent StatusEvent("Sending to database: " & "Estimate")


                '--------------------------------------------
                'Service transaction with SubTable records
                '--------------------------------------------
                If gSupportUserDataField = False And gAppendData <> "" And gTableHasRecords = False Then
                Else
                    ' The existence check by TxnID picks update or insert. When the flag
                    ' combination above holds, this query is skipped and oCount keeps the value it
                    ' already has. It starts at 0, which selects the insert branch.
                    sCount = "SELECT COUNT(*) FROM estimate WHERE TxnID = :TxnID"
                    ' A new count command is built for each estimate. The query text is fixed and
                    ' only the bound TxnID changes.
                    commandOracle = New OracleClient.OracleCommand(sCount, oConnOracle)
                    ' With one placeholder and one parameter, binding by position and binding by
                    ' name give the same result. The estimate's TxnID is bound here with no
                    ' emptiness check, unlike the header blocks below.
                    commandOracle.Parameters.Add(New OracleClient.OracleParameter("TxnID", oEstimate.TxnID))
                    ' The query runs on oConnOracle, which must already be open when this method
                    ' is called. commandOracle is reassigned for every statement, so no state
                    ' carries over between commands.
                    oCount = commandOracle.ExecuteScalar()
                End If


                ' ExecuteScalar returns the count boxed as Object, so this comparison is
                ' late-bound. COUNT(*) never yields NULL, so any value above 0 means a row exists.
                ' If several rows share the TxnID, the UPDATE below changes all of them.
                If oCount > 0 Then
                    '------------------------------------
                    'Database record already exist
                    'so update
                    '------------------------------------
                    sSql = "UPDATE estimate Set "
                    ' OracleCommand binds parameters by position unless BindByName is set, and it
                    ' is not set here. The parameters must therefore be added in the same order as
                    ' their placeholders appear in sSql. Each block below appends its SET item and
                    ' adds its parameter together. TxnID is added last because the WHERE clause
                    ' comes last. Moving one block, or adding a parameter without its placeholder,
                    ' shifts every later value into the wrong column.
                    commandOracle = New OracleClient.OracleCommand
                    ' Everything inside this With block only builds text and parameters. Nothing
                    ' reaches the database until ExecuteNonQuery runs after End With, so a
                    ' conversion failure inside the block leaves the table untouched for this
                    ' estimate.
                    With commandOracle
                        .Parameters.Clear()

                        ' An empty string means the field is not sent. On update the column keeps
                        ' its stored value, so a field cleared at the source stays filled in the
                        ' database. Every block below follows the same rule.
                        If oEstimate.TimeCreated = "" Then
                        Else
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The throw happens before
                            ' ExecuteNonQuery, so the Catch skips this estimate and nothing is
                            ' written for it.
                            .Parameters.Add(New OracleClient.OracleParameter("TimeCreated", Convert.ToDateTime(oEstimate.TimeCreated)))
                            ' This is the only SET item written without a leading comma, and every
                            ' later item starts with one. When TimeCreated is empty, the comma left
                            ' at the start of the list is removed before the WHERE is added.
                            sSql &= "TimeCreated=:TimeCreated"
                        End If

                        ' TimeModified goes through the same culture-based date parse as
                        ' TimeCreated. In Visual Basic a Nothing string compares equal to "", so a
                        ' field that was never set takes the empty branch and is left out, just
                        ' like an empty one.
                        If oEstimate.TimeModified = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TimeModified", Convert.ToDateTime(oEstimate.TimeModified)))
                            sSql &= ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence is bound as text with no parsing, so its characters are
                        ' written as they are. In this branch only the date and decimal fields can
                        ' throw while parameters are being built.
                        If oEstimate.EditSequence = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("EditSequence", oEstimate.EditSequence))
                            sSql &= ",EditSequence=:EditSequence"
                        End If

                        ' TxnNumber is bound as a string. If the column has a numeric type, any
                        ' conversion happens in the database when the statement runs, and a
                        ' failure then comes from ExecuteNonQuery rather than from this block.
                        If oEstimate.TxnNumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TxnNumber", oEstimate.TxnNumber))
                            sSql &= ",TxnNumber=:TxnNumber"
                        End If

                        ' Each reference arrives as a ListID and FullName pair, and each half is
                        ' checked on its own. An update can therefore replace CustomerRef_ListID
                        ' while keeping the stored CustomerRef_FullName when the new full name is
                        ' empty.
                        If oEstimate.CustomerRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_ListID", oEstimate.CustomerRef_ListID))
                            sSql &= ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        ' The full name is bound exactly as received, with no trimming, so
                        ' trailing spaces are stored with it.
                        If oEstimate.CustomerRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_FullName", oEstimate.CustomerRef_FullName))
                            sSql &= ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        ' ClassRef follows the same pair rule: ListID and FullName are added or
                        ' left out separately.
                        If oEstimate.ClassRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ClassRef_ListID", oEstimate.ClassRef_ListID))
                            sSql &= ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        ' The order of SET items only matters for keeping placeholders and
                        ' parameters aligned. It does not change which columns end up updated.
                        If oEstimate.ClassRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ClassRef_FullName", oEstimate.ClassRef_FullName))
                            sSql &= ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        ' TemplateRef_ListID and its full name follow the same independent-field
                        ' rule as the other references.
                        If oEstimate.TemplateRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TemplateRef_ListID", oEstimate.TemplateRef_ListID))
                            sSql &= ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If

                        If oEstimate.TemplateRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TemplateRef_FullName", oEstimate.TemplateRef_FullName))
                            sSql &= ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If

                        If oEstimate.TxnDate = "" Then
                        Else
                            ' Date fields are converted with the current culture before binding,
                            ' so the source text must be in a format that culture reads.
                            ' Unreadable text throws and skips this estimate.
                            .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(oEstimate.TxnDate)))
                            sSql &= ",TxnDate=:TxnDate"
                        End If

                        ' RefNumber is free text here. This method does no uniqueness check, so
                        ' two estimates with the same RefNumber are both written.
                        If oEstimate.RefNumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("RefNumber", oEstimate.RefNumber))
                            sSql &= ",RefNumber=:RefNumber"
                        End If

                        ' Each address line, city, state, postal code, country and note is left
                        ' out when empty. On update a blank value at the source therefore keeps
                        ' the old stored text. Example: stored Addr2 "A" with incoming Addr2 ""
                        ' keeps "A", while a non-empty Addr1 is replaced.
                        If oEstimate.BillAddress_Addr1 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter(",BillAddress_Addr1", oEstimate.BillAddress_Addr1))
                            sSql &= ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If

                        ' Addr2 through Addr5 are independent columns. A value in Addr5 is written
                        ' even when Addr3 and Addr4 are empty.
                        If oEstimate.BillAddress_Addr2 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr2", oEstimate.BillAddress_Addr2))
                            sSql &= ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If

                        If oEstimate.BillAddress_Addr3 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr3", oEstimate.BillAddress_Addr3))
                            sSql &= ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If

                        If oEstimate.BillAddress_Addr4 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr4", oEstimate.BillAddress_Addr4))
                            sSql &= ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If

                        If oEstimate.BillAddress_Addr5 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr5", oEstimate.BillAddress_Addr5))
                            sSql &= ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If

                        ' City, state and country are plain text and are not validated or
                        ' normalised here.
                        If oEstimate.BillAddress_City = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_City", oEstimate.BillAddress_City))
                            sSql &= ",BillAddress_City=:BillAddress_City"
                        End If

                        If oEstimate.BillAddress_State = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_State", oEstimate.BillAddress_State))
                            sSql &= ",BillAddress_State=:BillAddress_State"
                        End If

                        ' BillAddress_PostalCode stays a string, so a code such as "01234" keeps
                        ' its leading zero.
                        If oEstimate.BillAddress_PostalCode = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_PostalCode", oEstimate.BillAddress_PostalCode))
                            sSql &= ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If

                        If oEstimate.BillAddress_Country = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Country", oEstimate.BillAddress_Country))
                            sSql &= ",BillAddress_Country=:BillAddress_Country"
                        End If

                        ' The address note is bound like the address lines, as plain text.
                        If oEstimate.BillAddress_Note = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Note", oEstimate.BillAddress_Note))
                            sSql &= ",BillAddress_Note=:BillAddress_Note"
                        End If

                        ' The ship address uses the same fields and rules as the bill address,
                        ' block for block. It is written independently, and nothing here copies
                        ' one address into the other.
                        If oEstimate.ShipAddress_Addr1 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr1", oEstimate.ShipAddress_Addr1))
                            sSql &= ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If

                        If oEstimate.ShipAddress_Addr2 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr2", oEstimate.ShipAddress_Addr2))
                            sSql &= ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If

                        If oEstimate.ShipAddress_Addr3 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr3", oEstimate.ShipAddress_Addr3))
                            sSql &= ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If

                        If oEstimate.ShipAddress_Addr4 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr4", oEstimate.ShipAddress_Addr4))
                            sSql &= ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If

                        If oEstimate.ShipAddress_Addr5 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr5", oEstimate.ShipAddress_Addr5))
                            sSql &= ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If

                        If oEstimate.ShipAddress_City = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_City", oEstimate.ShipAddress_City))
                            sSql &= ",ShipAddress_City=:ShipAddress_City"
                        End If

                        If oEstimate.ShipAddress_State = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_State", oEstimate.ShipAddress_State))
                            sSql &= ",ShipAddress_State=:ShipAddress_State"
                        End If

                        ' ShipAddress_PostalCode is also text, so leading zeros survive.
                        If oEstimate.ShipAddress_PostalCode = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_PostalCode", oEstimate.ShipAddress_PostalCode))
                            sSql &= ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If

                        If oEstimate.ShipAddress_Country = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Country", oEstimate.ShipAddress_Country))
                            sSql &= ",ShipAddress_Country=:ShipAddress_Country"
                        End If

                        If oEstimate.ShipAddress_Note = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Note", oEstimate.ShipAddress_Note))
                            sSql &= ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        If oEstimate.IsActive = "" Then
                        Else
                            ' Flag fields such as IsActive are bound as the raw source text, not
                            ' converted to a boolean. The column receives exactly the string that
                            ' was read.
                            .Parameters.Add(New OracleClient.OracleParameter("IsActive", oEstimate.IsActive))
                            sSql &= ",IsActive=:IsActive"
                        End If

                        ' PONumber is text. A number-like value such as "00123" keeps its zeros.
                        If oEstimate.PONumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("PONumber", oEstimate.PONumber))
                            sSql &= ",PONumber=:PONumber"
                        End If

                        ' TermsRef is another ListID and FullName pair, each half omitted
                        ' separately when empty.
                        If oEstimate.TermsRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TermsRef_ListID", oEstimate.TermsRef_ListID))
                            sSql &= ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If oEstimate.TermsRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TermsRef_FullName", oEstimate.TermsRef_FullName))
                            sSql &= ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        ' DueDate is parsed like TxnDate. Nothing here compares the two dates, so
                        ' a due date before the transaction date is written as given.
                        If oEstimate.DueDate = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("DueDate", Convert.ToDateTime(oEstimate.DueDate)))
                            sSql &= ",DueDate=:DueDate"
                        End If

                        ' SalesRepRef follows the same pair rule.
                        If oEstimate.SalesRepRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesRepRef_ListID", oEstimate.SalesRepRef_ListID))
                            sSql &= ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If

                        If oEstimate.SalesRepRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesRepRef_FullName", oEstimate.SalesRepRef_FullName))
                            sSql &= ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If

                        ' FOB is free text bound as received.
                        If oEstimate.FOB = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("FOB", oEstimate.FOB))
                            sSql &= ",FOB=:FOB"
                        End If

                        If oEstimate.Subtotal = "" Then
                        Else
                            ' Convert.ToDecimal parses with the current culture. Under a culture
                            ' whose decimal separator is a period, "12.50" becomes 12.50. Text the
                            ' culture cannot read throws, and the whole estimate is skipped by the
                            ' Catch.
                            .Parameters.Add(New OracleClient.OracleParameter("Subtotal", Convert.ToDecimal(oEstimate.Subtotal)))
                            sSql &= ",Subtotal=:Subtotal"
                        End If

                        ' The sales tax item is referenced by the usual ListID and FullName pair.
                        If oEstimate.ItemSalesTaxRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ItemSalesTaxRef_ListID", oEstimate.ItemSalesTaxRef_ListID))
                            sSql &= ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If

                        If oEstimate.ItemSalesTaxRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ItemSalesTaxRef_FullName", oEstimate.ItemSalesTaxRef_FullName))
                            sSql &= ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If

                        If oEstimate.SalesTaxPercentage = "" Then
                        Else
                            ' The percentage is stored as the number given, with no scaling. "7.5"
                            ' is stored as 7.5, not 0.075.
                            .Parameters.Add(New OracleClient.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oEstimate.SalesTaxPercentage)))
                            sSql &= ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal is parsed on its own and is not checked against Subtotal
                        ' and SalesTaxPercentage. Example: Subtotal 100 with 7.5 percent is stored
                        ' as given even if SalesTaxTotal is not 7.5.
                        If oEstimate.SalesTaxTotal = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesTaxTotal", Convert.ToDecimal(oEstimate.SalesTaxTotal)))
                            sSql &= ",SalesTaxTotal=:SalesTaxTotal"
                        End If

                        ' TotalAmount is parsed as sent. The code does not add Subtotal and
                        ' SalesTaxTotal to check it.
                        If oEstimate.TotalAmount = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmount", Convert.ToDecimal(oEstimate.TotalAmount)))
                            sSql &= ",TotalAmount=:TotalAmount"
                        End If

                        ' The currency reference is another independent ListID and FullName pair.
                        If oEstimate.CurrencyRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_ListID", oEstimate.CurrencyRef_ListID))
                            sSql &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If oEstimate.CurrencyRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_FullName", oEstimate.CurrencyRef_FullName))
                            sSql &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If oEstimate.ExchangeRate = "" Then
                        Else
                            ' ExchangeRate is stored as parsed. "1.25" becomes 1.25 when the
                            ' current culture uses a period for decimals.
                            .Parameters.Add(New OracleClient.OracleParameter("ExchangeRate", Convert.ToDecimal(oEstimate.ExchangeRate)))
                            sSql &= ",ExchangeRate=:ExchangeRate"
                        End If

                        ' TotalAmountInHomeCurrency is parsed from its own field, not computed.
                        ' Example: TotalAmount 100 with ExchangeRate 1.25 does not make this code
                        ' write 125; it writes whatever the source gave.
                        If oEstimate.TotalAmountInHomeCurrency = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(oEstimate.TotalAmountInHomeCurrency)))
                            sSql &= ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If

                        ' Memo is bound as the full string with no length check here. Text longer
                        ' than the column allows fails at ExecuteNonQuery and skips this estimate.
                        If oEstimate.Memo = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("Memo", oEstimate.Memo))
                            sSql &= ",Memo=:Memo"
                        End If

                        ' The customer message reference follows the same pair rule.
                        If oEstimate.CustomerMsgRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerMsgRef_ListID", oEstimate.CustomerMsgRef_ListID))
                            sSql &= ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If

                        If oEstimate.CustomerMsgRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerMsgRef_FullName", oEstimate.CustomerMsgRef_FullName))
                            sSql &= ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If

                        If oEstimate.IsToBeEmailed = "" Then
                        Else
                            ' IsToBeEmailed is bound as the source string, like the other flag
                            ' fields.
                            .Parameters.Add(New OracleClient.OracleParameter("IsToBeEmailed", oEstimate.IsToBeEmailed))
                            sSql &= ",IsToBeEmailed=:IsToBeEmailed"
                        End If

                        ' IsTaxIncluded is stored as raw text, like IsActive and IsToBeEmailed.
                        If oEstimate.IsTaxIncluded = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("IsTaxIncluded", oEstimate.IsTaxIncluded))
                            sSql &= ",IsTaxIncluded=:IsTaxIncluded"
                        End If

                        ' ExternalGUID is bound as text. It is not parsed or checked as a GUID
                        ' here.
                        If oEstimate.ExternalGUID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ExternalGUID", oEstimate.ExternalGUID))
                            sSql &= ",ExternalGUID=:ExternalGUID"
                        End If

                        ' On update, an empty custom field is left out of the SET list, so the
                        ' stored value survives. The insert branch writes NULL for the same empty
                        ' input.
                        If oEstimate.CustomField1 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField1", oEstimate.CustomField1))
                            sSql &= ",CustomField1=:CustomField1"
                        End If

                        ' CustomField2 through CustomField15 follow the same update rule as
                        ' CustomField1: each is added only when non-empty.
                        If oEstimate.CustomField2 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField2", oEstimate.CustomField2))
                            sSql &= ",CustomField2=:CustomField2"
                        End If

                        If oEstimate.CustomField3 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField3", oEstimate.CustomField3))
                            sSql &= ",CustomField3=:CustomField3"
                        End If

                        If oEstimate.CustomField4 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField4", oEstimate.CustomField4))
                            sSql &= ",CustomField4=:CustomField4"
                        End If

                        If oEstimate.CustomField5 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField5", oEstimate.CustomField5))
                            sSql &= ",CustomField5=:CustomField5"
                        End If

                        If oEstimate.CustomField6 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField6", oEstimate.CustomField6))
                            sSql &= ",CustomField6=:CustomField6"
                        End If

                        If oEstimate.CustomField7 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField7", oEstimate.CustomField7))
                            sSql &= ",CustomField7=:CustomField7"
                        End If

                        If oEstimate.CustomField8 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField8", oEstimate.CustomField8))
                            sSql &= ",CustomField8=:CustomField8"
                        End If

                        If oEstimate.CustomField9 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField9", oEstimate.CustomField9))
                            sSql &= ",CustomField9=:CustomField9"
                        End If

                        If oEstimate.CustomField10 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField10", oEstimate.CustomField10))
                            sSql &= ",CustomField10=:CustomField10"
                        End If

                        If oEstimate.CustomField11 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField11", oEstimate.CustomField11))
                            sSql &= ",CustomField11=:CustomField11"
                        End If

                        If oEstimate.CustomField12 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField12", oEstimate.CustomField12))
                            sSql &= ",CustomField12=:CustomField12"
                        End If

                        If oEstimate.CustomField13 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField13", oEstimate.CustomField13))
                            sSql &= ",CustomField13=:CustomField13"
                        End If

                        If oEstimate.CustomField14 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField14", oEstimate.CustomField14))
                            sSql &= ",CustomField14=:CustomField14"
                        End If

                        If oEstimate.CustomField15 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField15", oEstimate.CustomField15))
                            sSql &= ",CustomField15=:CustomField15"
                        End If

                        ' UserData is written whenever it is non-empty. The gSupportUserDataField
                        ' flag only takes part in deciding whether the count query runs.
                        If oEstimate.UserData = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("UserData", oEstimate.UserData))
                            sSql &= ",UserData=:UserData"
                        End If
                        ' Example: with TimeCreated empty and only TimeModified set, sSql is
                        ' "UPDATE estimate Set ,TimeModified=:TimeModified" and becomes "UPDATE
                        ' estimate Set TimeModified=:TimeModified". The Replace matches only that
                        ' exact prefix, so it changes nothing when TimeCreated was written.
                        sSql = sSql.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' TxnID is checked after every SET block, so its parameter follows all SET
                        ' parameters, in step with the WHERE clause coming after the SET list.
                        If oEstimate.TxnID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TxnID", oEstimate.TxnID))
                            ' The WHERE clause is added only when TxnID is non-empty. It must
                            ' remain the final text in sSql, and its parameter the last one added,
                            ' to keep positional binding aligned.
                            sSql &= " WHERE TxnID=:TxnID"
                        End If


                        ' The connection and text are set after all parameters are added. Only the
                        ' final sSql is executed, with the parameters in the order they were
                        ' added.
                        .Connection = oConnOracle
                        ' CommandType.Text sends CommandText as a SQL statement, not as a stored
                        ' procedure name.
                        .CommandType = CommandType.Text
                        ' Example: with TimeModified and Memo set and TimeCreated empty,
                        ' CommandText is "UPDATE estimate Set
                        ' TimeModified=:TimeModified,Memo=:Memo WHERE TxnID=:TxnID", and the
                        ' parameters are TimeModified, Memo and TxnID in that order.
                        .CommandText = sSql

                    End With

                    ' The UPDATE runs on the open connection, and this method starts no
                    ' transaction of its own. If it throws, control goes straight to the Catch and
                    ' the lines below are not run.
                    commandOracle.ExecuteNonQuery()
                    ' commandOracle is disposed right after executing and replaced for the next
                    ' statement.
                    commandOracle.Dispose()

                    ' gRowsUpdated is incremented only after ExecuteNonQuery returns without
                    ' throwing. A failed statement is not counted. An UPDATE that matches zero
                    ' rows is still counted, since the affected-row count is not checked.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    '---------------------------------------------
                    'Database record does NOT exist so insert
                    '---------------------------------------------

                    sColumns = ""
                    ' The value list is reset together with the column list, so both start empty
                    ' for this estimate.
                    sValues = ""

                    ' The opening parenthesis is part of this prefix. The column list, the VALUES
                    ' keyword and both closing parentheses are appended once every block has run.
                    sSql = "INSERT INTO estimate ( "

                    ' The insert gets its own new command. The count command created earlier is
                    ' not reused for it.
                    commandOracle = New OracleClient.OracleCommand
                    ' Parameters bind by position here as well. The column list sColumns, the placeholder
                    ' list sValues and the parameter collection must grow in step, one entry each
                    ' per block and in the same order. A block that adds a parameter but skips sColumns
                    ' or sValues misaligns every value after it.
                    With commandOracle
                        .Parameters.Clear()


                        ' On insert TxnID is the first column, while on update it goes last, in
                        ' the WHERE clause.
                        If oEstimate.TxnID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TxnID", oEstimate.TxnID))
                            ' TxnID is the only column added without a leading comma, and every
                            ' later column starts with one. The column and value lists therefore
                            ' assume TxnID is non-empty and comes first.
                            sColumns &= "TxnID"
                            sValues &= ":TxnID"
                        End If


                        ' From here on each block appends a leading comma, so the list reads
                        ' "TxnID,TimeCreated,..." only when TxnID was added first.
                        If oEstimate.TimeCreated = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TimeCreated", Convert.ToDateTime(oEstimate.TimeCreated)))
                            sColumns &= ",TimeCreated"
                            sValues &= ",:TimeCreated"
                        End If

                        ' The insert branch runs the same conversions as the update branch, so a
                        ' value that fails to parse fails the same way on either path.
                        If oEstimate.TimeModified = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TimeModified", Convert.ToDateTime(oEstimate.TimeModified)))
                            sColumns &= ",TimeModified"
                            sValues &= ",:TimeModified"
                        End If

                        ' EditSequence, TxnNumber and the reference pairs below enter both lists
                        ' only when non-empty. An empty value leaves the column to its table
                        ' default or NULL.
                        If oEstimate.EditSequence = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("EditSequence", oEstimate.EditSequence))
                            sColumns &= ",EditSequence"
                            sValues &= ",:EditSequence"
                        End If

                        If oEstimate.TxnNumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TxnNumber", oEstimate.TxnNumber))
                            sColumns &= ",TxnNumber"
                            sValues &= ",:TxnNumber"
                        End If

                        If oEstimate.CustomerRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_ListID", oEstimate.CustomerRef_ListID))
                            sColumns &= ",CustomerRef_ListID"
                            sValues &= ",:CustomerRef_ListID"
                        End If

                        If oEstimate.CustomerRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerRef_FullName", oEstimate.CustomerRef_FullName))
                            sColumns &= ",CustomerRef_FullName"
                            sValues &= ",:CustomerRef_FullName"
                        End If

                        If oEstimate.ClassRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ClassRef_ListID", oEstimate.ClassRef_ListID))
                            sColumns &= ",ClassRef_ListID"
                            sValues &= ",:ClassRef_ListID"
                        End If

                        If oEstimate.ClassRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ClassRef_FullName", oEstimate.ClassRef_FullName))
                            sColumns &= ",ClassRef_FullName"
                            sValues &= ",:ClassRef_FullName"
                        End If

                        If oEstimate.TemplateRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TemplateRef_ListID", oEstimate.TemplateRef_ListID))
                            sColumns &= ",TemplateRef_ListID"
                            sValues &= ",:TemplateRef_ListID"
                        End If

                        If oEstimate.TemplateRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TemplateRef_FullName", oEstimate.TemplateRef_FullName))
                            sColumns &= ",TemplateRef_FullName"
                            sValues &= ",:TemplateRef_FullName"
                        End If

                        If oEstimate.TxnDate = "" Then
                        Else
                            ' Same conversion as on update. A failure here throws before the
                            ' INSERT runs, so no partial header row is written.
                            .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(oEstimate.TxnDate)))
                            sColumns &= ",TxnDate"
                            sValues &= ",:TxnDate"
                        End If

                        If oEstimate.RefNumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("RefNumber", oEstimate.RefNumber))
                            sColumns &= ",RefNumber"
                            sValues &= ",:RefNumber"
                        End If

                        ' As on update, address fields are omitted when empty, and a new row gets
                        ' the column default or NULL for them.
                        If oEstimate.BillAddress_Addr1 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter(",BillAddress_Addr1", oEstimate.BillAddress_Addr1))
                            sColumns &= ",BillAddress_Addr1"
                            sValues &= ",:BillAddress_Addr1"
                        End If

                        If oEstimate.BillAddress_Addr2 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr2", oEstimate.BillAddress_Addr2))
                            sColumns &= ",BillAddress_Addr2"
                            sValues &= ",:BillAddress_Addr2"
                        End If

                        If oEstimate.BillAddress_Addr3 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr3", oEstimate.BillAddress_Addr3))
                            sColumns &= ",BillAddress_Addr3"
                            sValues &= ",:BillAddress_Addr3"
                        End If

                        If oEstimate.BillAddress_Addr4 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr4", oEstimate.BillAddress_Addr4))
                            sColumns &= ",BillAddress_Addr4"
                            sValues &= ",:BillAddress_Addr4"
                        End If

                        If oEstimate.BillAddress_Addr5 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Addr5", oEstimate.BillAddress_Addr5))
                            sColumns &= ",BillAddress_Addr5"
                            sValues &= ",:BillAddress_Addr5"
                        End If

                        If oEstimate.BillAddress_City = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_City", oEstimate.BillAddress_City))
                            sColumns &= ",BillAddress_City"
                            sValues &= ",:BillAddress_City"
                        End If

                        If oEstimate.BillAddress_State = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_State", oEstimate.BillAddress_State))
                            sColumns &= ",BillAddress_State"
                            sValues &= ",:BillAddress_State"
                        End If

                        If oEstimate.BillAddress_PostalCode = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_PostalCode", oEstimate.BillAddress_PostalCode))
                            sColumns &= ",BillAddress_PostalCode"
                            sValues &= ",:BillAddress_PostalCode"
                        End If

                        If oEstimate.BillAddress_Country = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Country", oEstimate.BillAddress_Country))
                            sColumns &= ",BillAddress_Country"
                            sValues &= ",:BillAddress_Country"
                        End If

                        If oEstimate.BillAddress_Note = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("BillAddress_Note", oEstimate.BillAddress_Note))
                            sColumns &= ",BillAddress_Note"
                            sValues &= ",:BillAddress_Note"
                        End If

                        If oEstimate.ShipAddress_Addr1 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr1", oEstimate.ShipAddress_Addr1))
                            sColumns &= ",ShipAddress_Addr1"
                            sValues &= ",:ShipAddress_Addr1"
                        End If

                        If oEstimate.ShipAddress_Addr2 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr2", oEstimate.ShipAddress_Addr2))
                            sColumns &= ",ShipAddress_Addr2"
                            sValues &= ",:ShipAddress_Addr2"
                        End If

                        If oEstimate.ShipAddress_Addr3 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr3", oEstimate.ShipAddress_Addr3))
                            sColumns &= ",ShipAddress_Addr3"
                            sValues &= ",:ShipAddress_Addr3"
                        End If

                        If oEstimate.ShipAddress_Addr4 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr4", oEstimate.ShipAddress_Addr4))
                            sColumns &= ",ShipAddress_Addr4"
                            sValues &= ",:ShipAddress_Addr4"
                        End If

                        If oEstimate.ShipAddress_Addr5 = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Addr5", oEstimate.ShipAddress_Addr5))
                            sColumns &= ",ShipAddress_Addr5"
                            sValues &= ",:ShipAddress_Addr5"
                        End If

                        If oEstimate.ShipAddress_City = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_City", oEstimate.ShipAddress_City))
                            sColumns &= ",ShipAddress_City"
                            sValues &= ",:ShipAddress_City"
                        End If

                        If oEstimate.ShipAddress_State = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_State", oEstimate.ShipAddress_State))
                            sColumns &= ",ShipAddress_State"
                            sValues &= ",:ShipAddress_State"
                        End If

                        If oEstimate.ShipAddress_PostalCode = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_PostalCode", oEstimate.ShipAddress_PostalCode))
                            sColumns &= ",ShipAddress_PostalCode"
                            sValues &= ",:ShipAddress_PostalCode"
                        End If

                        If oEstimate.ShipAddress_Country = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Country", oEstimate.ShipAddress_Country))
                            sColumns &= ",ShipAddress_Country"
                            sValues &= ",:ShipAddress_Country"
                        End If

                        If oEstimate.ShipAddress_Note = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ShipAddress_Note", oEstimate.ShipAddress_Note))
                            sColumns &= ",ShipAddress_Note"
                            sValues &= ",:ShipAddress_Note"
                        End If

                        ' IsActive is raw text. When empty it is omitted, so any column default
                        ' applies.
                        If oEstimate.IsActive = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("IsActive", oEstimate.IsActive))
                            sColumns &= ",IsActive"
                            sValues &= ",:IsActive"
                        End If

                        If oEstimate.PONumber = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("PONumber", oEstimate.PONumber))
                            sColumns &= ",PONumber"
                            sValues &= ",:PONumber"
                        End If

                        If oEstimate.TermsRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TermsRef_ListID", oEstimate.TermsRef_ListID))
                            sColumns &= ",TermsRef_ListID"
                            sValues &= ",:TermsRef_ListID"
                        End If

                        If oEstimate.TermsRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TermsRef_FullName", oEstimate.TermsRef_FullName))
                            sColumns &= ",TermsRef_FullName"
                            sValues &= ",:TermsRef_FullName"
                        End If

                        ' DueDate uses the same culture-based date parse as the other date fields.
                        If oEstimate.DueDate = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("DueDate", Convert.ToDateTime(oEstimate.DueDate)))
                            sColumns &= ",DueDate"
                            sValues &= ",:DueDate"
                        End If

                        If oEstimate.SalesRepRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesRepRef_ListID", oEstimate.SalesRepRef_ListID))
                            sColumns &= ",SalesRepRef_ListID"
                            sValues &= ",:SalesRepRef_ListID"
                        End If

                        If oEstimate.SalesRepRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesRepRef_FullName", oEstimate.SalesRepRef_FullName))
                            sColumns &= ",SalesRepRef_FullName"
                            sValues &= ",:SalesRepRef_FullName"
                        End If

                        If oEstimate.FOB = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("FOB", oEstimate.FOB))
                            sColumns &= ",FOB"
                            sValues &= ",:FOB"
                        End If

                        ' Decimal fields on insert use the same Convert.ToDecimal parse as on
                        ' update. Under a culture with period decimals and comma grouping,
                        ' "1,234.50" is read as 1234.50.
                        If oEstimate.Subtotal = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("Subtotal", Convert.ToDecimal(oEstimate.Subtotal)))
                            sColumns &= ",Subtotal"
                            sValues &= ",:Subtotal"
                        End If

                        If oEstimate.ItemSalesTaxRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ItemSalesTaxRef_ListID", oEstimate.ItemSalesTaxRef_ListID))
                            sColumns &= ",ItemSalesTaxRef_ListID"
                            sValues &= ",:ItemSalesTaxRef_ListID"
                        End If

                        If oEstimate.ItemSalesTaxRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ItemSalesTaxRef_FullName", oEstimate.ItemSalesTaxRef_FullName))
                            sColumns &= ",ItemSalesTaxRef_FullName"
                            sValues &= ",:ItemSalesTaxRef_FullName"
                        End If

                        If oEstimate.SalesTaxPercentage = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oEstimate.SalesTaxPercentage)))
                            sColumns &= ",SalesTaxPercentage"
                            sValues &= ",:SalesTaxPercentage"
                        End If

                        If oEstimate.SalesTaxTotal = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("SalesTaxTotal", Convert.ToDecimal(oEstimate.SalesTaxTotal)))
                            sColumns &= ",SalesTaxTotal"
                            sValues &= ",:SalesTaxTotal"
                        End If

                        If oEstimate.TotalAmount = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmount", Convert.ToDecimal(oEstimate.TotalAmount)))
                            sColumns &= ",TotalAmount"
                            sValues &= ",:TotalAmount"
                        End If

                        If oEstimate.CurrencyRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_ListID", oEstimate.CurrencyRef_ListID))
                            sColumns &= ",CurrencyRef_ListID"
                            sValues &= ",:CurrencyRef_ListID"
                        End If

                        If oEstimate.CurrencyRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CurrencyRef_FullName", oEstimate.CurrencyRef_FullName))
                            sColumns &= ",CurrencyRef_FullName"
                            sValues &= ",:CurrencyRef_FullName"
                        End If

                        ' This parse does not accept exponent notation, so a value such as "1E3"
                        ' throws and the estimate goes to the Catch.
                        If oEstimate.ExchangeRate = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ExchangeRate", Convert.ToDecimal(oEstimate.ExchangeRate)))
                            sColumns &= ",ExchangeRate"
                            sValues &= ",:ExchangeRate"
                        End If

                        If oEstimate.TotalAmountInHomeCurrency = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(oEstimate.TotalAmountInHomeCurrency)))
                            sColumns &= ",TotalAmountInHomeCurrency"
                            sValues &= ",:TotalAmountInHomeCurrency"
                        End If

                        If oEstimate.Memo = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("Memo", oEstimate.Memo))
                            sColumns &= ",Memo"
                            sValues &= ",:Memo"
                        End If

                        If oEstimate.CustomerMsgRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerMsgRef_ListID", oEstimate.CustomerMsgRef_ListID))
                            sColumns &= ",CustomerMsgRef_ListID"
                            sValues &= ",:CustomerMsgRef_ListID"
                        End If

                        If oEstimate.CustomerMsgRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomerMsgRef_FullName", oEstimate.CustomerMsgRef_FullName))
                            sColumns &= ",CustomerMsgRef_FullName"
                            sValues &= ",:CustomerMsgRef_FullName"
                        End If

                        If oEstimate.IsToBeEmailed = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("IsToBeEmailed", oEstimate.IsToBeEmailed))
                            sColumns &= ",IsToBeEmailed"
                            sValues &= ",:IsToBeEmailed"
                        End If

                        If oEstimate.IsTaxIncluded = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("IsTaxIncluded", oEstimate.IsTaxIncluded))
                            sColumns &= ",IsTaxIncluded"
                            sValues &= ",:IsTaxIncluded"
                        End If

                        ' ExternalGUID is inserted as text when present.
                        If oEstimate.ExternalGUID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("ExternalGUID", oEstimate.ExternalGUID))
                            sColumns &= ",ExternalGUID"
                            sValues &= ",:ExternalGUID"
                        End If

                        ' CustSalesTaxCodeRef and Other are written only on insert. The update
                        ' branch has no block for them, so later runs never change the values
                        ' stored when the row was first added.
                        If oEstimate.CustSalesTaxCodeRef_ListID = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustSalesTaxCodeRef_ListID", oEstimate.CustSalesTaxCodeRef_ListID))
                            sColumns &= ",CustSalesTaxCodeRef_ListID"
                            sValues &= ",:CustSalesTaxCodeRef_ListID"
                        End If

                        If oEstimate.CustSalesTaxCodeRef_FullName = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustSalesTaxCodeRef_FullName", oEstimate.CustSalesTaxCodeRef_FullName))
                            sColumns &= ",CustSalesTaxCodeRef_FullName"
                            sValues &= ",:CustSalesTaxCodeRef_FullName"
                        End If

                        If oEstimate.Other = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("Other", oEstimate.Other))
                            sColumns &= ",Other"
                            sValues &= ",:Other"
                        End If

                        ' On insert, all fifteen custom fields are always listed. An empty value
                        ' binds DBNull, so the column is written as NULL explicitly rather than
                        ' taking a column default. Compare the update branch, which omits empty
                        ' custom fields and keeps what is stored.
                        If oEstimate.CustomField1 = "" Then
                            ' Convert.DBNull is DBNull.Value, so binding it sends SQL NULL for
                            ' this placeholder.
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField1", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField1", oEstimate.CustomField1))

                        End If
                        ' The column and placeholder are appended after the If, so they are added
                        ' on both branches. Each custom field thus contributes exactly one column,
                        ' one placeholder and one parameter.
                        sColumns &= ",CustomField1"
                        sValues &= ",:CustomField1"

                        ' CustomField2 through CustomField15 repeat this pattern, so fifteen
                        ' custom columns are appended on every insert.
                        If oEstimate.CustomField2 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField2", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField2", oEstimate.CustomField2))

                        End If
                        sColumns &= ",CustomField2"
                        sValues &= ",:CustomField2"

                        If oEstimate.CustomField3 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField3", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField3", oEstimate.CustomField3))

                        End If
                        sColumns &= ",CustomField3"
                        sValues &= ",:CustomField3"

                        If oEstimate.CustomField4 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField4", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField4", oEstimate.CustomField4))

                        End If
                        sColumns &= ",CustomField4"
                        sValues &= ",:CustomField4"

                        If oEstimate.CustomField5 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField5", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField5", oEstimate.CustomField5))

                        End If
                        sColumns &= ",CustomField5"
                        sValues &= ",:CustomField5"

                        If oEstimate.CustomField6 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField6", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField6", oEstimate.CustomField6))

                        End If
                        sColumns &= ",CustomField6"
                        sValues &= ",:CustomField6"

                        If oEstimate.CustomField7 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField7", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField7", oEstimate.CustomField7))

                        End If
                        sColumns &= ",CustomField7"
                        sValues &= ",:CustomField7"

                        If oEstimate.CustomField8 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField8", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField8", oEstimate.CustomField8))

                        End If
                        sColumns &= ",CustomField8"
                        sValues &= ",:CustomField8"

                        If oEstimate.CustomField9 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField9", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField9", oEstimate.CustomField9))

                        End If
                        sColumns &= ",CustomField9"
                        sValues &= ",:CustomField9"

                        If oEstimate.CustomField10 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField10", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField10", oEstimate.CustomField10))

                        End If
                        sColumns &= ",CustomField10"
                        sValues &= ",:CustomField10"

                        If oEstimate.CustomField11 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField11", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField11", oEstimate.CustomField11))

                        End If
                        sColumns &= ",CustomField11"
                        sValues &= ",:CustomField11"

                        If oEstimate.CustomField12 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField12", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField12", oEstimate.CustomField12))

                        End If
                        sColumns &= ",CustomField12"
                        sValues &= ",:CustomField12"

                        If oEstimate.CustomField13 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField13", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField13", oEstimate.CustomField13))

                        End If
                        sColumns &= ",CustomField13"
                        sValues &= ",:CustomField13"

                        If oEstimate.CustomField14 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField14", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField14", oEstimate.CustomField14))

                        End If
                        sColumns &= ",CustomField14"
                        sValues &= ",:CustomField14"

                        If oEstimate.CustomField15 = "" Then
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField15", Convert.DBNull))
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("CustomField15", oEstimate.CustomField15))

                        End If
                        sColumns &= ",CustomField15"
                        sValues &= ",:CustomField15"

                        ' Unlike the custom fields, UserData is optional on insert. An empty value
                        ' is left out and the column takes its default.
                        If oEstimate.UserData = "" Then
                        Else
                            .Parameters.Add(New OracleClient.OracleParameter("UserData", oEstimate.UserData))
                            sColumns &= ",UserData"
                            sValues &= ",:UserData"
                        End If

                        ' Example result when only TxnID and TimeCreated are filled: "INSERT INTO
                        ' estimate ( TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' :TxnID,:TimeCreated,:CustomField1,...,:CustomField15 )". The custom
                        ' fields are always present, the others only when non-empty.
                        sSql &= sColumns & " ) VALUES ( " & sValues & " )"

                        ' The command has no connection until this point, and nothing is sent
                        ' while the parameters are added.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Example: with only TxnID and Memo set, the parameters are TxnID, Memo,
                        ' then CustomField1 to CustomField15, matching the seventeen placeholders.
                        .CommandText = sSql

                    End With

                    ' A unique or NOT NULL violation raised here sends this estimate to the Catch.
                    ' gRowsAdded and the child totals are then not updated for it.
                    commandOracle.ExecuteNonQuery()
                    ' Dispose runs here only after a successful insert.
                    commandOracle.Dispose()

                    ' gRowsAdded is incremented only after a successful insert. A statement that
                    ' throws leaves the count unchanged and goes to the Catch.
                    GlobalVariable.gRowsAdded += 1

                End If


                ' Progress is reported as rows written so far against the expected total. Example:
                ' 3 inserted plus 2 updated reports 5 of gtotalRecord. Estimates that failed are
                ' not counted, so the first number can end below the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                'count records for subtables
                linkedTxnCount += oEstimate.linkedTxnList.Count
                ' Child totals accumulate only for estimates whose header row was written, because
                ' a failure jumps to the Catch before reaching these lines. Example: two estimates
                ' with 2 and 3 line items give estimateLineRetCount = 5.
                estimateLineRetCount += oEstimate.estimateLineRetList.Count
                ' All three child totals are final before any child pass begins, because the
                ' passes start only after this loop has ended.
                estimateLineGroupRetCount += oEstimate.estimateLineGroupRetList.Count

            Catch ex As Exception
                ' The log entry carries the statement text as built so far, so a failure during
                ' parameter conversion shows a partial UPDATE or INSERT. ex.Message gives the
                ' cause.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oEstimate.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)

                ' tell us what went wrong
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                ' One failing estimate does not stop the run. The loop moves on to the next
                ' estimate, and rows already written for earlier estimates remain.
                Continue For

            End Try

        Next


        'Check to see if we want to populate child subtables
        If gSupportSubTablesPopulate = True Then
            'we DO want to populate child subtables
        Else
            ' With child population turned off, only estimate header rows are written.
            ' linkedtxnret, estimatelineret and estimatelinegroupret are not touched at all.
            Exit Sub
        End If


        '-------------------------------------------------------------
        'Create Oracle records from SDK data for subtable_LinkedTxn
        '-------------------------------------------------------------
        For Each oEstimate In _estimateList

            ' Child rows are replaced only when the incoming list is non-empty. An estimate that
            ' now has no linked transactions keeps whatever linkedtxnret rows it had. Cancellation
            ' is also checked only for estimates that have child rows.
            If oEstimate.linkedTxnList.Count > 0 Then
                ' Each estimate that has linked transactions gets its own Try, so one failure
                ' stops only that estimate's linked rows.
                Try

                    ' Cancelling here stops the linked pass and skips the line and group passes.
                    ' Header rows and any linked rows already written remain.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'Delete existing subtable_LinkedTxn records by same Transaction Id
                    DeleteChildRecordFromDB("linkedtxnret", oEstimate.TxnID)

                    ' Existing rows for this TxnID were deleted just above. Nothing in this method
                    ' ties that delete and the inserts below into one unit. An insert failure
                    ' partway through leaves this estimate with only the rows written before it.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' The table-name event and this status text are raised only after the delete
                    ' call has returned, so a failing delete raises neither of them.
                    RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")

                    ' lineCount restarts so that positions are counted within this estimate.
                    lineCount = 0

                    ' Items are inserted in list order, one statement per item, with no batching.
                    For Each lineItemData As LinkedTxn In oEstimate.linkedTxnList

                        ' lineCount is incremented before the event, so the first item reports 1,
                        ' not 0.
                        lineCount += 1
                        ' lineCount restarts at 0 for each estimate, while the second argument is
                        ' a total summed across all estimates. Example: two estimates with 2 and 3
                        ' linked transactions give 5 as the total, and the first estimate reports
                        ' 1 of 5 and 2 of 5.
                        RaiseEvent ChildRecordEvent(lineCount, linkedTxnCount)

                        sColumns = ""
                        sValues = ""
                        ' sColumns and sValues are reset for every row, so column lists from the previous
                        ' row never carry into this statement.
                        sSql = "INSERT INTO linkedtxnret ( "

                        ' Each linked row gets its own new command object.
                        commandOracle = New OracleClient.OracleCommand
                        With commandOracle
                            .Parameters.Clear()


                            ' TxnID is the first column, written without a comma. The later
                            ' columns assume it is present.
                            If lineItemData.TxnID = "" Then
                            Else
                                ' The TxnID written here is read from the linked item, not from
                                ' oEstimate. The delete above used the estimate's TxnID.
                                .Parameters.Add(New OracleClient.OracleParameter("TxnID", lineItemData.TxnID))
                                sColumns &= "TxnID"
                                sValues &= ":TxnID"
                            End If

                            ' TxnType is bound as received, with no conversion.
                            If lineItemData.TxnType = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("TxnType", lineItemData.TxnType))
                                sColumns &= ",TxnType"
                                sValues &= ",:TxnType"
                            End If

                            If lineItemData.TxnDate = "" Then
                            Else
                                ' The linked transaction's date is converted with the current
                                ' culture. Unreadable text throws, and the remaining linked
                                ' transactions for this estimate are skipped.
                                .Parameters.Add(New OracleClient.OracleParameter("TxnDate", Convert.ToDateTime(lineItemData.TxnDate)))
                                sColumns &= ",TxnDate"
                                sValues &= ",:TxnDate"
                            End If

                            ' RefNumber is text and is stored as received.
                            If lineItemData.RefNumber = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("RefNumber", lineItemData.RefNumber))
                                sColumns &= ",RefNumber"
                                sValues &= ",:RefNumber"
                            End If

                            ' LinkType is bound as received, with no conversion.
                            If lineItemData.LinkType = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("LinkType", lineItemData.LinkType))
                                sColumns &= ",LinkType"
                                sValues &= ",:LinkType"
                            End If

                            If lineItemData.Amount = "" Then
                            Else
                                ' Amount is parsed as a decimal. Text that does not parse stops
                                ' this estimate's linked-transaction inserts at this row.
                                .Parameters.Add(New OracleClient.OracleParameter("Amount", Convert.ToDecimal(lineItemData.Amount)))
                                sColumns &= ",Amount"
                                sValues &= ",:Amount"
                            End If

                            ' PARENT_IDKEY is copied from the item as given. This method does not
                            ' set it from the estimate.
                            If lineItemData.PARENT_IDKEY = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("PARENT_IDKEY", lineItemData.PARENT_IDKEY))
                                sColumns &= ",PARENT_IDKEY"
                                sValues &= ",:PARENT_IDKEY"
                            End If

                            ' SeqNum of -1 means no sequence number, and the column is left out.
                            ' Any other value is bound as text, for example 3 becomes "3", and
                            ' Oracle converts it to the column's type.
                            If lineItemData.SeqNum = -1 Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("SeqNum", lineItemData.SeqNum.ToString))
                                sColumns &= ",SeqNum"
                                sValues &= ",:SeqNum"
                            End If


                            ' Example: an item with TxnID, TxnType and SeqNum 2 gives "INSERT INTO
                            ' linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                            ' :TxnID,:TxnType,:SeqNum )", with parameters TxnID, TxnType and "2".
                            sSql &= sColumns & " ) VALUES ( " & sValues & " )"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With

                        ' A failure here goes to the Catch. Rows already inserted for this
                        ' estimate stay, and its remaining items are not written.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()

                    Next

                    ' This clears the child table name shown to listeners. It is reached only when
                    ' every insert for this estimate succeeded. After a failure the last name
                    ' stays until the next estimate raises a new one.
                    RaiseEvent ChildTableEvent("")


                Catch ex As Exception
                    ' A child-table failure is logged with the estimate's TxnID and the statement
                    ' text. Processing moves to the next estimate. Children already written for
                    ' earlier estimates stay.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oEstimate.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)

                    ' tell us what went wrong
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    ' Continue For moves to the next estimate in this pass. The line and group
                    ' passes still run afterwards for all estimates.
                    Continue For

                End Try
            End If
        Next


        '-----------------------------------------------------------------------
        'Create Oracle records from SDK data for subtable_EstimateLineRet
        '------------------------------------------------------------------------
        For Each oEstimate In _estimateList

            ' As in the linked-transaction pass, an empty line list skips both the delete and the
            ' inserts, so existing estimatelineret rows for this TxnID stay as they are.
            If oEstimate.estimateLineRetList.Count > 0 Then
                ' As in the linked pass, each estimate with lines has its own Try, so a failure is
                ' confined to that estimate's lines.
                Try

                    ' A cancel here also skips the group pass. Headers and linked rows already
                    ' written are kept.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'Delete existing subtable_EstimateLineRet records by same Transaction Id
                    DeleteChildRecordFromDB("estimatelineret", oEstimate.TxnID)

                    ' The table name is raised only after the delete call returns, so listeners
                    ' see it only for estimates whose delete succeeded.
                    RaiseEvent ChildTableEvent("EstimateLineRet")
                    RaiseEvent StatusEvent("Sending to database: " & "EstimateLineRet")

                    ' Positions restart for each estimate's line list.
                    lineCount = 0

                    ' Only the estimate's standalone lines are walked here. Lines inside groups
                    ' are written by the group pass, into the same table.
                    For Each lineItemData As EstimateLineRet In oEstimate.estimateLineRetList

                        lineCount += 1
                        ' Example: estimates with 2 and 3 lines report 1 of 5 and 2 of 5, then 1
                        ' of 5, 2 of 5 and 3 of 5.
                        RaiseEvent ChildRecordEvent(lineCount, estimateLineRetCount)

                        ' The lists restart for each line so that every INSERT holds only this
                        ' line's columns.
                        sColumns = ""
                        sValues = ""
                        sSql = "INSERT INTO estimatelineret ( "

                        ' Each line gets a new command, and its parameters are built from scratch.
                        commandOracle = New OracleClient.OracleCommand
                        With commandOracle
                            .Parameters.Clear()


                            ' TxnLineID is the only column without a leading comma, so the column
                            ' list assumes it is non-empty and comes first.
                            If lineItemData.TxnLineID = "" Then
                            Else
                                ' TxnLineID is taken from the line itself. Nothing here checks
                                ' that it is unique across lines.
                                .Parameters.Add(New OracleClient.OracleParameter("TxnLineID", lineItemData.TxnLineID))
                                sColumns &= "TxnLineID"
                                sValues &= ":TxnLineID"
                            End If

                            ' ItemRef_ListID and ItemRef_FullName are independent; either can be
                            ' written without the other.
                            If lineItemData.ItemRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ItemRef_ListID", lineItemData.ItemRef_ListID))
                                sColumns &= ",ItemRef_ListID"
                                sValues &= ",:ItemRef_ListID"
                            End If

                            If lineItemData.ItemRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ItemRef_FullName", lineItemData.ItemRef_FullName))
                                sColumns &= ",ItemRef_FullName"
                                sValues &= ",:ItemRef_FullName"
                            End If

                            If lineItemData.Desc = "" Then
                            Else
                                ' The source field Desc is stored in the column Description. DESC
                                ' is a reserved word in Oracle SQL.
                                .Parameters.Add(New OracleClient.OracleParameter("Description", lineItemData.Desc))
                                sColumns &= ",Description"
                                sValues &= ",:Description"
                            End If

                            If lineItemData.Quantity = "" Then
                            Else
                                ' Quantity is parsed as a decimal under the current culture. "2.5"
                                ' becomes 2.5, and an empty value leaves the column out.
                                .Parameters.Add(New OracleClient.OracleParameter("Quantity", Convert.ToDecimal(lineItemData.Quantity)))
                                sColumns &= ",Quantity"
                                sValues &= ",:Quantity"
                            End If

                            ' UnitOfMeasure is text bound as received.
                            If lineItemData.UnitOfMeasure = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("UnitOfMeasure", lineItemData.UnitOfMeasure))
                                sColumns &= ",UnitOfMeasure"
                                sValues &= ",:UnitOfMeasure"
                            End If

                            ' The override unit-of-measure set is another ListID and FullName
                            ' pair.
                            If lineItemData.OverrideUOMSetRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_ListID", lineItemData.OverrideUOMSetRef_ListID))
                                sColumns &= ",OverrideUOMSetRef_ListID"
                                sValues &= ",:OverrideUOMSetRef_ListID"
                            End If

                            If lineItemData.OverrideUOMSetRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_FullName", lineItemData.OverrideUOMSetRef_FullName))
                                sColumns &= ",OverrideUOMSetRef_FullName"
                                sValues &= ",:OverrideUOMSetRef_FullName"
                            End If

                            ' Rate is parsed as a decimal under the current culture, so "12.5"
                            ' becomes 12.5 there. It is not multiplied by Quantity here.
                            If lineItemData.Rate = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("Rate", Convert.ToDecimal(lineItemData.Rate)))
                                sColumns &= ",Rate"
                                sValues &= ",:Rate"
                            End If

                            If lineItemData.RatePercent = "" Then
                            Else
                                ' RatePercent is stored as the number given. "10" is stored as 10,
                                ' not 0.10.
                                .Parameters.Add(New OracleClient.OracleParameter("RatePercent", Convert.ToDecimal(lineItemData.RatePercent)))
                                sColumns &= ",RatePercent"
                                sValues &= ",:RatePercent"
                            End If

                            ' The line's class reference follows the same pair rule as the
                            ' header's.
                            If lineItemData.ClassRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ClassRef_ListID", lineItemData.ClassRef_ListID))
                                sColumns &= ",ClassRef_ListID"
                                sValues &= ",:ClassRef_ListID"
                            End If

                            If lineItemData.ClassRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ClassRef_FullName", lineItemData.ClassRef_FullName))
                                sColumns &= ",ClassRef_FullName"
                                sValues &= ",:ClassRef_FullName"
                            End If

                            ' Amount is read from its own field, not computed from Quantity and
                            ' Rate. Example: Quantity 2, Rate 10 and Amount "25" store 25.
                            If lineItemData.Amount = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("Amount", Convert.ToDecimal(lineItemData.Amount)))
                                sColumns &= ",Amount"
                                sValues &= ",:Amount"
                            End If

                            ' TaxAmount uses the same decimal parse, and a failure ends this
                            ' estimate's line inserts at this row.
                            If lineItemData.TaxAmount = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("TaxAmount", Convert.ToDecimal(lineItemData.TaxAmount)))
                                sColumns &= ",TaxAmount"
                                sValues &= ",:TaxAmount"
                            End If

                            ' The inventory site reference is a ListID and FullName pair, each
                            ' part optional.
                            If lineItemData.InvSiteRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("InvSiteRef_ListID", lineItemData.InvSiteRef_ListID))
                                sColumns &= ",InvSiteRef_ListID"
                                sValues &= ",:InvSiteRef_ListID"
                            End If

                            If lineItemData.InvSiteRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("InvSiteRef_FullName", lineItemData.InvSiteRef_FullName))
                                sColumns &= ",InvSiteRef_FullName"
                                sValues &= ",:InvSiteRef_FullName"
                            End If

                            ' The site location reference follows the same pair rule.
                            If lineItemData.InvSiteLocRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("InvSiteLocRef_ListID", lineItemData.InvSiteLocRef_ListID))
                                sColumns &= ",InvSiteLocRef_ListID"
                                sValues &= ",:InvSiteLocRef_ListID"
                            End If

                            If lineItemData.InvSiteLocRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("InvSiteLocRef_FullName", lineItemData.InvSiteLocRef_FullName))
                                sColumns &= ",InvSiteLocRef_FullName"
                                sValues &= ",:InvSiteLocRef_FullName"
                            End If

                            ' The line's sales tax code is a pair, each part added only when
                            ' non-empty.
                            If lineItemData.SalesTaxCodeRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("SalesTaxCodeRef_ListID", lineItemData.SalesTaxCodeRef_ListID))
                                sColumns &= ",SalesTaxCodeRef_ListID"
                                sValues &= ",:SalesTaxCodeRef_ListID"
                            End If

                            If lineItemData.SalesTaxCodeRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("SalesTaxCodeRef_FullName", lineItemData.SalesTaxCodeRef_FullName))
                                sColumns &= ",SalesTaxCodeRef_FullName"
                                sValues &= ",:SalesTaxCodeRef_FullName"
                            End If

                            If lineItemData.MarkupRate = "" Then
                            Else
                                ' The markup values follow the same decimal parsing. A failure
                                ' ends this estimate's line inserts at the current row.
                                .Parameters.Add(New OracleClient.OracleParameter("MarkupRate", Convert.ToDecimal(lineItemData.MarkupRate)))
                                sColumns &= ",MarkupRate"
                                sValues &= ",:MarkupRate"
                            End If

                            If lineItemData.MarkupRatePercent = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("MarkupRatePercent", Convert.ToDecimal(lineItemData.MarkupRatePercent)))
                                sColumns &= ",MarkupRatePercent"
                                sValues &= ",:MarkupRatePercent"
                            End If

                            ' Other1 and Other2 are free text columns bound as strings.
                            If lineItemData.Other1 = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("Other1", lineItemData.Other1))
                                sColumns &= ",Other1"
                                sValues &= ",:Other1"
                            End If

                            If lineItemData.Other2 = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("Other2", lineItemData.Other2))
                                sColumns &= ",Other2"
                                sValues &= ",:Other2"
                            End If

                            ' Line custom fields follow the header insert rule: always listed,
                            ' with DBNull when empty, so they are written as NULL rather than a
                            ' column default.
                            If lineItemData.CustomField1 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField1", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField1", lineItemData.CustomField1))

                            End If
                            ' Appended on both branches, so every standalone line row lists all
                            ' fifteen custom field columns.
                            sColumns &= ",CustomField1"
                            sValues &= ",:CustomField1"

                            If lineItemData.CustomField2 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField2", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField2", lineItemData.CustomField2))

                            End If
                            sColumns &= ",CustomField2"
                            sValues &= ",:CustomField2"

                            If lineItemData.CustomField3 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField3", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField3", lineItemData.CustomField3))

                            End If
                            sColumns &= ",CustomField3"
                            sValues &= ",:CustomField3"

                            If lineItemData.CustomField4 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField4", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField4", lineItemData.CustomField4))

                            End If
                            sColumns &= ",CustomField4"
                            sValues &= ",:CustomField4"

                            If lineItemData.CustomField5 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField5", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField5", lineItemData.CustomField5))

                            End If
                            sColumns &= ",CustomField5"
                            sValues &= ",:CustomField5"

                            If lineItemData.CustomField6 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField6", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField6", lineItemData.CustomField6))

                            End If
                            sColumns &= ",CustomField6"
                            sValues &= ",:CustomField6"

                            If lineItemData.CustomField7 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField7", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField7", lineItemData.CustomField7))

                            End If
                            sColumns &= ",CustomField7"
                            sValues &= ",:CustomField7"

                            If lineItemData.CustomField8 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField8", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField8", lineItemData.CustomField8))

                            End If
                            sColumns &= ",CustomField8"
                            sValues &= ",:CustomField8"

                            If lineItemData.CustomField9 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField9", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField9", lineItemData.CustomField9))

                            End If
                            sColumns &= ",CustomField9"
                            sValues &= ",:CustomField9"

                            If lineItemData.CustomField10 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField10", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField10", lineItemData.CustomField10))

                            End If
                            sColumns &= ",CustomField10"
                            sValues &= ",:CustomField10"

                            If lineItemData.CustomField11 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField11", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField11", lineItemData.CustomField11))

                            End If
                            sColumns &= ",CustomField11"
                            sValues &= ",:CustomField11"

                            If lineItemData.CustomField12 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField12", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField12", lineItemData.CustomField12))

                            End If
                            sColumns &= ",CustomField12"
                            sValues &= ",:CustomField12"

                            If lineItemData.CustomField13 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField13", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField13", lineItemData.CustomField13))

                            End If
                            sColumns &= ",CustomField13"
                            sValues &= ",:CustomField13"

                            If lineItemData.CustomField14 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField14", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField14", lineItemData.CustomField14))

                            End If
                            sColumns &= ",CustomField14"
                            sValues &= ",:CustomField14"

                            If lineItemData.CustomField15 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField15", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField15", lineItemData.CustomField15))

                            End If
                            sColumns &= ",CustomField15"
                            sValues &= ",:CustomField15"

                            If lineItemData.PARENT_IDKEY = "" Then
                            Else
                                ' PARENT_IDKEY is copied from the line as given.
                                .Parameters.Add(New OracleClient.OracleParameter("PARENT_IDKEY", lineItemData.PARENT_IDKEY))
                                sColumns &= ",PARENT_IDKEY"
                                sValues &= ",:PARENT_IDKEY"
                            End If

                            ' Left out when empty, so the row gets the column's NULL or default.
                            If lineItemData.GroupPARENT_IDKEY = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("GroupPARENT_IDKEY", lineItemData.GroupPARENT_IDKEY))
                                sColumns &= ",GroupPARENT_IDKEY"
                                sValues &= ",:GroupPARENT_IDKEY"
                            End If

                            ' As for linked transactions, -1 leaves SeqNum out of the insert, and
                            ' any other value is bound as its string form.
                            If lineItemData.SeqNum = -1 Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("SeqNum", lineItemData.SeqNum.ToString))
                                sColumns &= ",SeqNum"
                                sValues &= ",:SeqNum"
                            End If


                            ' Example: a line with TxnLineID and Quantity "2" gives "INSERT INTO
                            ' estimatelineret ( TxnLineID,Quantity,CustomField1,...,CustomField15
                            ' ) VALUES ( :TxnLineID,:Quantity,:CustomField1,...,:CustomField15 )".
                            sSql &= sColumns & " ) VALUES ( " & sValues & " )"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With

                        ' A failure here goes to the Catch. Lines already inserted for this
                        ' estimate stay, and the rest of its lines are dropped.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()

                    Next

                    ' This is the same clearing event as in the linked-transaction pass. A failure
                    ' skips it.
                    RaiseEvent ChildTableEvent("")


                Catch ex As Exception
                    ' The Catch works as in the other passes: the partial statement is logged, and
                    ' later estimates' lines are still processed.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oEstimate.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)

                    ' tell us what went wrong
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    ' Continue For moves on to the next estimate's lines, and the group pass still
                    ' runs afterwards.
                    Continue For

                End Try
            End If
        Next


        '-------------------------------------------------------------------------------------------
        'Create Oracle records from SDK data for subtable_EstimateLineGroupRet
        '-------------------------------------------------------------------------------------------
        For Each oEstimate In _estimateList

            ' An estimate with no groups skips this block. Neither its group rows nor any grouped
            ' lines under them are deleted or rewritten.
            If oEstimate.estimateLineGroupRetList.Count > 0 Then
                ' The line pass has fully finished before this pass starts, so any estimatelineret
                ' delete it made is complete before grouped lines are inserted here. Each estimate
                ' with groups has its own Try.
                Try

                    ' A cancel here keeps the header, linked and standalone line rows written
                    ' earlier in this call.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'Delete existing subtable_EstimateLineGroupRet records by same Transaction Id
                    DeleteChildRecordFromDB("estimatelinegroupret", oEstimate.TxnID)

                    ' The table name is raised only after the group delete call returns.
                    RaiseEvent ChildTableEvent("EstimateLineGroupRet")
                    RaiseEvent StatusEvent("Sending to database: " & "EstimateLineGroupRet")

                    ' Group positions restart for each estimate.
                    lineCount = 0

                    ' Each group row is followed at once by its nested lines, before the next
                    ' group is started.
                    For Each lineItemData As EstimateLineGroupRet In oEstimate.estimateLineGroupRetList

                        lineCount += 1
                        ' Only group rows move this counter. Nested lines are not reported through
                        ' ChildRecordEvent.
                        RaiseEvent ChildRecordEvent(lineCount, estimateLineGroupRetCount)

                        ' The lists restart for each group row. The nested loop below resets them
                        ' again before each line.
                        sColumns = ""
                        sValues = ""
                        sSql = "INSERT INTO estimatelinegroupret ( "

                        commandOracle = New OracleClient.OracleCommand
                        With commandOracle
                            .Parameters.Clear()


                            ' Same first-column assumption for group rows: TxnLineID is added
                            ' without a comma.
                            If lineItemData.TxnLineID = "" Then
                            Else
                                ' This is the group's own TxnLineID. After the group row is
                                ' inserted, the same value is passed to the nested-line delete.
                                .Parameters.Add(New OracleClient.OracleParameter("TxnLineID", lineItemData.TxnLineID))
                                sColumns &= "TxnLineID"
                                sValues &= ":TxnLineID"
                            End If

                            ' ItemGroupRef is a ListID and FullName pair, each half optional.
                            If lineItemData.ItemGroupRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ItemGroupRef_ListID", lineItemData.ItemGroupRef_ListID))
                                sColumns &= ",ItemGroupRef_ListID"
                                sValues &= ",:ItemGroupRef_ListID"
                            End If

                            If lineItemData.ItemGroupRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("ItemGroupRef_FullName", lineItemData.ItemGroupRef_FullName))
                                sColumns &= ",ItemGroupRef_FullName"
                                sValues &= ",:ItemGroupRef_FullName"
                            End If

                            If lineItemData.Desc = "" Then
                            Else
                                ' Group descriptions go into the Description column, matching the
                                ' line tables.
                                .Parameters.Add(New OracleClient.OracleParameter("Description", lineItemData.Desc))
                                sColumns &= ",Description"
                                sValues &= ",:Description"
                            End If

                            ' The group Quantity is parsed as a decimal under the current culture,
                            ' like line quantities.
                            If lineItemData.Quantity = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("Quantity", Convert.ToDecimal(lineItemData.Quantity)))
                                sColumns &= ",Quantity"
                                sValues &= ",:Quantity"
                            End If

                            ' UnitOfMeasure on the group row is text bound as received.
                            If lineItemData.UnitOfMeasure = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("UnitOfMeasure", lineItemData.UnitOfMeasure))
                                sColumns &= ",UnitOfMeasure"
                                sValues &= ",:UnitOfMeasure"
                            End If

                            If lineItemData.OverrideUOMSetRef_ListID = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_ListID", lineItemData.OverrideUOMSetRef_ListID))
                                sColumns &= ",OverrideUOMSetRef_ListID"
                                sValues &= ",:OverrideUOMSetRef_ListID"
                            End If

                            If lineItemData.OverrideUOMSetRef_FullName = "" Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_FullName", lineItemData.OverrideUOMSetRef_FullName))
                                sColumns &= ",OverrideUOMSetRef_FullName"
                                sValues &= ",:OverrideUOMSetRef_FullName"
                            End If

                            If lineItemData.IsPrintItemsInGroup = "" Then
                            Else
                                ' Convert.ToBoolean accepts "true" or "false" in any letter case,
                                ' with surrounding spaces allowed. Values such as "1", "0" or "Y"
                                ' throw FormatException. The Catch then drops this group and the
                                ' rest of this estimate's groups.
                                .Parameters.Add(New OracleClient.OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(lineItemData.IsPrintItemsInGroup)))
                                sColumns &= ",IsPrintItemsInGroup"
                                sValues &= ",:IsPrintItemsInGroup"
                            End If

                            If lineItemData.TotalAmount = "" Then
                            Else
                                ' The group's TotalAmount is parsed as sent, not summed from its
                                ' nested lines. Example: nested amounts 10 and 15 with TotalAmount
                                ' "30" store 30.
                                .Parameters.Add(New OracleClient.OracleParameter("TotalAmount", Convert.ToDecimal(lineItemData.TotalAmount)))
                                sColumns &= ",TotalAmount"
                                sValues &= ",:TotalAmount"
                            End If

                            ' Group custom fields are always listed too, with NULL for empty
                            ' values.
                            If lineItemData.CustomField1 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField1", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField1", lineItemData.CustomField1))

                            End If
                            ' Appended on both branches, so each group row lists all fifteen
                            ' custom field columns.
                            sColumns &= ",CustomField1"
                            sValues &= ",:CustomField1"

                            If lineItemData.CustomField2 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField2", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField2", lineItemData.CustomField2))

                            End If
                            sColumns &= ",CustomField2"
                            sValues &= ",:CustomField2"

                            If lineItemData.CustomField3 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField3", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField3", lineItemData.CustomField3))

                            End If
                            sColumns &= ",CustomField3"
                            sValues &= ",:CustomField3"

                            If lineItemData.CustomField4 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField4", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField4", lineItemData.CustomField4))

                            End If
                            sColumns &= ",CustomField4"
                            sValues &= ",:CustomField4"

                            If lineItemData.CustomField5 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField5", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField5", lineItemData.CustomField5))

                            End If
                            sColumns &= ",CustomField5"
                            sValues &= ",:CustomField5"

                            If lineItemData.CustomField6 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField6", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField6", lineItemData.CustomField6))

                            End If
                            sColumns &= ",CustomField6"
                            sValues &= ",:CustomField6"

                            If lineItemData.CustomField7 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField7", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField7", lineItemData.CustomField7))

                            End If
                            sColumns &= ",CustomField7"
                            sValues &= ",:CustomField7"

                            If lineItemData.CustomField8 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField8", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField8", lineItemData.CustomField8))

                            End If
                            sColumns &= ",CustomField8"
                            sValues &= ",:CustomField8"

                            If lineItemData.CustomField9 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField9", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField9", lineItemData.CustomField9))

                            End If
                            sColumns &= ",CustomField9"
                            sValues &= ",:CustomField9"

                            If lineItemData.CustomField10 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField10", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField10", lineItemData.CustomField10))

                            End If
                            sColumns &= ",CustomField10"
                            sValues &= ",:CustomField10"

                            If lineItemData.CustomField11 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField11", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField11", lineItemData.CustomField11))

                            End If
                            sColumns &= ",CustomField11"
                            sValues &= ",:CustomField11"

                            If lineItemData.CustomField12 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField12", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField12", lineItemData.CustomField12))

                            End If
                            sColumns &= ",CustomField12"
                            sValues &= ",:CustomField12"

                            If lineItemData.CustomField13 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField13", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField13", lineItemData.CustomField13))

                            End If
                            sColumns &= ",CustomField13"
                            sValues &= ",:CustomField13"

                            If lineItemData.CustomField14 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField14", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField14", lineItemData.CustomField14))

                            End If
                            sColumns &= ",CustomField14"
                            sValues &= ",:CustomField14"

                            If lineItemData.CustomField15 = "" Then
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField15", Convert.DBNull))
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("CustomField15", lineItemData.CustomField15))

                            End If
                            sColumns &= ",CustomField15"
                            sValues &= ",:CustomField15"

                            If lineItemData.PARENT_IDKEY = "" Then
                            Else
                                ' PARENT_IDKEY on the group row is copied from the group as given.
                                .Parameters.Add(New OracleClient.OracleParameter("PARENT_IDKEY", lineItemData.PARENT_IDKEY))
                                sColumns &= ",PARENT_IDKEY"
                                sValues &= ",:PARENT_IDKEY"
                            End If

                            If lineItemData.GroupPARENT_IDKEY = "" Then
                            Else
                                ' GroupPARENT_IDKEY on the group row is taken as given, with no
                                ' check against other rows.
                                .Parameters.Add(New OracleClient.OracleParameter("GroupPARENT_IDKEY", lineItemData.GroupPARENT_IDKEY))
                                sColumns &= ",GroupPARENT_IDKEY"
                                sValues &= ",:GroupPARENT_IDKEY"
                            End If

                            ' SeqNum of -1 is omitted. Otherwise the group's sequence number is
                            ' bound as text.
                            If lineItemData.SeqNum = -1 Then
                            Else
                                .Parameters.Add(New OracleClient.OracleParameter("SeqNum", lineItemData.SeqNum.ToString))
                                sColumns &= ",SeqNum"
                                sValues &= ",:SeqNum"
                            End If


                            ' Example: a group with TxnLineID and IsPrintItemsInGroup "true" gives
                            ' "INSERT INTO estimatelinegroupret (
                            ' TxnLineID,IsPrintItemsInGroup,CustomField1,...,CustomField15 )
                            ' VALUES ( ... )", with the flag bound as a Boolean True.
                            sSql &= sColumns & " ) VALUES ( " & sValues & " )"

                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sSql

                        End With

                        ' The group row is written before its nested lines. If a nested insert
                        ' fails, the Catch moves to the next estimate. The group row stays, with
                        ' only the nested lines inserted before the failure, and the remaining
                        ' groups of this estimate are not written.
                        commandOracle.ExecuteNonQuery()
                        ' After this Dispose, nested lines are cleared using the group's TxnLineID
                        ' and then inserted one by one. The group row already exists by the time
                        ' they are written.
                        commandOracle.Dispose()

                        'Added delete children from the subtable EstimateLineRet for a qbxml before parsing children
                        'Including if the child is a member of a child group
                        DeleteChildGroupRecordFromDB("estimatelineret", lineItemData.TxnLineID)

                        ' Lines inside a group go into the same estimatelineret table as
                        ' standalone lines, with a copy of the same column mapping. A column added
                        ' to one mapping has to be added to the other, or grouped and ungrouped
                        ' lines will differ.
                        For Each lineItemData2 As EstimateLineRet In lineItemData.estimateLineRetList

                            ' The lists are reset for each nested line, since the group row or the
                            ' previous nested line left text in them.
                            sColumns = ""
                            sValues = ""
                            ' Nested lines go to the same table as standalone lines; only the
                            ' source list differs.
                            sSql = "INSERT INTO estimatelineret ( "

                            ' Each nested line gets its own new command.
                            commandOracle = New OracleClient.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' Nested lines also rely on TxnLineID being present as the first
                                ' column.
                                If lineItemData2.TxnLineID = "" Then
                                Else
                                    ' This is the nested line's own TxnLineID, not the group's.
                                    .Parameters.Add(New OracleClient.OracleParameter("TxnLineID", lineItemData2.TxnLineID))
                                    sColumns &= "TxnLineID"
                                    sValues &= ":TxnLineID"
                                End If

                                ' ItemRef on a nested line is a pair, each half optional, as for
                                ' standalone lines.
                                If lineItemData2.ItemRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("ItemRef_ListID", lineItemData2.ItemRef_ListID))
                                    sColumns &= ",ItemRef_ListID"
                                    sValues &= ",:ItemRef_ListID"
                                End If

                                If lineItemData2.ItemRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("ItemRef_FullName", lineItemData2.ItemRef_FullName))
                                    sColumns &= ",ItemRef_FullName"
                                    sValues &= ",:ItemRef_FullName"
                                End If

                                If lineItemData2.Desc = "" Then
                                Else
                                    ' The nested line's Desc maps to Description, the same as
                                    ' standalone lines.
                                    .Parameters.Add(New OracleClient.OracleParameter("Description", lineItemData2.Desc))
                                    sColumns &= ",Description"
                                    sValues &= ",:Description"
                                End If

                                ' Quantity uses the same culture-based decimal parse, and a
                                ' failure ends this estimate's group work at this line.
                                If lineItemData2.Quantity = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("Quantity", Convert.ToDecimal(lineItemData2.Quantity)))
                                    sColumns &= ",Quantity"
                                    sValues &= ",:Quantity"
                                End If

                                If lineItemData2.UnitOfMeasure = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("UnitOfMeasure", lineItemData2.UnitOfMeasure))
                                    sColumns &= ",UnitOfMeasure"
                                    sValues &= ",:UnitOfMeasure"
                                End If

                                If lineItemData2.OverrideUOMSetRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_ListID", lineItemData2.OverrideUOMSetRef_ListID))
                                    sColumns &= ",OverrideUOMSetRef_ListID"
                                    sValues &= ",:OverrideUOMSetRef_ListID"
                                End If

                                If lineItemData2.OverrideUOMSetRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("OverrideUOMSetRef_FullName", lineItemData2.OverrideUOMSetRef_FullName))
                                    sColumns &= ",OverrideUOMSetRef_FullName"
                                    sValues &= ",:OverrideUOMSetRef_FullName"
                                End If

                                ' Rate is parsed on its own and is not combined with Quantity.
                                If lineItemData2.Rate = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("Rate", Convert.ToDecimal(lineItemData2.Rate)))
                                    sColumns &= ",Rate"
                                    sValues &= ",:Rate"
                                End If

                                If lineItemData2.RatePercent = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("RatePercent", Convert.ToDecimal(lineItemData2.RatePercent)))
                                    sColumns &= ",RatePercent"
                                    sValues &= ",:RatePercent"
                                End If

                                If lineItemData2.ClassRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("ClassRef_ListID", lineItemData2.ClassRef_ListID))
                                    sColumns &= ",ClassRef_ListID"
                                    sValues &= ",:ClassRef_ListID"
                                End If

                                If lineItemData2.ClassRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("ClassRef_FullName", lineItemData2.ClassRef_FullName))
                                    sColumns &= ",ClassRef_FullName"
                                    sValues &= ",:ClassRef_FullName"
                                End If

                                ' Amount is stored as sent. This code does not check it against
                                ' the group's TotalAmount.
                                If lineItemData2.Amount = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("Amount", Convert.ToDecimal(lineItemData2.Amount)))
                                    sColumns &= ",Amount"
                                    sValues &= ",:Amount"
                                End If

                                If lineItemData2.TaxAmount = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("TaxAmount", Convert.ToDecimal(lineItemData2.TaxAmount)))
                                    sColumns &= ",TaxAmount"
                                    sValues &= ",:TaxAmount"
                                End If

                                If lineItemData2.InvSiteRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("InvSiteRef_ListID", lineItemData2.InvSiteRef_ListID))
                                    sColumns &= ",InvSiteRef_ListID"
                                    sValues &= ",:InvSiteRef_ListID"
                                End If

                                If lineItemData2.InvSiteRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("InvSiteRef_FullName", lineItemData2.InvSiteRef_FullName))
                                    sColumns &= ",InvSiteRef_FullName"
                                    sValues &= ",:InvSiteRef_FullName"
                                End If

                                If lineItemData2.InvSiteLocRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("InvSiteLocRef_ListID", lineItemData2.InvSiteLocRef_ListID))
                                    sColumns &= ",InvSiteLocRef_ListID"
                                    sValues &= ",:InvSiteLocRef_ListID"
                                End If

                                If lineItemData2.InvSiteLocRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("InvSiteLocRef_FullName", lineItemData2.InvSiteLocRef_FullName))
                                    sColumns &= ",InvSiteLocRef_FullName"
                                    sValues &= ",:InvSiteLocRef_FullName"
                                End If

                                If lineItemData2.SalesTaxCodeRef_ListID = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("SalesTaxCodeRef_ListID", lineItemData2.SalesTaxCodeRef_ListID))
                                    sColumns &= ",SalesTaxCodeRef_ListID"
                                    sValues &= ",:SalesTaxCodeRef_ListID"
                                End If

                                If lineItemData2.SalesTaxCodeRef_FullName = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("SalesTaxCodeRef_FullName", lineItemData2.SalesTaxCodeRef_FullName))
                                    sColumns &= ",SalesTaxCodeRef_FullName"
                                    sValues &= ",:SalesTaxCodeRef_FullName"
                                End If

                                ' The markup values use the same decimal parse as in the
                                ' standalone line mapping.
                                If lineItemData2.MarkupRate = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("MarkupRate", Convert.ToDecimal(lineItemData2.MarkupRate)))
                                    sColumns &= ",MarkupRate"
                                    sValues &= ",:MarkupRate"
                                End If

                                If lineItemData2.MarkupRatePercent = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("MarkupRatePercent", Convert.ToDecimal(lineItemData2.MarkupRatePercent)))
                                    sColumns &= ",MarkupRatePercent"
                                    sValues &= ",:MarkupRatePercent"
                                End If

                                ' Other1 and Other2 on nested lines are free text, as on
                                ' standalone lines.
                                If lineItemData2.Other1 = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("Other1", lineItemData2.Other1))
                                    sColumns &= ",Other1"
                                    sValues &= ",:Other1"
                                End If

                                If lineItemData2.Other2 = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("Other2", lineItemData2.Other2))
                                    sColumns &= ",Other2"
                                    sValues &= ",:Other2"
                                End If

                                ' Nested line custom fields are always listed, with DBNull for
                                ' empty input.
                                If lineItemData2.CustomField1 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField1", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField1", lineItemData2.CustomField1))

                                End If
                                ' Appended on both branches, so every nested line row lists all
                                ' fifteen custom field columns.
                                sColumns &= ",CustomField1"
                                sValues &= ",:CustomField1"

                                If lineItemData2.CustomField2 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField2", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField2", lineItemData2.CustomField2))

                                End If
                                sColumns &= ",CustomField2"
                                sValues &= ",:CustomField2"

                                If lineItemData2.CustomField3 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField3", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField3", lineItemData2.CustomField3))

                                End If
                                sColumns &= ",CustomField3"
                                sValues &= ",:CustomField3"

                                If lineItemData2.CustomField4 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField4", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField4", lineItemData2.CustomField4))

                                End If
                                sColumns &= ",CustomField4"
                                sValues &= ",:CustomField4"

                                If lineItemData2.CustomField5 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField5", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField5", lineItemData2.CustomField5))

                                End If
                                sColumns &= ",CustomField5"
                                sValues &= ",:CustomField5"

                                If lineItemData2.CustomField6 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField6", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField6", lineItemData2.CustomField6))

                                End If
                                sColumns &= ",CustomField6"
                                sValues &= ",:CustomField6"

                                If lineItemData2.CustomField7 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField7", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField7", lineItemData2.CustomField7))

                                End If
                                sColumns &= ",CustomField7"
                                sValues &= ",:CustomField7"

                                If lineItemData2.CustomField8 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField8", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField8", lineItemData2.CustomField8))

                                End If
                                sColumns &= ",CustomField8"
                                sValues &= ",:CustomField8"

                                If lineItemData2.CustomField9 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField9", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField9", lineItemData2.CustomField9))

                                End If
                                sColumns &= ",CustomField9"
                                sValues &= ",:CustomField9"

                                If lineItemData2.CustomField10 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField10", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField10", lineItemData2.CustomField10))

                                End If
                                sColumns &= ",CustomField10"
                                sValues &= ",:CustomField10"

                                If lineItemData2.CustomField11 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField11", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField11", lineItemData2.CustomField11))

                                End If
                                sColumns &= ",CustomField11"
                                sValues &= ",:CustomField11"

                                If lineItemData2.CustomField12 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField12", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField12", lineItemData2.CustomField12))

                                End If
                                sColumns &= ",CustomField12"
                                sValues &= ",:CustomField12"

                                If lineItemData2.CustomField13 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField13", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField13", lineItemData2.CustomField13))

                                End If
                                sColumns &= ",CustomField13"
                                sValues &= ",:CustomField13"

                                If lineItemData2.CustomField14 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField14", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField14", lineItemData2.CustomField14))

                                End If
                                sColumns &= ",CustomField14"
                                sValues &= ",:CustomField14"

                                If lineItemData2.CustomField15 = "" Then
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField15", Convert.DBNull))
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("CustomField15", lineItemData2.CustomField15))

                                End If
                                sColumns &= ",CustomField15"
                                sValues &= ",:CustomField15"

                                If lineItemData2.PARENT_IDKEY = "" Then
                                Else
                                    ' PARENT_IDKEY is copied from the nested line as given.
                                    .Parameters.Add(New OracleClient.OracleParameter("PARENT_IDKEY", lineItemData2.PARENT_IDKEY))
                                    sColumns &= ",PARENT_IDKEY"
                                    sValues &= ",:PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is read from the nested line itself. This code
                                ' does not fill it from the group's TxnLineID.
                                If lineItemData2.GroupPARENT_IDKEY = "" Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("GroupPARENT_IDKEY", lineItemData2.GroupPARENT_IDKEY))
                                    sColumns &= ",GroupPARENT_IDKEY"
                                    sValues &= ",:GroupPARENT_IDKEY"
                                End If

                                ' The nested line's own SeqNum is written, following the same -1
                                ' rule as standalone lines.
                                If lineItemData2.SeqNum = -1 Then
                                Else
                                    .Parameters.Add(New OracleClient.OracleParameter("SeqNum", lineItemData2.SeqNum.ToString))
                                    sColumns &= ",SeqNum"
                                    sValues &= ",:SeqNum"
                                End If


                                ' The nested line's statement has the same shape as a standalone
                                ' line's, because the column mapping is the same.
                                sSql &= sColumns & " ) VALUES ( " & sValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSql

                            End With

                            ' A failure here skips the remaining nested lines and all later groups
                            ' of this estimate. The group row and the lines already written stay.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next


                    Next


                    ' Raised once after all groups and their nested lines for this estimate are
                    ' written.
                    RaiseEvent ChildTableEvent("")

                Catch ex As Exception
                    ' This Catch also covers nested line inserts, so a logged INSERT INTO
                    ' estimatelineret here may come from a line inside a group.
                    glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oEstimate.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)

                    ' tell us what went wrong
                    NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    ' Continue For moves to the next estimate's groups. Groups already written for
                    ' earlier estimates remain.
                    Continue For

                End Try
            End If
        Next


    End Sub

End Class
