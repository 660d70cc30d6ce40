' Writes a batch of sales orders into Oracle and, when sub-table population is on, rewrites each
' order's linked transactions, lines and line groups. A first pass counts each order's TxnID in
' salesorder. It runs an UPDATE when the count is above zero and an INSERT otherwise, building the
' SQL text and the parameter list together from the record's non-empty string properties. Three
' later passes walk the same list for the child tables and use totals gathered in the first pass
' for progress events. All passes share oConnOracle, the commandOracle field and the gCancel flag.
' Each order's work has its own Try, so a failure is logged and the batch goes on.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Oracle.ManagedDataAccess.Client
Imports SDKDB10
Imports System.Net.Mail
Imports Enumerations
Imports System.ComponentModel

Partial Public Class SalesOrders

#Region "Oracle Populate"
    ''' <summary>
    ''' Takes orders already read into memory and returns nothing. Its effects are the rows written,
    ''' the gRowsAdded and gRowsUpdated counters, the events raised, and the log and error entries.
    ''' The list is walked once for the parent rows. Only when gSupportSubTablesPopulate is set is
    ''' it walked three more times, in a fixed order: linked transactions, then lines, then line
    ''' groups with their nested lines. An empty list runs no SQL and raises no event, because every
    ''' step sits inside a For Each over it.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _salesOrderList As List(Of SalesOrder))
        ' Holds only the existence query text. Because of this, sqlstmt is still empty while the
        ' lookup runs, and a failure in the lookup logs an empty statement rather than the text of
        ' the select.
        Dim sqlSelect As String = ""
        ' Shared by every pass and reassigned for each statement. The Catch blocks put its current
        ' text into the log, so a logged error shows the statement in progress. That text can be
        ' only the opening words when a value failed to convert before the statement was finished,
        ' because the field and value lists are joined into it only at the end.
        Dim sqlstmt As String = ""
        ' Column list for the INSERT statements. It grows in step with sqlValues and with the
        ' parameter collection. Each included property appends its column name here, its
        ' placeholder to sqlValues and one OracleParameter. As a result, the nth column, the nth
        ' placeholder and the nth parameter always describe the same value, which the positional
        ' binding used below depends on.
        Dim sqlFields As String = ""
        ' Both lists are reset before each INSERT is built, in every pass, because the same two
        ' strings are reused for parent, linked, line, group and nested-line rows. Text left over
        ' from the previous row would otherwise be prefixed to the next statement's lists and
        ' produce extra columns.
        Dim sqlValues As String = ""
        ' Typed Object because ExecuteScalar returns Object, which makes the > 0 test further down
        ' a late-bound comparison on whatever numeric value the driver returned. It starts at 0,
        ' so the first order goes to the INSERT branch if the existence query is not run for it.
        Dim txnCount As Object = 0

        ' These three totals are summed over the orders whose parent row was written without an
        ' exception, because the additions sit at the end of the Try. Each becomes the second
        ' argument of ChildRecordEvent in the matching child pass. For example, three orders
        ' holding 2, 0 and 5 direct lines give soLineTotal = 7, and that 7 is reported as the
        ' total for every order in the lines pass.
        Dim linkedTotal As Long = 0
        Dim soLineTotal As Long = 0
        Dim soLineGroupTotal As Long = 0

        ' First pass: one parent row per order. The Try wraps a single order, so an exception
        ' raised by the existence query, by a Convert call or by the INSERT or UPDATE is logged.
        ' The loop then moves on to the next order instead of leaving the method.
        For Each aRecord In _salesOrderList
            Try
                ' Checked at the start of each order. Exit Sub leaves the whole method, so once
                ' cancellation is seen here none of the child passes run. Orders handled earlier
                ' in this loop keep the rows already written for them, because each statement was
                ' executed as soon as it was built.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Cleared before the lookup so that, if the existence query throws, the log line
                ' written by the Catch does not show the previous order's INSERT or UPDATE text as
                ' if it belonged to this order.
                sqlstmt = ""

                'check to see if we are appending and checking for ListID, TxnID or Customer FullName/ Invoice Number / etc.already in the database
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                ' The lookup runs when any of the three settings holds. VB's Or evaluates all
                ' three operands rather than stopping at the first true one, so every setting is
                ' read each time this test is reached.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Counts existing rows carrying this order's TxnID. A count of 0 sends the
                    ' order to the INSERT branch. Any count above zero, including more than one
                    ' matching row, sends it to the UPDATE, whose WHERE clause matches on the same
                    ' TxnID.
                    sqlSelect = "SELECT COUNT(*) FROM salesorder WHERE TxnID = :TxnID"

                    ' A new command is made for the lookup and disposed as soon as the count is
                    ' read. commandOracle is a field rather than a local, so the Catch can still
                    ' dispose whichever command was current when an exception was raised.
                    commandOracle = New OracleCommand(sqlSelect, oConnOracle)
                    ' With a single placeholder, binding by position and binding by name give the
                    ' same result. The value is the raw TxnID string from the record, the same
                    ' string the INSERT writes and the UPDATE matches on.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", aRecord.TxnID))
                    ' ExecuteScalar returns the first column of the first row, which for COUNT(*)
                    ' is the number of rows that already carry this TxnID.
                    txnCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()

                End If
                ' Chooses the branch. Zero matches inserts a new row, and a positive count updates
                ' the stored one. Each branch then builds its own command, statement text and
                ' parameter collection from scratch.
                If Not (txnCount > 0) Then

                    'do insert
                    sqlFields = ""
                    sqlValues = ""
                    ' Example: an order whose only non-empty properties are TxnID and RefNumber
                    ' yields "INSERT INTO salesorder (
                    ' TxnID,RefNumber,CustomField1,...,CustomField15 ) VALUES (
                    ' :TxnID,:RefNumber,:CustomField1,...,:CustomField15 )" with seventeen
                    ' parameters. The fifteen CustomField columns are included even when empty.
                    sqlstmt = "INSERT INTO salesorder ( "

#Region "Field Names"


                    ' A fresh command per INSERT keeps one order's parameters out of the next, so
                    ' the Clear call that follows acts on an empty collection.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TxnID is the only piece appended without a leading comma, so it has to
                        ' stay first in both lists. Every later column adds its own comma before
                        ' its name. Its value is the same key the existence query counted, which
                        ' ties the new row to later runs of that check.
                        If aRecord.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", aRecord.TxnID))
                            sqlFields = sqlFields & "TxnID"
                            sqlValues = sqlValues & ":TxnID"
                        End If
                        ' Empty properties are left out of the column list altogether, so the
                        ' database fills those columns as it does for any column an INSERT omits.
                        ' Timestamps are converted with Convert.ToDateTime, which reads the text
                        ' with the current culture and throws FormatException on text it cannot
                        ' parse. That sends the whole order to the Catch, and nothing of it is
                        ' inserted.
                        If aRecord.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(aRecord.TimeCreated)))
                            sqlFields = sqlFields & ",TimeCreated"
                            sqlValues = sqlValues & ",:TimeCreated"
                        End If
                        If aRecord.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(aRecord.TimeModified)))
                            sqlFields = sqlFields & ",TimeModified"
                            sqlValues = sqlValues & ",:TimeModified"
                        End If
                        ' EditSequence and TxnNumber go in as the raw strings, unlike the date and
                        ' amount fields, so any conversion to the column's type is left to the
                        ' database when the statement runs.
                        If aRecord.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", aRecord.EditSequence))
                            sqlFields = sqlFields & ",EditSequence"
                            sqlValues = sqlValues & ",:EditSequence"
                        End If
                        If aRecord.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", aRecord.TxnNumber))
                            sqlFields = sqlFields & ",TxnNumber"
                            sqlValues = sqlValues & ",:TxnNumber"
                        End If
                        ' Each reference is stored as a ListID and FullName pair. The two halves
                        ' are tested separately, so a record with only one of them set writes only
                        ' that column, and the other keeps whatever the INSERT leaves there.
                        If aRecord.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", aRecord.CustomerRef_ListID))
                            sqlFields = sqlFields & ",CustomerRef_ListID"
                            sqlValues = sqlValues & ",:CustomerRef_ListID"
                        End If
                        If aRecord.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", aRecord.CustomerRef_FullName))
                            sqlFields = sqlFields & ",CustomerRef_FullName"
                            sqlValues = sqlValues & ",:CustomerRef_FullName"
                        End If
                        If aRecord.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", aRecord.ClassRef_ListID))
                            sqlFields = sqlFields & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",:ClassRef_ListID"
                        End If
                        If aRecord.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", aRecord.ClassRef_FullName))
                            sqlFields = sqlFields & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",:ClassRef_FullName"
                        End If
                        If aRecord.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", aRecord.TemplateRef_ListID))
                            sqlFields = sqlFields & ",TemplateRef_ListID"
                            sqlValues = sqlValues & ",:TemplateRef_ListID"
                        End If
                        If aRecord.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", aRecord.TemplateRef_FullName))
                            sqlFields = sqlFields & ",TemplateRef_FullName"
                            sqlValues = sqlValues & ",:TemplateRef_FullName"
                        End If
                        ' TxnDate is bound as a DateTime like the timestamps, so its text must be
                        ' readable by Convert.ToDateTime under the current culture. Otherwise this
                        ' order ends in the Catch before any statement for it is executed.
                        If aRecord.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(aRecord.TxnDate)))
                            sqlFields = sqlFields & ",TxnDate"
                            sqlValues = sqlValues & ",:TxnDate"
                        End If
                        ' RefNumber stays text, so values with leading zeros or letters are
                        ' written exactly as they arrive.
                        If aRecord.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", aRecord.RefNumber))
                            sqlFields = sqlFields & ",RefNumber"
                            sqlValues = sqlValues & ",:RefNumber"
                        End If
                        ' The bill address is spread over ten columns with the BillAddress_
                        ' prefix, and each is included only when non-empty. An address with two
                        ' lines and a city therefore adds exactly three columns, three
                        ' placeholders and three parameters to the statement.
                        If aRecord.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", aRecord.BillAddress_Addr1))
                            sqlFields = sqlFields & ",BillAddress_Addr1"
                            sqlValues = sqlValues & ",:BillAddress_Addr1"
                        End If
                        If aRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", aRecord.BillAddress_Addr2))
                            sqlFields = sqlFields & ",BillAddress_Addr2"
                            sqlValues = sqlValues & ",:BillAddress_Addr2"
                        End If
                        If aRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", aRecord.BillAddress_Addr3))
                            sqlFields = sqlFields & ",BillAddress_Addr3"
                            sqlValues = sqlValues & ",:BillAddress_Addr3"
                        End If
                        If aRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", aRecord.BillAddress_Addr4))
                            sqlFields = sqlFields & ",BillAddress_Addr4"
                            sqlValues = sqlValues & ",:BillAddress_Addr4"
                        End If
                        If aRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", aRecord.BillAddress_Addr5))
                            sqlFields = sqlFields & ",BillAddress_Addr5"
                            sqlValues = sqlValues & ",:BillAddress_Addr5"
                        End If
                        If aRecord.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", aRecord.BillAddress_City))
                            sqlFields = sqlFields & ",BillAddress_City"
                            sqlValues = sqlValues & ",:BillAddress_City"
                        End If
                        If aRecord.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", aRecord.BillAddress_State))
                            sqlFields = sqlFields & ",BillAddress_State"
                            sqlValues = sqlValues & ",:BillAddress_State"
                        End If
                        If aRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", aRecord.BillAddress_PostalCode))
                            sqlFields = sqlFields & ",BillAddress_PostalCode"
                            sqlValues = sqlValues & ",:BillAddress_PostalCode"
                        End If
                        If aRecord.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", aRecord.BillAddress_Country))
                            sqlFields = sqlFields & ",BillAddress_Country"
                            sqlValues = sqlValues & ",:BillAddress_Country"
                        End If
                        If aRecord.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", aRecord.BillAddress_Note))
                            sqlFields = sqlFields & ",BillAddress_Note"
                            sqlValues = sqlValues & ",:BillAddress_Note"
                        End If

                        ' The ship address repeats the bill address layout with the ShipAddress_
                        ' prefix. The prefixes keep every :name placeholder distinct within the
                        ' statement, although binding here is by position.
                        If aRecord.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", aRecord.ShipAddress_Addr1))
                            sqlFields = sqlFields & ",ShipAddress_Addr1"
                            sqlValues = sqlValues & ",:ShipAddress_Addr1"
                        End If
                        If aRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", aRecord.ShipAddress_Addr2))
                            sqlFields = sqlFields & ",ShipAddress_Addr2"
                            sqlValues = sqlValues & ",:ShipAddress_Addr2"
                        End If
                        If aRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", aRecord.ShipAddress_Addr3))
                            sqlFields = sqlFields & ",ShipAddress_Addr3"
                            sqlValues = sqlValues & ",:ShipAddress_Addr3"
                        End If
                        If aRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", aRecord.ShipAddress_Addr4))
                            sqlFields = sqlFields & ",ShipAddress_Addr4"
                            sqlValues = sqlValues & ",:ShipAddress_Addr4"
                        End If
                        If aRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", aRecord.ShipAddress_Addr5))
                            sqlFields = sqlFields & ",ShipAddress_Addr5"
                            sqlValues = sqlValues & ",:ShipAddress_Addr5"
                        End If
                        If aRecord.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", aRecord.ShipAddress_City))
                            sqlFields = sqlFields & ",ShipAddress_City"
                            sqlValues = sqlValues & ",:ShipAddress_City"
                        End If
                        If aRecord.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", aRecord.ShipAddress_State))
                            sqlFields = sqlFields & ",ShipAddress_State"
                            sqlValues = sqlValues & ",:ShipAddress_State"
                        End If
                        If aRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", aRecord.ShipAddress_PostalCode))
                            sqlFields = sqlFields & ",ShipAddress_PostalCode"
                            sqlValues = sqlValues & ",:ShipAddress_PostalCode"
                        End If
                        If aRecord.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", aRecord.ShipAddress_Country))
                            sqlFields = sqlFields & ",ShipAddress_Country"
                            sqlValues = sqlValues & ",:ShipAddress_Country"
                        End If
                        If aRecord.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", aRecord.ShipAddress_Note))
                            sqlFields = sqlFields & ",ShipAddress_Note"
                            sqlValues = sqlValues & ",:ShipAddress_Note"
                        End If

                        ' PONumber is optional in the INSERT, like the other text fields. Only the
                        ' UPDATE branch writes it when it is empty.
                        If aRecord.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", aRecord.PONumber))
                            sqlFields = sqlFields & ",PONumber"
                            sqlValues = sqlValues & ",:PONumber"
                        End If
                        ' The terms, sales rep and ship method references follow the same separate
                        ' ListID and FullName tests as the customer, class and template
                        ' references.
                        If aRecord.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", aRecord.TermsRef_ListID))
                            sqlFields = sqlFields & ",TermsRef_ListID"
                            sqlValues = sqlValues & ",:TermsRef_ListID"
                        End If
                        If aRecord.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", aRecord.TermsRef_FullName))
                            sqlFields = sqlFields & ",TermsRef_FullName"
                            sqlValues = sqlValues & ",:TermsRef_FullName"
                        End If
                        ' DueDate and, further on, ShipDate are converted to DateTime the same way
                        ' as TxnDate, so both need text the current culture can parse.
                        If aRecord.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(aRecord.DueDate)))
                            sqlFields = sqlFields & ",DueDate"
                            sqlValues = sqlValues & ",:DueDate"
                        End If
                        If aRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", aRecord.SalesRepRef_ListID))
                            sqlFields = sqlFields & ",SalesRepRef_ListID"
                            sqlValues = sqlValues & ",:SalesRepRef_ListID"
                        End If
                        If aRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", aRecord.SalesRepRef_FullName))
                            sqlFields = sqlFields & ",SalesRepRef_FullName"
                            sqlValues = sqlValues & ",:SalesRepRef_FullName"
                        End If
                        ' FOB is free text and is written unchanged when present.
                        If aRecord.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", aRecord.FOB))
                            sqlFields = sqlFields & ",FOB"
                            sqlValues = sqlValues & ",:FOB"
                        End If
                        If aRecord.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(aRecord.ShipDate)))
                            sqlFields = sqlFields & ",ShipDate"
                            sqlValues = sqlValues & ",:ShipDate"
                        End If
                        If aRecord.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", aRecord.ShipMethodRef_ListID))
                            sqlFields = sqlFields & ",ShipMethodRef_ListID"
                            sqlValues = sqlValues & ",:ShipMethodRef_ListID"
                        End If
                        If aRecord.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", aRecord.ShipMethodRef_FullName))
                            sqlFields = sqlFields & ",ShipMethodRef_FullName"
                            sqlValues = sqlValues & ",:ShipMethodRef_FullName"
                        End If
                        ' Money and rate fields are parsed with Convert.ToDecimal using the
                        ' current culture. For example, "1234.50" becomes 1234.50 where the
                        ' decimal separator is a period, while text such as "abc" throws and sends
                        ' the order to the Catch. Binding a Decimal passes a number to the driver
                        ' rather than text.
                        If aRecord.Subtotal <> "" Then
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(aRecord.Subtotal)))
                            sqlFields = sqlFields & ",Subtotal"
                            sqlValues = sqlValues & ",:Subtotal"
                        End If

                        If aRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", aRecord.ItemSalesTaxRef_ListID))
                            sqlFields = sqlFields & ",ItemSalesTaxRef_ListID"
                            sqlValues = sqlValues & ",:ItemSalesTaxRef_ListID"
                        End If
                        If aRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", aRecord.ItemSalesTaxRef_FullName))
                            sqlFields = sqlFields & ",ItemSalesTaxRef_FullName"
                            sqlValues = sqlValues & ",:ItemSalesTaxRef_FullName"
                        End If
                        ' The percentage is bound exactly as parsed, with no scaling, so "7.5" is
                        ' written as 7.5 and not as 0.075.
                        If aRecord.SalesTaxPercentage <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(aRecord.SalesTaxPercentage)))
                            sqlFields = sqlFields & ",SalesTaxPercentage"
                            sqlValues = sqlValues & ",:SalesTaxPercentage"
                        End If
                        ' SalesTaxTotal and TotalAmount are written as given. Nothing here
                        ' recomputes them from Subtotal and the percentage.
                        If aRecord.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(aRecord.SalesTaxTotal)))
                            sqlFields = sqlFields & ",SalesTaxTotal"
                            sqlValues = sqlValues & ",:SalesTaxTotal"
                        End If
                        If aRecord.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(aRecord.TotalAmount)))
                            sqlFields = sqlFields & ",TotalAmount"
                            sqlValues = sqlValues & ",:TotalAmount"
                        End If
                        ' The currency reference pair comes first, then ExchangeRate and
                        ' TotalAmountInHomeCurrency as decimals. Each is tested on its own, so a
                        ' rate can be written without a home-currency total, or the reverse.
                        If aRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", aRecord.CurrencyRef_ListID))
                            sqlFields = sqlFields & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",:CurrencyRef_ListID"
                        End If
                        If aRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", aRecord.CurrencyRef_FullName))
                            sqlFields = sqlFields & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",:CurrencyRef_FullName"
                        End If
                        If aRecord.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(aRecord.ExchangeRate)))
                            sqlFields = sqlFields & ",ExchangeRate"
                            sqlValues = sqlValues & ",:ExchangeRate"
                        End If
                        If aRecord.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(aRecord.TotalAmountInHomeCurrency)))
                            sqlFields = sqlFields & ",TotalAmountInHomeCurrency"
                            sqlValues = sqlValues & ",:TotalAmountInHomeCurrency"
                        End If
                        ' Flag properties such as IsManuallyClosed, IsFullyInvoiced,
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are bound as their string
                        ' values and are not converted to Boolean. The group pass handles
                        ' IsPrintItemsInGroup differently.
                        If aRecord.IsManuallyClosed <> "" Then
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", aRecord.IsManuallyClosed))
                            sqlFields = sqlFields & ",IsManuallyClosed"
                            sqlValues = sqlValues & ",:IsManuallyClosed"
                        End If
                        If aRecord.IsFullyInvoiced <> "" Then
                            .Parameters.Add(New OracleParameter("IsFullyInvoiced", aRecord.IsFullyInvoiced))
                            sqlFields = sqlFields & ",IsFullyInvoiced"
                            sqlValues = sqlValues & ",:IsFullyInvoiced"
                        End If
                        ' Memo is written as given when present. Its length is not checked here,
                        ' so any limit comes from the column.
                        If aRecord.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", aRecord.Memo))
                            sqlFields = sqlFields & ",Memo"
                            sqlValues = sqlValues & ",:Memo"
                        End If
                        If aRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", aRecord.CustomerMsgRef_ListID))
                            sqlFields = sqlFields & ",CustomerMsgRef_ListID"
                            sqlValues = sqlValues & ",:CustomerMsgRef_ListID"
                        End If
                        If aRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", aRecord.CustomerMsgRef_FullName))
                            sqlFields = sqlFields & ",CustomerMsgRef_FullName"
                            sqlValues = sqlValues & ",:CustomerMsgRef_FullName"
                        End If
                        If aRecord.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", aRecord.IsToBePrinted))
                            sqlFields = sqlFields & ",IsToBePrinted"
                            sqlValues = sqlValues & ",:IsToBePrinted"
                        End If
                        If aRecord.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", aRecord.IsToBeEmailed))
                            sqlFields = sqlFields & ",IsToBeEmailed"
                            sqlValues = sqlValues & ",:IsToBeEmailed"
                        End If
                        If aRecord.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", aRecord.IsTaxIncluded))
                            sqlFields = sqlFields & ",IsTaxIncluded"
                            sqlValues = sqlValues & ",:IsTaxIncluded"
                        End If
                        ' The customer sales tax code pair follows the same ListID and FullName
                        ' pattern as the other references.
                        If aRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", aRecord.CustSalesTaxCodeRef_ListID))
                            sqlFields = sqlFields & ",CustSalesTaxCodeRef_ListID"
                            sqlValues = sqlValues & ",:CustSalesTaxCodeRef_ListID"
                        End If
                        If aRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", aRecord.CustSalesTaxCodeRef_FullName))
                            sqlFields = sqlFields & ",CustSalesTaxCodeRef_FullName"
                            sqlValues = sqlValues & ",:CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other and ExternalGUID are passed through as text, with no parsing of
                        ' the GUID.
                        If aRecord.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", aRecord.Other))
                            sqlFields = sqlFields & ",Other"
                            sqlValues = sqlValues & ",:Other"
                        End If
                        If aRecord.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", aRecord.ExternalGUID))
                            sqlFields = sqlFields & ",ExternalGUID"
                            sqlValues = sqlValues & ",:ExternalGUID"
                        End If
                        ' Example: with only CustomField3 set to "Blue", all fifteen CustomField
                        ' columns still appear. CustomField3 is bound to "Blue" and the other
                        ' fourteen to DBNull, so this part of the column list has the same length
                        ' for every order.
                        If aRecord.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", aRecord.CustomField1))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField1"
                        sqlValues = sqlValues & ",:CustomField1"
                        If aRecord.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", aRecord.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField2"
                        sqlValues = sqlValues & ",:CustomField2"
                        If aRecord.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", aRecord.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField3"
                        sqlValues = sqlValues & ",:CustomField3"
                        If aRecord.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", aRecord.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField4"
                        sqlValues = sqlValues & ",:CustomField4"
                        If aRecord.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", aRecord.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField5"
                        sqlValues = sqlValues & ",:CustomField5"
                        If aRecord.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", aRecord.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField6"
                        sqlValues = sqlValues & ",:CustomField6"
                        If aRecord.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", aRecord.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField7"
                        sqlValues = sqlValues & ",:CustomField7"
                        If aRecord.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", aRecord.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField8"
                        sqlValues = sqlValues & ",:CustomField8"
                        If aRecord.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", aRecord.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField9"
                        sqlValues = sqlValues & ",:CustomField9"
                        If aRecord.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", aRecord.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField10"
                        sqlValues = sqlValues & ",:CustomField10"
                        If aRecord.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", aRecord.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField11"
                        sqlValues = sqlValues & ",:CustomField11"
                        If aRecord.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", aRecord.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField12"
                        sqlValues = sqlValues & ",:CustomField12"
                        If aRecord.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", aRecord.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField13"
                        sqlValues = sqlValues & ",:CustomField13"
                        If aRecord.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", aRecord.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField14"
                        sqlValues = sqlValues & ",:CustomField14"
                        If aRecord.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", aRecord.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull)) 'the field has to be here for sql field order
                        End If
                        sqlFields = sqlFields & ",CustomField15"
                        sqlValues = sqlValues & ",:CustomField15"
                        ' UserData is the last optional column. It is added only when non-empty,
                        ' after the fifteen fixed custom columns, so it never shifts their
                        ' positions.
                        If aRecord.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", aRecord.UserData))
                            sqlFields = sqlFields & ",UserData"
                            sqlValues = sqlValues & ",:UserData"
                        End If
#End Region

                        ' The field and value lists are joined into the final statement only here,
                        ' after every Add call, so the text and the parameter collection are
                        ' complete at the same moment. An exception before this point leaves
                        ' sqlstmt as just the opening words for the log.
                        sqlstmt = sqlstmt & sqlFields & " ) " & "VALUES ( " & sqlValues & " )"
                        ' OracleCommand binds by position unless BindByName is set, and it is not
                        ' set here. The parameters must therefore be in the same order as the
                        ' placeholders. Pairing each Add with its two appends keeps that order for
                        ' every combination of empty and filled fields.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt

                    End With
                    ' Runs the INSERT. If it throws, gRowsAdded is not incremented and the Catch
                    ' disposes this command.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counted only after ExecuteNonQuery returns, so the counter reflects rows the
                    ' database accepted.
                    gRowsAdded += 1
                Else

                    'do update
                    sqlstmt = "UPDATE salesorder Set "

                    ' A new command per UPDATE, for the same reason as in the INSERT branch: no
                    ' parameters carry over from the previous order.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

#Region "Field Names"

                        ' TimeCreated is the only SET piece written without a leading comma.
                        ' Every other piece starts with a comma and relies on this one coming
                        ' first; when TimeCreated is empty, the leading comma after "Set" is
                        ' removed before the WHERE is appended.
                        If aRecord.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(aRecord.TimeCreated)))
                            sqlstmt = sqlstmt & "TimeCreated=:TimeCreated"
                        End If
                        ' From here on, each SET piece starts with a comma, so the pieces can be
                        ' added in any combination. Only their relative order matters, because it
                        ' fixes the parameter positions.
                        If aRecord.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(aRecord.TimeModified)))
                            sqlstmt = sqlstmt & ",TimeModified=:TimeModified"
                        End If
                        If aRecord.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", aRecord.EditSequence))
                            sqlstmt = sqlstmt & ",EditSequence=:EditSequence"
                        End If
                        If aRecord.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", aRecord.TxnNumber))
                            sqlstmt = sqlstmt & ",TxnNumber=:TxnNumber"
                        End If
                        If aRecord.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", aRecord.CustomerRef_ListID))
                            sqlstmt = sqlstmt & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If aRecord.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", aRecord.CustomerRef_FullName))
                            sqlstmt = sqlstmt & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If aRecord.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", aRecord.ClassRef_ListID))
                            sqlstmt = sqlstmt & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If aRecord.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", aRecord.ClassRef_FullName))
                            sqlstmt = sqlstmt & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If aRecord.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", aRecord.TemplateRef_ListID))
                            sqlstmt = sqlstmt & ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If
                        If aRecord.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", aRecord.TemplateRef_FullName))
                            sqlstmt = sqlstmt & ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If
                        If aRecord.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(aRecord.TxnDate)))
                            sqlstmt = sqlstmt & ",TxnDate=:TxnDate"
                        End If
                        If aRecord.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", aRecord.RefNumber))
                            sqlstmt = sqlstmt & ",RefNumber=:RefNumber"
                        End If
                        ' Address columns are updated only when the source has a value. An address
                        ' line that is now empty keeps whatever text the stored row held before.
                        If aRecord.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", aRecord.BillAddress_Addr1))
                            sqlstmt = sqlstmt & ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        If aRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", aRecord.BillAddress_Addr2))
                            sqlstmt = sqlstmt & ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        If aRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", aRecord.BillAddress_Addr3))
                            sqlstmt = sqlstmt & ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        If aRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", aRecord.BillAddress_Addr4))
                            sqlstmt = sqlstmt & ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        If aRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", aRecord.BillAddress_Addr5))
                            sqlstmt = sqlstmt & ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        If aRecord.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", aRecord.BillAddress_City))
                            sqlstmt = sqlstmt & ",BillAddress_City=:BillAddress_City"
                        End If
                        If aRecord.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", aRecord.BillAddress_State))
                            sqlstmt = sqlstmt & ",BillAddress_State=:BillAddress_State"
                        End If
                        If aRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", aRecord.BillAddress_PostalCode))
                            sqlstmt = sqlstmt & ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        If aRecord.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", aRecord.BillAddress_Country))
                            sqlstmt = sqlstmt & ",BillAddress_Country=:BillAddress_Country"
                        End If
                        If aRecord.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", aRecord.BillAddress_Note))
                            sqlstmt = sqlstmt & ",BillAddress_Note=:BillAddress_Note"
                        End If
                        If aRecord.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", aRecord.ShipAddress_Addr1))
                            sqlstmt = sqlstmt & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If aRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", aRecord.ShipAddress_Addr2))
                            sqlstmt = sqlstmt & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If aRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", aRecord.ShipAddress_Addr3))
                            sqlstmt = sqlstmt & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If aRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", aRecord.ShipAddress_Addr4))
                            sqlstmt = sqlstmt & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        If aRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", aRecord.ShipAddress_Addr5))
                            sqlstmt = sqlstmt & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If aRecord.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", aRecord.ShipAddress_City))
                            sqlstmt = sqlstmt & ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If aRecord.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", aRecord.ShipAddress_State))
                            sqlstmt = sqlstmt & ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If aRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", aRecord.ShipAddress_PostalCode))
                            sqlstmt = sqlstmt & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        If aRecord.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", aRecord.ShipAddress_Country))
                            sqlstmt = sqlstmt & ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If aRecord.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", aRecord.ShipAddress_Note))
                            sqlstmt = sqlstmt & ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        ' PONumber is the only column written on every update, and an empty source
                        ' value stores null while other empty properties leave their columns
                        ' unchanged. Because it is always present, the SET list is never empty. An
                        ' order with only TxnID gives "UPDATE salesorder Set ,PONumber=:PONumber",
                        ' which the Replace below turns into a valid statement.
                        If aRecord.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", aRecord.PONumber))
                        Else
                            .Parameters.Add(New OracleParameter("PONumber", Convert.DBNull)) 'null this field
                        End If
                        sqlstmt = sqlstmt & ",PONumber=:PONumber"
                        If aRecord.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", aRecord.TermsRef_ListID))
                            sqlstmt = sqlstmt & ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If aRecord.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", aRecord.TermsRef_FullName))
                            sqlstmt = sqlstmt & ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        If aRecord.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(aRecord.DueDate)))
                            sqlstmt = sqlstmt & ",DueDate=:DueDate"
                        End If
                        If aRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", aRecord.SalesRepRef_ListID))
                            sqlstmt = sqlstmt & ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        If aRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", aRecord.SalesRepRef_FullName))
                            sqlstmt = sqlstmt & ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        If aRecord.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", aRecord.FOB))
                            sqlstmt = sqlstmt & ",FOB=:FOB"
                        End If
                        If aRecord.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(aRecord.ShipDate)))
                            sqlstmt = sqlstmt & ",ShipDate=:ShipDate"
                        End If
                        If aRecord.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", aRecord.ShipMethodRef_ListID))
                            sqlstmt = sqlstmt & ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If
                        If aRecord.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", aRecord.ShipMethodRef_FullName))
                            sqlstmt = sqlstmt & ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If
                        ' Amounts and rates are parsed with Convert.ToDecimal, as in the INSERT
                        ' branch. A parse failure leaves the stored row untouched, because the
                        ' UPDATE never runs.
                        If aRecord.Subtotal <> "" Then
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(aRecord.Subtotal)))
                            sqlstmt = sqlstmt & ",Subtotal=:Subtotal"
                        End If
                        If aRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", aRecord.ItemSalesTaxRef_ListID))
                            sqlstmt = sqlstmt & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If aRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", aRecord.ItemSalesTaxRef_FullName))
                            sqlstmt = sqlstmt & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If aRecord.SalesTaxPercentage <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(aRecord.SalesTaxPercentage)))
                            sqlstmt = sqlstmt & ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If
                        If aRecord.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(aRecord.SalesTaxTotal)))
                            sqlstmt = sqlstmt & ",SalesTaxTotal=:SalesTaxTotal"
                        End If
                        If aRecord.TotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(aRecord.TotalAmount)))
                            sqlstmt = sqlstmt & ",TotalAmount=:TotalAmount"
                        End If
                        If aRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", aRecord.CurrencyRef_ListID))
                            sqlstmt = sqlstmt & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If aRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", aRecord.CurrencyRef_FullName))
                            sqlstmt = sqlstmt & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If aRecord.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(aRecord.ExchangeRate)))
                            sqlstmt = sqlstmt & ",ExchangeRate=:ExchangeRate"
                        End If
                        If aRecord.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(aRecord.TotalAmountInHomeCurrency)))
                            sqlstmt = sqlstmt & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If
                        ' Flags are written as strings here too, matching what the INSERT branch
                        ' stores.
                        If aRecord.IsManuallyClosed <> "" Then
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", aRecord.IsManuallyClosed))
                            sqlstmt = sqlstmt & ",IsManuallyClosed=:IsManuallyClosed"
                        End If
                        If aRecord.IsFullyInvoiced <> "" Then
                            .Parameters.Add(New OracleParameter("IsFullyInvoiced", aRecord.IsFullyInvoiced))
                            sqlstmt = sqlstmt & ",IsFullyInvoiced=:IsFullyInvoiced"
                        End If
                        If aRecord.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", aRecord.Memo))
                            sqlstmt = sqlstmt & ",Memo=:Memo"
                        End If
                        If aRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", aRecord.CustomerMsgRef_ListID))
                            sqlstmt = sqlstmt & ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If
                        If aRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", aRecord.CustomerMsgRef_FullName))
                            sqlstmt = sqlstmt & ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If
                        If aRecord.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", aRecord.IsToBePrinted))
                            sqlstmt = sqlstmt & ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If aRecord.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", aRecord.IsToBeEmailed))
                            sqlstmt = sqlstmt & ",IsToBeEmailed=:IsToBeEmailed"
                        End If
                        If aRecord.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", aRecord.IsTaxIncluded))
                            sqlstmt = sqlstmt & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        If aRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", aRecord.CustSalesTaxCodeRef_ListID))
                            sqlstmt = sqlstmt & ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If
                        If aRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", aRecord.CustSalesTaxCodeRef_FullName))
                            sqlstmt = sqlstmt & ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If
                        If aRecord.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", aRecord.Other))
                            sqlstmt = sqlstmt & ",Other=:Other"
                        End If
                        If aRecord.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", aRecord.ExternalGUID))
                            sqlstmt = sqlstmt & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' Unlike the INSERT, the UPDATE sets custom fields only when they are
                        ' non-empty. An empty value never clears a stored custom field, and no
                        ' DBNull placeholders are needed to hold positions.
                        If aRecord.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", aRecord.CustomField1))
                            sqlstmt = sqlstmt & ",CustomField1=:CustomField1"
                        End If
                        If aRecord.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", aRecord.CustomField2))
                            sqlstmt = sqlstmt & ",CustomField2=:CustomField2"
                        End If
                        If aRecord.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", aRecord.CustomField3))
                            sqlstmt = sqlstmt & ",CustomField3=:CustomField3"
                        End If
                        If aRecord.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", aRecord.CustomField4))
                            sqlstmt = sqlstmt & ",CustomField4=:CustomField4"
                        End If
                        If aRecord.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", aRecord.CustomField5))
                            sqlstmt = sqlstmt & ",CustomField5=:CustomField5"
                        End If
                        If aRecord.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", aRecord.CustomField6))
                            sqlstmt = sqlstmt & ",CustomField6=:CustomField6"
                        End If
                        If aRecord.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", aRecord.CustomField7))
                            sqlstmt = sqlstmt & ",CustomField7=:CustomField7"
                        End If
                        If aRecord.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", aRecord.CustomField8))
                            sqlstmt = sqlstmt & ",CustomField8=:CustomField8"
                        End If
                        If aRecord.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", aRecord.CustomField9))
                            sqlstmt = sqlstmt & ",CustomField9=:CustomField9"
                        End If
                        If aRecord.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", aRecord.CustomField10))
                            sqlstmt = sqlstmt & ",CustomField10=:CustomField10"
                        End If
                        If aRecord.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", aRecord.CustomField11))
                            sqlstmt = sqlstmt & ",CustomField11=:CustomField11"
                        End If
                        If aRecord.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", aRecord.CustomField12))
                            sqlstmt = sqlstmt & ",CustomField12=:CustomField12"
                        End If
                        If aRecord.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", aRecord.CustomField13))
                            sqlstmt = sqlstmt & ",CustomField13=:CustomField13"
                        End If
                        If aRecord.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", aRecord.CustomField14))
                            sqlstmt = sqlstmt & ",CustomField14=:CustomField14"
                        End If
                        If aRecord.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", aRecord.CustomField15))
                            sqlstmt = sqlstmt & ",CustomField15=:CustomField15"
                        End If
                        ' UserData is written only when non-empty, so an empty source value
                        ' keeps the stored one. It sits before the WHERE parameter.
                        If aRecord.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", aRecord.UserData))
                            sqlstmt = sqlstmt & ",UserData=:UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, "UPDATE salesorder
                        ' Set ,TimeModified=:TimeModified" becomes "UPDATE salesorder Set
                        ' TimeModified=:TimeModified". The match is on the exact prefix, so the
                        ' "Set" spelling and spacing here must stay the same as where the
                        ' statement is started.
                        sqlstmt = sqlstmt.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' The TxnID parameter is added after all the SET parameters because its
                        ' placeholder comes last in the text, which positional binding requires.
                        If aRecord.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", aRecord.TxnID))
                            ' The row is matched on the same TxnID key that the existence
                            ' check counted. As an example, an order with TimeCreated,
                            ' TimeModified and RefNumber set and PONumber empty gives "UPDATE
                            ' salesorder Set
                            ' TimeCreated=:TimeCreated,TimeModified=:TimeModified,RefNumber=:RefNumber,PONumber=:PONumber
                            ' WHERE TxnID=:TxnID". That statement has five positional
                            ' parameters.
                            sqlstmt = sqlstmt & " WHERE TxnID=:TxnID"
                        End If
#End Region
                        ' Connection, type and text are set only after all parameters are added.
                        ' Nothing is sent to the database until ExecuteNonQuery.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlstmt
                    End With

                    ' Runs the UPDATE. The affected-row count it returns is not used, and
                    ' gRowsUpdated is incremented whenever the call returns without an exception.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsUpdated += 1
                End If

                ' Reports progress as the number of orders written so far against gtotalRecord.
                ' Orders that failed are not in the first number, so it can end below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' The child counts are added only after a successful parent write. The child
                ' passes read them as their progress totals.
                linkedTotal = linkedTotal + aRecord.linkedTxnList.Count
                soLineTotal = soLineTotal + aRecord.salesOrderLineRetList.Count
                soLineGroupTotal = soLineGroupTotal + aRecord.salesOrderLineGroupRetList.Count
            Catch exc As Exception
                ' Disposes whichever command was current, which may be the lookup, the INSERT or
                ' the UPDATE command.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line carries the order's TxnID, the statement text as far as it was
                ' built, and the exception message, which is enough to find the order and the
                ' column that failed.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & aRecord.TxnID & ". " & sqlstmt & " " & exc.Message, gMyName, False)
                ' The same failure is also passed to NewError with TableNameQB and the exception
                ' message, in addition to the log entry.
                NewError(TableNameQB, "Populating Oracle  db", exc.Message, "")
            End Try

        Next
        ' The child passes run only after every parent row has been attempted. They work one child
        ' table at a time across all orders: linked transactions first, then lines, then groups.
        If gSupportSubTablesPopulate Then
            ' Orders with no linked transactions are skipped entirely: no delete call, no events
            ' and no inserts for them.
            For Each aRecord In _salesOrderList
                If aRecord.linkedTxnList.Count > 0 Then
                    Try
                        ' Cancellation is checked once per order per child table, not per child
                        ' row. An order whose rows are being inserted is therefore finished before
                        ' the flag is seen.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Called with the child table name and the order's TxnID before any linked
                        ' row of this order is inserted, whether the parent row was inserted or
                        ' updated in the first pass.
                        DeleteChildRecordFromDB("linkedtxnret", aRecord.TxnID)
                        ' ChildTableEvent names the table being filled. It is raised again with an
                        ' empty string after this order's rows, but not when an exception ends the
                        ' order early.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' theCount restarts at zero for each order, while linkedTotal is the sum
                        ' over all orders from the first pass.
                        Dim theCount As Long = 0
                        For Each childRecord In aRecord.linkedTxnList
                            theCount = theCount + 1
                            ' CInt narrows the Long counters to Integer. A value beyond Integer's
                            ' range would throw OverflowException and end this order's linked rows
                            ' in the Catch.
                            RaiseEvent ChildRecordEvent(CInt(theCount), CInt(linkedTotal))
                            sqlFields = "" 'clear stuff used for add
                            sqlValues = ""  'clear stuff used for add
                            sqlstmt = "INSERT INTO linkedtxnret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' This TxnID is the linked transaction's own, not the order's. As
                                ' in the parent INSERT, it is the one piece without a leading
                                ' comma and must stay first.
                                If childRecord.TxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnID", childRecord.TxnID))
                                    sqlFields = sqlFields & "TxnID"
                                    sqlValues = sqlValues & ":TxnID"
                                End If
                                If childRecord.TxnType <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnType", childRecord.TxnType))
                                    sqlFields = sqlFields & ",TxnType"
                                    sqlValues = sqlValues & ",:TxnType"
                                End If
                                If childRecord.TxnDate <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(childRecord.TxnDate)))
                                    sqlFields = sqlFields & ",TxnDate"
                                    sqlValues = sqlValues & ",:TxnDate"
                                End If
                                If childRecord.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", childRecord.RefNumber))
                                    sqlFields = sqlFields & ",RefNumber"
                                    sqlValues = sqlValues & ",:RefNumber"
                                End If
                                If childRecord.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", childRecord.LinkType))
                                    sqlFields = sqlFields & ",LinkType"
                                    sqlValues = sqlValues & ",:LinkType"
                                End If
                                ' Amount is parsed with Convert.ToDecimal, and TxnDate above with
                                ' Convert.ToDateTime, both using the current culture, so
                                ' unreadable text ends this order's linked rows.
                                If childRecord.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(childRecord.Amount)))
                                    sqlFields = sqlFields & ",Amount"
                                    sqlValues = sqlValues & ",:Amount"
                                End If
                                ' PARENT_IDKEY comes from the child record itself. The code does
                                ' not fill it from aRecord.TxnID here, so it is written only when
                                ' the record already carries it.
                                If childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", childRecord.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' SeqNum is an integer property where -1 means no value. -1 leaves
                                ' the column out, and any other value, 0 included, is bound as its
                                ' decimal string, so SeqNum 3 binds "3".
                                If childRecord.SeqNum = -1 Then
                                Else
                                    .Parameters.Add(New OracleParameter("SeqNum", childRecord.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' Example: a linked transaction with TxnID, TxnType, Amount and
                                ' PARENT_IDKEY set and SeqNum 0 gives "INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :TxnID,:TxnType,:Amount,:PARENT_IDKEY,:SeqNum )". It has five
                                ' parameters, in that order.
                                sqlstmt = sqlstmt & sqlFields & " ) " & "VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlstmt
                            End With

                            ' Each child row is its own statement, so rows inserted before a
                            ' failing one stay in the table.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch exc As Exception
                        ' One Try covers all of an order's linked rows, so a failure abandons the
                        ' rest of them. The loop then continues with the next order, and its
                        ' cancellation check.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & aRecord.TxnID & ". " & sqlstmt & " " & exc.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", exc.Message, "")
                    End Try
                End If

            Next
            ' Lines pass. It runs only for orders with direct lines; lines nested inside groups
            ' are written by the group pass instead.
            For Each aRecord In _salesOrderList
                If aRecord.salesOrderLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Called with the line table and the order's TxnID before this order's
                        ' direct lines are inserted. It runs before the group pass, so the nested
                        ' lines that pass writes into the same table come after this call.
                        DeleteChildRecordFromDB("salesorderlineret", aRecord.TxnID)
                        RaiseEvent ChildTableEvent("SalesOrderLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        Dim theCount As Long = 0
                        For Each childRecord In aRecord.salesOrderLineRetList
                            theCount = theCount + 1
                            ' Progress is measured against soLineTotal, the count of direct lines
                            ' only. Nested group lines are not part of that total.
                            RaiseEvent ChildRecordEvent(CInt(theCount), CInt(soLineTotal))
                            sqlFields = "" 'clear stuff used for add
                            sqlValues = ""  'clear stuff used for add
                            sqlstmt = "INSERT INTO salesorderlineret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID is the first column and the only one without a leading
                                ' comma, so it has to stay first.
                                If childRecord.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", childRecord.TxnLineID))
                                    sqlFields = sqlFields & "TxnLineID"
                                    sqlValues = sqlValues & ":TxnLineID"
                                End If
                                If childRecord.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", childRecord.ItemRef_ListID))
                                    sqlFields = sqlFields & ",ItemRef_ListID"
                                    sqlValues = sqlValues & ",:ItemRef_ListID"
                                End If
                                If childRecord.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", childRecord.ItemRef_FullName))
                                    sqlFields = sqlFields & ",ItemRef_FullName"
                                    sqlValues = sqlValues & ",:ItemRef_FullName"
                                End If
                                ' The record's Desc property is written to the Description column
                                ' under a parameter of the same name. The column name and the
                                ' property name therefore differ.
                                If childRecord.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", childRecord.Desc))
                                    sqlFields = sqlFields & ",Description"
                                    sqlValues = sqlValues & ",:Description"
                                End If
                                ' Quantity, Rate, RatePercent, Amount and Invoiced are parsed as
                                ' decimals with the current culture. Each is tested separately, so
                                ' a line may carry Rate, RatePercent, both or neither.
                                If childRecord.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(childRecord.Quantity)))
                                    sqlFields = sqlFields & ",Quantity"
                                    sqlValues = sqlValues & ",:Quantity"
                                End If
                                If childRecord.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", childRecord.UnitOfMeasure))
                                    sqlFields = sqlFields & ",UnitOfMeasure"
                                    sqlValues = sqlValues & ",:UnitOfMeasure"
                                End If
                                ' The UOM set override pair and the class reference follow the
                                ' ListID and FullName pattern, and each half is included on its
                                ' own.
                                If childRecord.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", childRecord.OverrideUOMSetRef_ListID))
                                    sqlFields = sqlFields & ",OverrideUOMSetRef_ListID"
                                    sqlValues = sqlValues & ",:OverrideUOMSetRef_ListID"
                                End If
                                If childRecord.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", childRecord.OverrideUOMSetRef_FullName))
                                    sqlFields = sqlFields & ",OverrideUOMSetRef_FullName"
                                    sqlValues = sqlValues & ",:OverrideUOMSetRef_FullName"
                                End If
                                If childRecord.Rate <> "" Then
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(childRecord.Rate)))
                                    sqlFields = sqlFields & ",Rate"
                                    sqlValues = sqlValues & ",:Rate"
                                End If
                                If childRecord.RatePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(childRecord.RatePercent)))
                                    sqlFields = sqlFields & ",RatePercent"
                                    sqlValues = sqlValues & ",:RatePercent"
                                End If
                                If childRecord.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", childRecord.ClassRef_ListID))
                                    sqlFields = sqlFields & ",ClassRef_ListID"
                                    sqlValues = sqlValues & ",:ClassRef_ListID"
                                End If
                                If childRecord.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", childRecord.ClassRef_FullName))
                                    sqlFields = sqlFields & ",ClassRef_FullName"
                                    sqlValues = sqlValues & ",:ClassRef_FullName"
                                End If
                                If childRecord.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(childRecord.Amount)))
                                    sqlFields = sqlFields & ",Amount"
                                    sqlValues = sqlValues & ",:Amount"
                                End If
                                ' Inventory site and location references, then serial and lot
                                ' numbers, are plain text columns included only when non-empty.
                                If childRecord.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", childRecord.InvSiteRef_ListID))
                                    sqlFields = sqlFields & ",InvSiteRef_ListID"
                                    sqlValues = sqlValues & ",:InvSiteRef_ListID"
                                End If
                                If childRecord.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", childRecord.InvSiteRef_FullName))
                                    sqlFields = sqlFields & ",InvSiteRef_FullName"
                                    sqlValues = sqlValues & ",:InvSiteRef_FullName"
                                End If
                                If childRecord.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", childRecord.InvSiteLocRef_ListID))
                                    sqlFields = sqlFields & ",InvSiteLocRef_ListID"
                                    sqlValues = sqlValues & ",:InvSiteLocRef_ListID"
                                End If
                                If childRecord.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", childRecord.InvSiteLocRef_FullName))
                                    sqlFields = sqlFields & ",InvSiteLocRef_FullName"
                                    sqlValues = sqlValues & ",:InvSiteLocRef_FullName"
                                End If
                                If childRecord.SerialNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber", childRecord.SerialNumber))
                                    sqlFields = sqlFields & ",SerialNumber"
                                    sqlValues = sqlValues & ",:SerialNumber"
                                End If
                                If childRecord.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", childRecord.LotNumber))
                                    sqlFields = sqlFields & ",LotNumber"
                                    sqlValues = sqlValues & ",:LotNumber"
                                End If
                                If childRecord.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", childRecord.SalesTaxCodeRef_ListID))
                                    sqlFields = sqlFields & ",SalesTaxCodeRef_ListID"
                                    sqlValues = sqlValues & ",:SalesTaxCodeRef_ListID"
                                End If
                                If childRecord.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", childRecord.SalesTaxCodeRef_FullName))
                                    sqlFields = sqlFields & ",SalesTaxCodeRef_FullName"
                                    sqlValues = sqlValues & ",:SalesTaxCodeRef_FullName"
                                End If
                                ' Invoiced is converted to decimal, so it must hold numeric text.
                                ' IsManuallyClosed, just after it, is bound as its string.
                                If childRecord.Invoiced <> "" Then
                                    .Parameters.Add(New OracleParameter("Invoiced", Convert.ToDecimal(childRecord.Invoiced)))
                                    sqlFields = sqlFields & ",Invoiced"
                                    sqlValues = sqlValues & ",:Invoiced"
                                End If
                                If childRecord.IsManuallyClosed <> "" Then
                                    .Parameters.Add(New OracleParameter("IsManuallyClosed", childRecord.IsManuallyClosed))
                                    sqlFields = sqlFields & ",IsManuallyClosed"
                                    sqlValues = sqlValues & ",:IsManuallyClosed"
                                End If
                                ' Other1 and Other2 are passed through as text.
                                If childRecord.Other1 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other1", childRecord.Other1))
                                    sqlFields = sqlFields & ",Other1"
                                    sqlValues = sqlValues & ",:Other1"
                                End If
                                If childRecord.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", childRecord.Other2))
                                    sqlFields = sqlFields & ",Other2"
                                    sqlValues = sqlValues & ",:Other2"
                                End If
                                ' Example: a line with no custom values still gets all fifteen
                                ' CustomField columns, each bound to DBNull, so every line's
                                ' statement carries at least fifteen columns.
                                If childRecord.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", childRecord.CustomField1))

                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField1"
                                sqlValues = sqlValues & ",:CustomField1"
                                If childRecord.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", childRecord.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField2"
                                sqlValues = sqlValues & ",:CustomField2"
                                If childRecord.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", childRecord.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField3"
                                sqlValues = sqlValues & ",:CustomField3"
                                If childRecord.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", childRecord.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField4"
                                sqlValues = sqlValues & ",:CustomField4"
                                If childRecord.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", childRecord.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField5"
                                sqlValues = sqlValues & ",:CustomField5"
                                If childRecord.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", childRecord.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField6"
                                sqlValues = sqlValues & ",:CustomField6"
                                If childRecord.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", childRecord.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField7"
                                sqlValues = sqlValues & ",:CustomField7"
                                If childRecord.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", childRecord.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField8"
                                sqlValues = sqlValues & ",:CustomField8"
                                If childRecord.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", childRecord.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField9"
                                sqlValues = sqlValues & ",:CustomField9"
                                If childRecord.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", childRecord.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField10"
                                sqlValues = sqlValues & ",:CustomField10"
                                If childRecord.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", childRecord.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField11"
                                sqlValues = sqlValues & ",:CustomField11"
                                If childRecord.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", childRecord.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField12"
                                sqlValues = sqlValues & ",:CustomField12"
                                If childRecord.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", childRecord.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField13"
                                sqlValues = sqlValues & ",:CustomField13"
                                If childRecord.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", childRecord.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField14"
                                sqlValues = sqlValues & ",:CustomField14"
                                If childRecord.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", childRecord.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField15"
                                sqlValues = sqlValues & ",:CustomField15"
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are taken from the line
                                ' record as they are, and each is written only when non-empty.
                                If childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", childRecord.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                If childRecord.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", childRecord.GroupPARENT_IDKEY))
                                    sqlFields = sqlFields & ",GroupPARENT_IDKEY"
                                    sqlValues = sqlValues & ",:GroupPARENT_IDKEY"
                                End If
                                ' SeqNum follows the same -1 convention as the linked rows: -1
                                ' omits the column and any other value is bound as text.
                                If childRecord.SeqNum = -1 Then
                                Else
                                    .Parameters.Add(New OracleParameter("SeqNum", childRecord.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' Example: a line with TxnLineID, ItemRef_FullName, Quantity "2"
                                ' and SeqNum 0 gives TxnLineID, ItemRef_FullName and Quantity,
                                ' then the fifteen CustomField columns, then SeqNum. That is
                                ' nineteen parameters in all, with Quantity bound as the decimal
                                ' 2.
                                sqlstmt = sqlstmt & sqlFields & " ) " & "VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlstmt
                            End With

                            ' Executed per line, so earlier lines of the order remain if a later
                            ' one fails.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch exc As Exception
                        ' A failure ends this order's remaining lines, and the pass moves on to
                        ' the next order.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & aRecord.TxnID & ". " & sqlstmt & " " & exc.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", exc.Message, "")
                    End Try
                End If
            Next
            ' Group pass. For each order with line groups, group rows go into
            ' salesorderlinegroupret and each group's nested lines go into salesorderlineret.
            For Each aRecord In _salesOrderList
                If aRecord.salesOrderLineGroupRetList.Count > 0 Then
                    Try
                        ' Checked before each order's groups, so cancellation never separates a
                        ' group row from its nested lines within one order.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Called for the group table with the order's TxnID before any of its
                        ' group rows are inserted.
                        DeleteChildRecordFromDB("salesorderlinegroupret", aRecord.TxnID)
                        RaiseEvent ChildTableEvent("SalesOrderLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        Dim theCount As Long = 0
                        For Each childRecord In aRecord.salesOrderLineGroupRetList
                            theCount = theCount + 1
                            ' theCount counts group rows only. Nested lines raise no
                            ' ChildRecordEvent, so progress here moves once per group.
                            RaiseEvent ChildRecordEvent(CInt(theCount), CInt(soLineGroupTotal))
                            sqlFields = "" 'clear stuff used for add
                            sqlValues = ""  'clear stuff used for add
                            sqlstmt = "INSERT INTO salesorderlinegroupret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' TxnLineID here is the group line's own, and it is the value
                                ' later passed to DeleteChildGroupRecordFromDB, which ties the
                                ' nested-line call to this group.
                                If childRecord.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", childRecord.TxnLineID))
                                    sqlFields = sqlFields & "TxnLineID"
                                    sqlValues = sqlValues & ":TxnLineID"
                                End If
                                If childRecord.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", childRecord.ItemGroupRef_ListID))
                                    sqlFields = sqlFields & ",ItemGroupRef_ListID"
                                    sqlValues = sqlValues & ",:ItemGroupRef_ListID"
                                End If
                                If childRecord.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", childRecord.ItemGroupRef_FullName))
                                    sqlFields = sqlFields & ",ItemGroupRef_FullName"
                                    sqlValues = sqlValues & ",:ItemGroupRef_FullName"
                                End If
                                ' Desc maps to Description, as in the lines pass.
                                If childRecord.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", childRecord.Desc))
                                    sqlFields = sqlFields & ",Description"
                                    sqlValues = sqlValues & ",:Description"
                                End If
                                If childRecord.Quantity <> "" Then
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(childRecord.Quantity)))
                                    sqlFields = sqlFields & ",Quantity"
                                    sqlValues = sqlValues & ",:Quantity"
                                End If
                                ' Convert.ToBoolean accepts "True" or "False" in any letter case
                                ' and ignores surrounding white space. "1" or "Y" throw
                                ' FormatException and end this order's groups in the Catch. This
                                ' is the only flag in the method converted to Boolean before
                                ' binding.
                                If childRecord.IsPrintItemsInGroup <> "" Then
                                    .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(childRecord.IsPrintItemsInGroup)))
                                    sqlFields = sqlFields & ",IsPrintItemsInGroup"
                                    sqlValues = sqlValues & ",:IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is parsed as a decimal from the record.
                                ' It is not computed from the nested lines here.
                                If childRecord.TotalAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(childRecord.TotalAmount)))
                                    sqlFields = sqlFields & ",TotalAmount"
                                    sqlValues = sqlValues & ",:TotalAmount"
                                End If
                                ' Custom fields follow the always-present rule used for every
                                ' INSERT in this method, with DBNull for empty values.
                                If childRecord.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", childRecord.CustomField1))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField1"
                                sqlValues = sqlValues & ",:CustomField1"
                                If childRecord.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", childRecord.CustomField2))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField2"
                                sqlValues = sqlValues & ",:CustomField2"
                                If childRecord.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", childRecord.CustomField3))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField3"
                                sqlValues = sqlValues & ",:CustomField3"
                                If childRecord.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", childRecord.CustomField4))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField4"
                                sqlValues = sqlValues & ",:CustomField4"
                                If childRecord.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", childRecord.CustomField5))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField5"
                                sqlValues = sqlValues & ",:CustomField5"
                                If childRecord.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", childRecord.CustomField6))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField6"
                                sqlValues = sqlValues & ",:CustomField6"
                                If childRecord.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", childRecord.CustomField7))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField7"
                                sqlValues = sqlValues & ",:CustomField7"
                                If childRecord.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", childRecord.CustomField8))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField8"
                                sqlValues = sqlValues & ",:CustomField8"
                                If childRecord.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", childRecord.CustomField9))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField9"
                                sqlValues = sqlValues & ",:CustomField9"
                                If childRecord.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", childRecord.CustomField10))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField10"
                                sqlValues = sqlValues & ",:CustomField10"
                                If childRecord.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", childRecord.CustomField11))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField11"
                                sqlValues = sqlValues & ",:CustomField11"
                                If childRecord.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", childRecord.CustomField12))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField12"
                                sqlValues = sqlValues & ",:CustomField12"
                                If childRecord.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", childRecord.CustomField13))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField13"
                                sqlValues = sqlValues & ",:CustomField13"
                                If childRecord.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", childRecord.CustomField14))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField14"
                                sqlValues = sqlValues & ",:CustomField14"
                                If childRecord.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", childRecord.CustomField15))
                                Else
                                    .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull)) 'the field has to be here for sql field order
                                End If
                                sqlFields = sqlFields & ",CustomField15"
                                sqlValues = sqlValues & ",:CustomField15"
                                ' The parent keys for the group row come from the group record and
                                ' are written only when non-empty.
                                If childRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", childRecord.PARENT_IDKEY))
                                    sqlFields = sqlFields & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                If childRecord.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", childRecord.GroupPARENT_IDKEY))
                                    sqlFields = sqlFields & ",GroupPARENT_IDKEY"
                                    sqlValues = sqlValues & ",:GroupPARENT_IDKEY"
                                End If
                                ' The same -1 convention applies to SeqNum for group rows.
                                If childRecord.SeqNum = -1 Then
                                Else
                                    .Parameters.Add(New OracleParameter("SeqNum", childRecord.SeqNum.ToString))
                                    sqlFields = sqlFields & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' Example: a group with TxnLineID, ItemGroupRef_ListID, Quantity
                                ' "1", IsPrintItemsInGroup "true" and SeqNum -1 gives those four
                                ' columns plus the fifteen CustomField columns. That is nineteen
                                ' parameters, with no SeqNum column.
                                sqlstmt = sqlstmt & sqlFields & " ) " & "VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlstmt
                            End With

                            ' The group row is written before its nested lines. Its command is
                            ' disposed before commandOracle is reassigned for the first nested
                            ' line.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                            ' Called once per group, after the group row is written and before its
                            ' nested lines, with the line table and the group's TxnLineID rather
                            ' than the order's TxnID.
                            DeleteChildGroupRecordFromDB("salesorderlineret", childRecord.TxnLineID)

                            ' Nested lines use the same column mapping as the lines pass and go
                            ' into the same salesorderlineret table. Only the values in their own
                            ' key properties set them apart from direct lines.
                            For Each childRecord1 In childRecord.salesOrderLineRetList
                                ' sqlstmt, sqlFields and sqlValues are reused here, so after the
                                ' nested loop they hold the last nested line's statement. Each
                                ' group iteration resets them before building its own INSERT.
                                sqlFields = "" 'clear stuff used for add
                                sqlValues = ""  'clear stuff used for add
                                sqlstmt = "INSERT INTO salesorderlineret ( "

                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    ' The first column is added without a leading comma, as in
                                    ' every other INSERT here, so TxnLineID must stay first.
                                    If childRecord1.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", childRecord1.TxnLineID))
                                        sqlFields = sqlFields & "TxnLineID"
                                        sqlValues = sqlValues & ":TxnLineID"
                                    End If
                                    If childRecord1.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", childRecord1.ItemRef_ListID))
                                        sqlFields = sqlFields & ",ItemRef_ListID"
                                        sqlValues = sqlValues & ",:ItemRef_ListID"
                                    End If
                                    If childRecord1.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", childRecord1.ItemRef_FullName))
                                        sqlFields = sqlFields & ",ItemRef_FullName"
                                        sqlValues = sqlValues & ",:ItemRef_FullName"
                                    End If
                                    ' Desc maps to Description, and numeric text is parsed with
                                    ' Convert.ToDecimal, exactly as in the lines pass.
                                    If childRecord1.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", childRecord1.Desc))
                                        sqlFields = sqlFields & ",Description"
                                        sqlValues = sqlValues & ",:Description"
                                    End If
                                    If childRecord1.Quantity <> "" Then
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(childRecord1.Quantity)))
                                        sqlFields = sqlFields & ",Quantity"
                                        sqlValues = sqlValues & ",:Quantity"
                                    End If
                                    If childRecord1.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", childRecord1.UnitOfMeasure))
                                        sqlFields = sqlFields & ",UnitOfMeasure"
                                        sqlValues = sqlValues & ",:UnitOfMeasure"
                                    End If
                                    If childRecord1.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", childRecord1.OverrideUOMSetRef_ListID))
                                        sqlFields = sqlFields & ",OverrideUOMSetRef_ListID"
                                        sqlValues = sqlValues & ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If childRecord1.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", childRecord1.OverrideUOMSetRef_FullName))
                                        sqlFields = sqlFields & ",OverrideUOMSetRef_FullName"
                                        sqlValues = sqlValues & ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If childRecord1.Rate <> "" Then
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(childRecord1.Rate)))
                                        sqlFields = sqlFields & ",Rate"
                                        sqlValues = sqlValues & ",:Rate"
                                    End If
                                    If childRecord1.RatePercent <> "" Then
                                        .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(childRecord1.RatePercent)))
                                        sqlFields = sqlFields & ",RatePercent"
                                        sqlValues = sqlValues & ",:RatePercent"
                                    End If
                                    If childRecord1.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", childRecord1.ClassRef_ListID))
                                        sqlFields = sqlFields & ",ClassRef_ListID"
                                        sqlValues = sqlValues & ",:ClassRef_ListID"
                                    End If
                                    If childRecord1.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", childRecord1.ClassRef_FullName))
                                        sqlFields = sqlFields & ",ClassRef_FullName"
                                        sqlValues = sqlValues & ",:ClassRef_FullName"
                                    End If
                                    If childRecord1.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(childRecord1.Amount)))
                                        sqlFields = sqlFields & ",Amount"
                                        sqlValues = sqlValues & ",:Amount"
                                    End If
                                    If childRecord1.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", childRecord1.InvSiteRef_ListID))
                                        sqlFields = sqlFields & ",InvSiteRef_ListID"
                                        sqlValues = sqlValues & ",:InvSiteRef_ListID"
                                    End If
                                    If childRecord1.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", childRecord1.InvSiteRef_FullName))
                                        sqlFields = sqlFields & ",InvSiteRef_FullName"
                                        sqlValues = sqlValues & ",:InvSiteRef_FullName"
                                    End If
                                    If childRecord1.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", childRecord1.InvSiteLocRef_ListID))
                                        sqlFields = sqlFields & ",InvSiteLocRef_ListID"
                                        sqlValues = sqlValues & ",:InvSiteLocRef_ListID"
                                    End If
                                    If childRecord1.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", childRecord1.InvSiteLocRef_FullName))
                                        sqlFields = sqlFields & ",InvSiteLocRef_FullName"
                                        sqlValues = sqlValues & ",:InvSiteLocRef_FullName"
                                    End If
                                    If childRecord1.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", childRecord1.SerialNumber))
                                        sqlFields = sqlFields & ",SerialNumber"
                                        sqlValues = sqlValues & ",:SerialNumber"
                                    End If
                                    If childRecord1.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", childRecord1.LotNumber))
                                        sqlFields = sqlFields & ",LotNumber"
                                        sqlValues = sqlValues & ",:LotNumber"
                                    End If
                                    If childRecord1.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", childRecord1.SalesTaxCodeRef_ListID))
                                        sqlFields = sqlFields & ",SalesTaxCodeRef_ListID"
                                        sqlValues = sqlValues & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If childRecord1.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", childRecord1.SalesTaxCodeRef_FullName))
                                        sqlFields = sqlFields & ",SalesTaxCodeRef_FullName"
                                        sqlValues = sqlValues & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    ' Invoiced is parsed as a decimal here too, so non-numeric
                                    ' text ends the order's groups in the Catch.
                                    If childRecord1.Invoiced <> "" Then
                                        .Parameters.Add(New OracleParameter("Invoiced", Convert.ToDecimal(childRecord1.Invoiced)))
                                        sqlFields = sqlFields & ",Invoiced"
                                        sqlValues = sqlValues & ",:Invoiced"
                                    End If
                                    If childRecord1.IsManuallyClosed <> "" Then
                                        .Parameters.Add(New OracleParameter("IsManuallyClosed", childRecord1.IsManuallyClosed))
                                        sqlFields = sqlFields & ",IsManuallyClosed"
                                        sqlValues = sqlValues & ",:IsManuallyClosed"
                                    End If
                                    If childRecord1.Other1 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other1", childRecord1.Other1))
                                        sqlFields = sqlFields & ",Other1"
                                        sqlValues = sqlValues & ",:Other1"
                                    End If
                                    If childRecord1.Other2 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other2", childRecord1.Other2))
                                        sqlFields = sqlFields & ",Other2"
                                        sqlValues = sqlValues & ",:Other2"
                                    End If
                                    ' All fifteen custom columns are always present for nested
                                    ' lines, with DBNull standing in for empty values.
                                    If childRecord1.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", childRecord1.CustomField1))

                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField1"
                                    sqlValues = sqlValues & ",:CustomField1"
                                    If childRecord1.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", childRecord1.CustomField2))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField2"
                                    sqlValues = sqlValues & ",:CustomField2"
                                    If childRecord1.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", childRecord1.CustomField3))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField3"
                                    sqlValues = sqlValues & ",:CustomField3"
                                    If childRecord1.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", childRecord1.CustomField4))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField4"
                                    sqlValues = sqlValues & ",:CustomField4"
                                    If childRecord1.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", childRecord1.CustomField5))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField5"
                                    sqlValues = sqlValues & ",:CustomField5"
                                    If childRecord1.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", childRecord1.CustomField6))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField6"
                                    sqlValues = sqlValues & ",:CustomField6"
                                    If childRecord1.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", childRecord1.CustomField7))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField7"
                                    sqlValues = sqlValues & ",:CustomField7"
                                    If childRecord1.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", childRecord1.CustomField8))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField8"
                                    sqlValues = sqlValues & ",:CustomField8"
                                    If childRecord1.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", childRecord1.CustomField9))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField9"
                                    sqlValues = sqlValues & ",:CustomField9"
                                    If childRecord1.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", childRecord1.CustomField10))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField10"
                                    sqlValues = sqlValues & ",:CustomField10"
                                    If childRecord1.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", childRecord1.CustomField11))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField11"
                                    sqlValues = sqlValues & ",:CustomField11"
                                    If childRecord1.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", childRecord1.CustomField12))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField12"
                                    sqlValues = sqlValues & ",:CustomField12"
                                    If childRecord1.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", childRecord1.CustomField13))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField13"
                                    sqlValues = sqlValues & ",:CustomField13"
                                    If childRecord1.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", childRecord1.CustomField14))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField14"
                                    sqlValues = sqlValues & ",:CustomField14"
                                    If childRecord1.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", childRecord1.CustomField15))
                                    Else
                                        .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull)) 'the field has to be here for sql field order
                                    End If
                                    sqlFields = sqlFields & ",CustomField15"
                                    sqlValues = sqlValues & ",:CustomField15"
                                    ' The keys come from the nested line record as given, and each
                                    ' is written only when non-empty.
                                    If childRecord1.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", childRecord1.PARENT_IDKEY))
                                        sqlFields = sqlFields & ",PARENT_IDKEY"
                                        sqlValues = sqlValues & ",:PARENT_IDKEY"
                                    End If
                                    If childRecord1.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", childRecord1.GroupPARENT_IDKEY))
                                        sqlFields = sqlFields & ",GroupPARENT_IDKEY"
                                        sqlValues = sqlValues & ",:GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 leaves the column out; any other value is
                                    ' bound as text.
                                    If childRecord1.SeqNum = -1 Then
                                    Else
                                        .Parameters.Add(New OracleParameter("SeqNum", childRecord1.SeqNum.ToString))
                                        sqlFields = sqlFields & ",SeqNum"
                                        sqlValues = sqlValues & ",:SeqNum"
                                    End If
                                    ' Example: a nested line with only TxnLineID and
                                    ' GroupPARENT_IDKEY set and SeqNum 1 gives TxnLineID, the
                                    ' fifteen CustomField columns, GroupPARENT_IDKEY and SeqNum.
                                    ' That is eighteen columns and eighteen parameters, with
                                    ' SeqNum bound as "1".
                                    sqlstmt = sqlstmt & sqlFields & " ) " & "VALUES ( " & sqlValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlstmt
                                End With

                                ' Runs once per nested line, so lines already inserted for this
                                ' group stay if a later one fails.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()

                            Next

                        Next
                        ' Raised only when every group and nested line of the order went in
                        ' without an exception.
                        RaiseEvent ChildTableEvent("")
                    Catch exc As Exception
                        ' One Try spans all groups of the order and their nested lines. A failure
                        ' in any nested line therefore also abandons the order's remaining groups,
                        ' while rows already written stay in place.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & aRecord.TxnID & ". " & sqlstmt & " " & exc.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", exc.Message, "")
                    End Try
                End If

            Next
        End If

    End Sub
#End Region

End Class
