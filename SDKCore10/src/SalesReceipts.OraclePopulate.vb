Imports Enumerations
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports SDKCoreException
Imports DBCommon

Partial Public Class SalesReceipts

#Region "Database Methods"
    ''' <summary>
    ''' Writes each receipt's header row first. Then, only if gSupportSubTablesPopulate is set, it
    ''' writes item lines, group lines and each group's nested lines. A failure is logged per
    ''' receipt and does not stop the run; only gCancel does.
    ''' </summary>
    Private Sub OraclePopulate(_salesReceiptList As List(Of SalesReceipt))

        ' sSQLL holds the statement text and is what the error log prints. sSQLI and sSQLV hold
        ' the INSERT column list and its placeholder list, which must grow in step.
        Dim sSQLL As String = ""
        ' Holds only the existence-check query text. The Catch prints sSQLL, not this variable,
        ' and sSQLL has just been cleared for the receipt. A failure during the COUNT query is
        ' therefore logged with the receipt's TxnID and an empty statement.
        Dim sSQLW As String = ""
        ' Comma-separated column names for one INSERT. It is reset before every INSERT is built,
        ' whether for a header, a top-level line, a group row or a nested line. One variable
        ' serves all four statement kinds in turn.
        Dim sSQLI As String = ""
        ' Placeholder list that matches sSQLI entry for entry: column X pairs with ":X". With
        ' positional binding the Nth placeholder takes the Nth parameter added. An append here
        ' without the matching Add, or an Add without the append, shifts every later value onto
        ' the wrong column.
        Dim sSQLV As String = ""
        ' Holds the existence-check scalar as returned, with no conversion.
        Dim vExists As Object = 0

        ' Running totals of lines and group lines across receipts. They are passed as the second
        ' argument of ChildRecordEvent.
        Dim tLineCount As Long = 0
        ' Counts group rows only. Lines nested inside a group are added neither here nor to
        ' tLineCount, and the nested-line loop raises no ChildRecordEvent. Progress listeners
        ' therefore never see a total that includes nested lines.
        Dim tGroupLineCount As Long = 0


        ' Each receipt has its own Try. One bad receipt is logged and skipped, and the rest of the
        ' list still goes through.
        For Each oSalesReceipt As SalesReceipt In _salesReceiptList
            ' Everything that can fail for one header sits in this Try: the optional COUNT,
            ' building the UPDATE or INSERT, running it, the added or updated counter, RecordEvent
            ' and the two running totals. A throw at any step skips all later steps for this
            ' receipt.
            Try
                ' Cancellation is checked once per receipt, before any SQL for it. Exit Sub here
                ' also skips the line pass and the group pass for every receipt.
                If gCancel = True Then
                    ' Raised before returning so listeners learn that the run stopped. This method
                    ' only reads gCancel and never sets it back to False. A later call that still
                    ' finds it True stops at its first receipt.
                    RaiseEvent CancelEvent()
                    ' Rows already written for earlier receipts stay in the database, because this
                    ' method begins and commits no transaction. This receipt and every one after
                    ' it get no header row and no child rows from this run.
                    Exit Sub
                End If

                ' Cleared at the top so that a failure before any statement is built does not log
                ' the previous receipt's SQL.
                sSQLL = ""
                ' Raised once per receipt with the same text, before any SQL for it runs. A
                ' listener sees it even for a receipt that goes on to fail and never reaches
                ' RecordEvent.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")

                'Check for previous record existence
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count runs only when one of these flags holds. Otherwise no query is
                    ' made, and the branch below goes by the value vExists already has, which
                    ' starts at 0.
                    sSQLW = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = :TxnID"

                    ' oConnOracle must already be open; nothing in this method opens or closes it.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sSQLW, oConnOracle)
                    ' The COUNT query has a single placeholder, so positional binding cannot
                    ' misplace this value. The receipt's TxnID is bound as a .NET String exactly
                    ' as held.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", oSalesReceipt.TxnID))
                    ' The result is kept untyped. vExists is declared outside the loop, so the
                    ' value read here stays in it for the following receipts. Any receipt for
                    ' which the check is skipped reuses it.
                    vExists = commandOracle.ExecuteScalar()
                    ' Disposed as soon as the count is read. The same commandOracle variable is
                    ' then pointed at a new command for the write, and the Catch disposes
                    ' whichever command the variable refers to when a failure happens.
                    commandOracle.Dispose()
                End If

                ' vExists is an Object, so this comparison is late-bound. COUNT(*) always returns
                ' exactly one row, so when the query runs the scalar is present.
                If vExists > 0 Then
                    'UPDATE RECORD IF IT EXISTS
                    sSQLL = "UPDATE salesreceipt Set "

                    ' OracleCommand binds parameters by position unless BindByName is set, and it
                    ' is not set here. Each Add must therefore come in the same order as its
                    ' placeholder in the text; the names only label the values.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()

                    ' Each SET fragment is appended right next to the Add of its value inside this
                    ' With block. Keeping every Add paired with its fragment is what keeps the
                    ' parameter order equal to the placeholder order.
                    With commandOracle
                        ' A newly created OracleCommand starts with an empty parameter collection,
                        ' so this Clear removes nothing. The collection is filled only by the Adds
                        ' that follow.
                        .Parameters.Clear()

                        ' TimeCreated is the only SET item written without a leading comma. It
                        ' must stay first, because every later item begins with a comma; when it
                        ' is empty, the leading comma after "Set" is removed before the WHERE.
                        If oSalesReceipt.TimeCreated <> "" Then
                            ' Convert.ToDateTime also parses with the current culture. A string it
                            ' cannot read throws FormatException before any SQL runs for this
                            ' receipt.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(oSalesReceipt.TimeCreated)))
                            ' Worked example: with TimeCreated and TimeModified both set, the text
                            ' so far reads "UPDATE salesreceipt Set
                            ' TimeCreated=:TimeCreated,TimeModified=:TimeModified". The two
                            ' parameters sit at positions one and two in that same order.
                            sSQLL = sSQLL & "TimeCreated=:TimeCreated"
                        End If
                        '[TimeModified] DATETIME  NOT NULL,
                        If oSalesReceipt.TimeModified <> "" Then
                            ' TimeModified goes through the same current-culture date parse as
                            ' TimeCreated. A value that cannot be read throws before
                            ' ExecuteNonQuery, so the stored row is not touched and gRowsUpdated
                            ' does not move.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(oSalesReceipt.TimeModified)))
                            ' An empty field is left out of the SET list, so the stored column
                            ' keeps its old value. An update never writes NULL into these columns.
                            sSQLL = sSQLL & ",TimeModified=:TimeModified"
                        End If
                        '[EditSequence] NVARCHAR(50)  NOT NULL,
                        If oSalesReceipt.EditSequence <> "" Then
                            ' EditSequence is copied as the raw string with no conversion or
                            ' trimming. Whatever text the receipt object holds is what the column
                            ' receives.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", oSalesReceipt.EditSequence))
                            ' From here on every fragment starts with a comma. If TimeCreated was
                            ' empty, the text reads "Set ,EditSequence=..." until the Replace
                            ' after the last field strips that first comma.
                            sSQLL = sSQLL & ",EditSequence=:EditSequence"
                        End If
                        '[TxnNumber] INT  NULL,
                        If oSalesReceipt.TxnNumber <> "" Then
                            ' The INT column is bound as text and the database converts it.
                            ' Non-numeric text fails on execute with an Oracle error, which the
                            ' Catch logs.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", oSalesReceipt.TxnNumber))
                            ' Worked example of position: with TimeCreated empty and TimeModified,
                            ' EditSequence and TxnNumber set, TxnNumber is the third parameter
                            ' added and the third placeholder in the text.
                            sSQLL = sSQLL & ",TxnNumber=:TxnNumber"
                        End If
                        '[CustomerRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CustomerRef_ListID <> "" Then
                            ' The ListID and FullName halves of each reference are tested
                            ' separately. A receipt that carries only CustomerRef_ListID changes
                            ' that column and leaves the stored CustomerRef_FullName as it was.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", oSalesReceipt.CustomerRef_ListID))
                            sSQLL = sSQLL & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        '[CustomerRef_FullName] NVARCHAR(250)  NULL,
                        If oSalesReceipt.CustomerRef_FullName <> "" Then
                            ' Written even when CustomerRef_ListID was empty. Nothing here
                            ' requires the two halves of a reference to arrive together or checks
                            ' that they agree.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", oSalesReceipt.CustomerRef_FullName))
                            sSQLL = sSQLL & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        '[ClassRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.ClassRef_ListID <> "" Then
                            ' The class reference follows the same pair rule as the customer
                            ' reference: each half is set only when its own value is non-empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", oSalesReceipt.ClassRef_ListID))
                            sSQLL = sSQLL & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        '[ClassRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.ClassRef_FullName <> "" Then
                            ' Sent as text exactly as held. This method looks up nothing and does
                            ' not compare the name against ClassRef_ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", oSalesReceipt.ClassRef_FullName))
                            sSQLL = sSQLL & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        '[TemplateRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.TemplateRef_ListID <> "" Then
                            ' The template reference is handled like the other reference pairs. An
                            ' empty ListID leaves the stored template ListID unchanged.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", oSalesReceipt.TemplateRef_ListID))
                            sSQLL = sSQLL & ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If
                        '[TemplateRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.TemplateRef_FullName <> "" Then
                            ' Like every other optional text field here, a value of Nothing
                            ' compares equal to "" in Visual Basic string comparison. Such a value
                            ' is skipped in the same way as an empty string.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", oSalesReceipt.TemplateRef_FullName))
                            sSQLL = sSQLL & ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If
                        '[TxnDate] DATETIME  NULL,
                        If oSalesReceipt.TxnDate <> "" Then
                            ' Parsed with Convert.ToDateTime under the current culture. A
                            ' day-first string read on a month-first system either lands on a
                            ' different date or throws when the day number is above 12.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(oSalesReceipt.TxnDate)))
                            sSQLL = sSQLL & ",TxnDate=:TxnDate"
                        End If
                        '[RefNumber] NVARCHAR(20)  NULL,
                        If oSalesReceipt.RefNumber <> "" Then
                            ' RefNumber is bound as text, so values with leading zeros or letters
                            ' keep their exact form; no numeric conversion is attempted.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", oSalesReceipt.RefNumber))
                            sSQLL = sSQLL & ",RefNumber=:RefNumber"
                        End If
                        '[BillAddress_Addr1] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Addr1 <> "" Then
                            ' The value reaches the BillAddress_Addr1 placeholder because of where
                            ' it is added: after RefNumber and before BillAddress_Addr2. That
                            ' matches the order of the fragments in the text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter(",BillAddress_Addr1", oSalesReceipt.BillAddress_Addr1))
                            sSQLL = sSQLL & ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        '[BillAddress_Addr2] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Addr2 <> "" Then
                            ' Each address line is independent. An address shortened on the
                            ' receipt from three lines to two still shows its old third line after
                            ' this update, because the empty Addr3 is skipped.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr2", oSalesReceipt.BillAddress_Addr2))
                            sSQLL = sSQLL & ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        '[BillAddress_Addr3] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Addr3 <> "" Then
                            ' Same independent handling as Addr2. Only a non-empty value
                            ' overwrites the stored third line.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr3", oSalesReceipt.BillAddress_Addr3))
                            sSQLL = sSQLL & ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        '[BillAddress_Addr4] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Addr4 <> "" Then
                            ' The fourth bill address line adds one parameter and one fragment
                            ' when non-empty, and neither when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr4", oSalesReceipt.BillAddress_Addr4))
                            sSQLL = sSQLL & ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        '[BillAddress_Addr5] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Addr5 <> "" Then
                            ' The last free-form bill address line. Like the others, it is bound
                            ' without trimming or length checks here; any size limit is left to
                            ' the database.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr5", oSalesReceipt.BillAddress_Addr5))
                            sSQLL = sSQLL & ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        '[BillAddress_City] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_City <> "" Then
                            ' City is text. It is written even when the street lines are all
                            ' empty, since no field here depends on another.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_City", oSalesReceipt.BillAddress_City))
                            sSQLL = sSQLL & ",BillAddress_City=:BillAddress_City"
                        End If
                        '[BillAddress_State] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_State <> "" Then
                            ' State is copied as given, with no code lookup or case change.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_State", oSalesReceipt.BillAddress_State))
                            sSQLL = sSQLL & ",BillAddress_State=:BillAddress_State"
                        End If
                        '[BillAddress_PostalCode] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_PostalCode <> "" Then
                            ' Postal codes are bound as text, so a value such as "01234" keeps its
                            ' leading zero.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_PostalCode", oSalesReceipt.BillAddress_PostalCode))
                            sSQLL = sSQLL & ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        '[BillAddress_Country] NVARCHAR(250)  NULL,
                        If oSalesReceipt.BillAddress_Country <> "" Then
                            ' Country, like the other address parts, changes only when the receipt
                            ' carries a non-empty value for it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Country", oSalesReceipt.BillAddress_Country))
                            sSQLL = sSQLL & ",BillAddress_Country=:BillAddress_Country"
                        End If
                        '[BillAddress_Note] NVARCHAR(1023)  NULL,
                        If oSalesReceipt.BillAddress_Note <> "" Then
                            ' The address note can carry longer text. Because it is bound as a
                            ' parameter rather than spliced into the SQL, quotes or line breaks in
                            ' it need no escaping.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Note", oSalesReceipt.BillAddress_Note))
                            sSQLL = sSQLL & ",BillAddress_Note=:BillAddress_Note"
                        End If
                        '[ShipAddress_Addr1] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Addr1 <> "" Then
                            ' The ship address block mirrors the bill address block field for
                            ' field and in the same order, Addr1 through Note. Both blocks must
                            ' keep that order relative to their placeholders.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", oSalesReceipt.ShipAddress_Addr1))
                            sSQLL = sSQLL & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        '[ShipAddress_Addr2] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Addr2 <> "" Then
                            ' Second ship line, independent of the first: a non-empty Addr2 is
                            ' written even when Addr1 is empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", oSalesReceipt.ShipAddress_Addr2))
                            sSQLL = sSQLL & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        '[ShipAddress_Addr3] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Addr3 <> "" Then
                            ' Third ship line. Clearing it on the receipt leaves the stored value
                            ' in place, as with every optional SET item.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", oSalesReceipt.ShipAddress_Addr3))
                            sSQLL = sSQLL & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        '[ShipAddress_Addr4] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Addr4 <> "" Then
                            ' Fourth ship line, one parameter plus one fragment when present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", oSalesReceipt.ShipAddress_Addr4))
                            sSQLL = sSQLL & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        '[ShipAddress_Addr5] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Addr5 <> "" Then
                            ' Fifth ship line. Its position after ShipAddress_Addr4 and before
                            ' ShipAddress_City must match the text order.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", oSalesReceipt.ShipAddress_Addr5))
                            sSQLL = sSQLL & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        '[ShipAddress_City] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_City <> "" Then
                            ' Ship city is copied as held with no normalisation.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", oSalesReceipt.ShipAddress_City))
                            sSQLL = sSQLL & ",ShipAddress_City=:ShipAddress_City"
                        End If
                        '[ShipAddress_State] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_State <> "" Then
                            ' Ship state is copied as held.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", oSalesReceipt.ShipAddress_State))
                            sSQLL = sSQLL & ",ShipAddress_State=:ShipAddress_State"
                        End If
                        '[ShipAddress_PostalCode] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_PostalCode <> "" Then
                            ' Ship postal code is text, so leading zeros and letters survive
                            ' unchanged.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", oSalesReceipt.ShipAddress_PostalCode))
                            sSQLL = sSQLL & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        '[ShipAddress_Country] NVARCHAR(250)  NULL,
                        If oSalesReceipt.ShipAddress_Country <> "" Then
                            ' Ship country changes only when a non-empty value arrives.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", oSalesReceipt.ShipAddress_Country))
                            sSQLL = sSQLL & ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        '[ShipAddress_Note] NVARCHAR(1023)  NULL,
                        If oSalesReceipt.ShipAddress_Note <> "" Then
                            ' Ship note is bound as a parameter, so embedded quotes are passed
                            ' through unchanged.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", oSalesReceipt.ShipAddress_Note))
                            sSQLL = sSQLL & ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        '[IsPending] bit(1)  NULL,
                        If oSalesReceipt.IsPending <> "" Then
                            ' This flag is bound as the raw string, with no .NET conversion; the
                            ' database converts it on execute. The same holds for IsToBePrinted,
                            ' IsToBeEmailed and IsTaxIncluded.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPending", oSalesReceipt.IsPending))
                            ' Worked example: a receipt holding "true" sends those four characters
                            ' as text. How that text fits the column is decided by the database
                            ' when the statement runs.
                            sSQLL = sSQLL & ",IsPending=:IsPending"
                        End If
                        '[CheckNumber] NVARCHAR(40)  NULL,
                        If oSalesReceipt.CheckNumber <> "" Then
                            ' CheckNumber is bound as text, so alphanumeric check references are
                            ' kept as they are.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CheckNumber", oSalesReceipt.CheckNumber))
                            sSQLL = sSQLL & ",CheckNumber=:CheckNumber"
                        End If
                        '[PaymentMethodRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            ' The payment method reference pair follows the same rule as the other
                            ' references: each half is written only when it is non-empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", oSalesReceipt.PaymentMethodRef_ListID))
                            sSQLL = sSQLL & ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                        End If
                        '[PaymentMethodRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            ' A FullName alone is enough to update this column; the ListID need
                            ' not be present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", oSalesReceipt.PaymentMethodRef_FullName))
                            sSQLL = sSQLL & ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                        End If
                        '[DueDate] DATETIME  NULL,
                        If oSalesReceipt.DueDate <> "" Then
                            ' DueDate uses the same culture-dependent parse as TxnDate. An empty
                            ' DueDate leaves the stored date as it was rather than clearing it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(oSalesReceipt.DueDate)))
                            sSQLL = sSQLL & ",DueDate=:DueDate"
                        End If
                        '[SalesRepRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.SalesRepRef_ListID <> "" Then
                            ' Sales rep ListID. It is tested on its own, without regard to the
                            ' FullName beside it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", oSalesReceipt.SalesRepRef_ListID))
                            sSQLL = sSQLL & ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        '[SalesRepRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.SalesRepRef_FullName <> "" Then
                            ' Sales rep name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", oSalesReceipt.SalesRepRef_FullName))
                            sSQLL = sSQLL & ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        '[ShipDate] DATETIME  NULL,
                        If oSalesReceipt.ShipDate <> "" Then
                            ' ShipDate is parsed before any SQL runs. A FormatException here
                            ' aborts the whole UPDATE for this receipt, including the fields
                            ' already collected.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipDate", Convert.ToDateTime(oSalesReceipt.ShipDate)))
                            sSQLL = sSQLL & ",ShipDate=:ShipDate"
                        End If
                        '[ShipMethodRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.ShipMethodRef_ListID <> "" Then
                            ' Ship method ListID, handled like the other reference halves.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_ListID", oSalesReceipt.ShipMethodRef_ListID))
                            sSQLL = sSQLL & ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If
                        '[ShipMethodRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.ShipMethodRef_FullName <> "" Then
                            ' Ship method name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_FullName", oSalesReceipt.ShipMethodRef_FullName))
                            sSQLL = sSQLL & ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If
                        '[FOB] NVARCHAR(20)  NULL,
                        If oSalesReceipt.FOB <> "" Then
                            ' FOB is short free text bound as given.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", oSalesReceipt.FOB))
                            sSQLL = sSQLL & ",FOB=:FOB"
                        End If
                        '[Subtotal] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.Subtotal <> "" Then
                            ' Convert.ToDecimal parses with the current culture and accepts group
                            ' separators. Under a culture whose decimal separator is a comma,
                            ' "12.50" reads as 1250. Text that does not parse throws
                            ' FormatException, and the Catch below logs this receipt as failed.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Subtotal", Convert.ToDecimal(oSalesReceipt.Subtotal)))
                            ' Worked example under a culture with "." as the decimal point and ","
                            ' as the group separator: "1,234.50" becomes 1234.50 and " 7 " becomes
                            ' 7. Currency signs such as "$12" or exponents such as "1E3" throw.
                            sSQLL = sSQLL & ",Subtotal=:Subtotal"
                        End If
                        '[ItemSalesTaxRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            ' Sales tax item ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", oSalesReceipt.ItemSalesTaxRef_ListID))
                            sSQLL = sSQLL & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        '[ItemSalesTaxRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            ' Sales tax item name, independent of the ListID before it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", oSalesReceipt.ItemSalesTaxRef_FullName))
                            sSQLL = sSQLL & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        '[SalesTaxPercentage] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as parsed and is not scaled, so "8.25" goes
                            ' in as 8.25, not 0.0825.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oSalesReceipt.SalesTaxPercentage)))
                            sSQLL = sSQLL & ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If
                        '[SalesTaxTotal] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.SalesTaxTotal <> "" Then
                            ' Sales tax total goes through the same Convert.ToDecimal rules as
                            ' Subtotal.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxTotal", Convert.ToDecimal(oSalesReceipt.SalesTaxTotal)))
                            sSQLL = sSQLL & ",SalesTaxTotal=:SalesTaxTotal"
                        End If
                        '[TotalAmount] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.TotalAmount <> "" Then
                            ' TotalAmount is parsed separately. This method does not check it
                            ' against Subtotal plus tax; each amount is taken as sent.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(oSalesReceipt.TotalAmount)))
                            sSQLL = sSQLL & ",TotalAmount=:TotalAmount"
                        End If
                        '[CurrencyRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CurrencyRef_ListID <> "" Then
                            ' Currency ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", oSalesReceipt.CurrencyRef_ListID))
                            sSQLL = sSQLL & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        '[CurrencyRef_FullName] NVARCHAR(64)  NULL,
                        If oSalesReceipt.CurrencyRef_FullName <> "" Then
                            ' Currency name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", oSalesReceipt.CurrencyRef_FullName))
                            sSQLL = sSQLL & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        '[ExchangeRate] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as a decimal under the current culture. A
                            ' value such as "1.2345" under a comma-decimal culture is read with
                            ' "." as a group separator, giving 12345.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(oSalesReceipt.ExchangeRate)))
                            sSQLL = sSQLL & ",ExchangeRate=:ExchangeRate"
                        End If
                        '[TotalAmountInHomeCurrency] DECIMAL(19,4)  NULL,
                        If oSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            ' Home-currency total, parsed like the other amounts. It is not
                            ' derived here from TotalAmount and ExchangeRate.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesReceipt.TotalAmountInHomeCurrency)))
                            sSQLL = sSQLL & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If
                        '[Memo] NVARCHAR(4095)  NULL,
                        If oSalesReceipt.Memo <> "" Then
                            ' Memo may hold long multi-line text. Binding it as a parameter keeps
                            ' quotes and line breaks out of the SQL text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", oSalesReceipt.Memo))
                            sSQLL = sSQLL & ",Memo=:Memo"
                        End If
                        '[CustomerMsgRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            ' Customer message ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_ListID", oSalesReceipt.CustomerMsgRef_ListID))
                            sSQLL = sSQLL & ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If
                        '[CustomerMsgRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            ' Customer message name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_FullName", oSalesReceipt.CustomerMsgRef_FullName))
                            sSQLL = sSQLL & ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If
                        '[IsToBePrinted] bit(1)  NULL,
                        If oSalesReceipt.IsToBePrinted <> "" Then
                            ' Sent as the raw string, like IsPending.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", oSalesReceipt.IsToBePrinted))
                            sSQLL = sSQLL & ",IsToBePrinted=:IsToBePrinted"
                        End If
                        '[IsToBeEmailed] bit(1)  NULL,
                        If oSalesReceipt.IsToBeEmailed <> "" Then
                            ' Sent as the raw string. An empty value keeps the stored flag.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", oSalesReceipt.IsToBeEmailed))
                            sSQLL = sSQLL & ",IsToBeEmailed=:IsToBeEmailed"
                        End If
                        '[IsTaxIncluded] bit(1)  NULL,
                        If oSalesReceipt.IsTaxIncluded <> "" Then
                            ' The last of the raw-string flags in the SET list.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", oSalesReceipt.IsTaxIncluded))
                            sSQLL = sSQLL & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        '[CustSalesTaxCodeRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            ' Customer tax code ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_ListID", oSalesReceipt.CustSalesTaxCodeRef_ListID))
                            sSQLL = sSQLL & ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If
                        '[CustSalesTaxCodeRef_FullName] NVARCHAR(3)  NULL,
                        If oSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            ' Tax code name, bound as text. Any width limit is left to the
                            ' database.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_FullName", oSalesReceipt.CustSalesTaxCodeRef_FullName))
                            sSQLL = sSQLL & ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If
                        '[DepositToAccountRef_ListID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            ' Deposit account ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", oSalesReceipt.DepositToAccountRef_ListID))
                            sSQLL = sSQLL & ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                        End If
                        '[DepositToAccountRef_FullName] NVARCHAR(159)  NULL,
                        If oSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            ' Deposit account name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", oSalesReceipt.DepositToAccountRef_FullName))
                            sSQLL = sSQLL & ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
                        End If
                        '[CCTII_CreditCardNumber] NVARCHAR(25)  NULL,
                        If oSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            ' The card number is stored as the text received. This method does no
                            ' masking, trimming or format check on it.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", oSalesReceipt.CCTII_CreditCardNumber))
                            sSQLL = sSQLL & ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                        End If
                        '[CCTII_ExpirationMonth] INT  NULL,
                        If oSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            ' The month is bound as text for an integer column. The database
                            ' converts it when the statement runs, so "7" and "07" both arrive as
                            ' 7, and non-numeric text fails there and is logged by the Catch.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", oSalesReceipt.CCTII_ExpirationMonth))
                            sSQLL = sSQLL & ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                        End If
                        '[CCTII_ExpirationYear] INT  NULL,
                        If oSalesReceipt.CCTII_ExpirationYear <> "" Then
                            ' The year is bound as text in the same way as the month.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", oSalesReceipt.CCTII_ExpirationYear))
                            sSQLL = sSQLL & ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                        End If
                        '[CCTII_NameOnCard] NVARCHAR(64)  NULL,
                        If oSalesReceipt.CCTII_NameOnCard <> "" Then
                            ' Name on card, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", oSalesReceipt.CCTII_NameOnCard))
                            sSQLL = sSQLL & ",CCTII_NameOnCard=:CCTII_NameOnCard"
                        End If
                        '[CCTII_CreditCardAddress] NVARCHAR(30)  NULL,
                        If oSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            ' Card billing address, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", oSalesReceipt.CCTII_CreditCardAddress))
                            sSQLL = sSQLL & ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                        End If
                        '[CCTII_CreditCardPostalCode] NVARCHAR(9)  NULL,
                        If oSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            ' Card postal code, bound as text, so leading zeros are kept.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", oSalesReceipt.CCTII_CreditCardPostalCode))
                            sSQLL = sSQLL & ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                        End If
                        '[CCTII_CommercialCardCode] NVARCHAR(30)  NULL,
                        If oSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            ' Commercial card code, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", oSalesReceipt.CCTII_CommercialCardCode))
                            sSQLL = sSQLL & ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                        End If
                        '[CCTII_TransactionMode] NVARCHAR(25)  NULL,
                        If oSalesReceipt.CCTII_TransactionMode <> "" Then
                            ' Transaction mode, bound as text as given.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", oSalesReceipt.CCTII_TransactionMode))
                            sSQLL = sSQLL & ",CCTII_TransactionMode=:CCTII_TransactionMode"
                        End If
                        '[CCTII_CreditCardTxnType] NVARCHAR(25)  NULL,
                        If oSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            ' Card transaction type, bound as text as given.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", oSalesReceipt.CCTII_CreditCardTxnType))
                            sSQLL = sSQLL & ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"
                        End If
                        '[CCTRI_ResultCode] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_ResultCode <> "" Then
                            ' The CCTRI_ fields that follow are written under the same rule as the
                            ' rest: each is set only when non-empty, so a later update without
                            ' result data keeps earlier result values.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", oSalesReceipt.CCTRI_ResultCode))
                            sSQLL = sSQLL & ",CCTRI_ResultCode=:CCTRI_ResultCode"
                        End If
                        '[CCTRI_ResultMessage] NVARCHAR(255)  NULL,
                        If oSalesReceipt.CCTRI_ResultMessage <> "" Then
                            ' Result message, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", oSalesReceipt.CCTRI_ResultMessage))
                            sSQLL = sSQLL & ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                        End If
                        '[CCTRI_CreditCardTransID] NVARCHAR(32)  NULL,
                        If oSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            ' Card transaction ID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", oSalesReceipt.CCTRI_CreditCardTransID))
                            sSQLL = sSQLL & ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                        End If
                        '[CCTRI_MerchantAccountNumber] NVARCHAR(25)  NULL,
                        If oSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            ' Merchant account number, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", oSalesReceipt.CCTRI_MerchantAccountNumber))
                            sSQLL = sSQLL & ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                        End If
                        '[CCTRI_AuthorizationCode] NVARCHAR(32)  NULL,
                        If oSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            ' Authorization code, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", oSalesReceipt.CCTRI_AuthorizationCode))
                            sSQLL = sSQLL & ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                        End If
                        '[CCTRI_AVSStreet] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_AVSStreet <> "" Then
                            ' AVS street result, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", oSalesReceipt.CCTRI_AVSStreet))
                            sSQLL = sSQLL & ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                        End If
                        '[CCTRI_AVSZip] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_AVSZip <> "" Then
                            ' AVS zip result, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", oSalesReceipt.CCTRI_AVSZip))
                            sSQLL = sSQLL & ",CCTRI_AVSZip=:CCTRI_AVSZip"
                        End If
                        '[CCTRI_CardSecurityCodeMatch] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            ' Security code match result, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", oSalesReceipt.CCTRI_CardSecurityCodeMatch))
                            sSQLL = sSQLL & ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                        End If
                        '[CCTRI_ReconBatchID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            ' Reconciliation batch ID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", oSalesReceipt.CCTRI_ReconBatchID))
                            sSQLL = sSQLL & ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                        End If
                        '[CCTRI_PaymentGroupingCode] INT  NULL,
                        If oSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            ' Integer column bound as text. The database converts it, as with the
                            ' expiration fields.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", oSalesReceipt.CCTRI_PaymentGroupingCode))
                            sSQLL = sSQLL & ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                        End If
                        '[CCTRI_PaymentStatus] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            ' Payment status, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", oSalesReceipt.CCTRI_PaymentStatus))
                            sSQLL = sSQLL & ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                        End If
                        '[CCTRI_TxnAuthorizationTime] DATETIME  NULL,
                        If oSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time goes through Convert.ToDateTime like the
                            ' other dates. An unreadable value aborts this receipt before its
                            ' UPDATE runs.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceipt.CCTRI_TxnAuthorizationTime)))
                            sSQLL = sSQLL & ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                        End If
                        '[CCTRI_TxnAuthorizationStamp] BIGINT  NULL,
                        If oSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The BIGINT column is bound as a string, so no .NET integer
                            ' conversion happens here; the database parses the value.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", oSalesReceipt.CCTRI_TxnAuthorizationStamp))
                            ' A long string of digits is sent untouched, with no .NET overflow
                            ' check. The database does any range check when it converts the text.
                            sSQLL = sSQLL & ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                        End If
                        '[CCTRI_ClientTransID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.CCTRI_ClientTransID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", oSalesReceipt.CCTRI_ClientTransID))
                            ' Client transaction ID, bound as text.
                            sSQLL = sSQLL & ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                        End If
                        ' [Other] NVARCHAR(29)  NULL
                        If oSalesReceipt.Other <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other", oSalesReceipt.Other))
                            ' Other, bound as text when present.
                            sSQLL = sSQLL & ",Other=:Other"
                        End If
                        '[ExternalGUID] NVARCHAR(50)  NULL,
                        If oSalesReceipt.ExternalGUID <> "" Then
                            ' Sent as the text held, with no Guid parsing, so braces or letter
                            ' case in the value reach the column as they are.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", oSalesReceipt.ExternalGUID))
                            sSQLL = sSQLL & ",ExternalGUID=:ExternalGUID"
                        End If
                        '[CustomField1] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", oSalesReceipt.CustomField1))
                            ' The fifteen custom fields each follow the general SET rule here: a
                            ' non-empty value overwrites and an empty one is left out.
                            sSQLL = sSQLL & ",CustomField1=:CustomField1"
                        End If
                        '[CustomField2] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", oSalesReceipt.CustomField2))
                            sSQLL = sSQLL & ",CustomField2=:CustomField2"
                        End If
                        '[CustomField3] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", oSalesReceipt.CustomField3))
                            sSQLL = sSQLL & ",CustomField3=:CustomField3"
                        End If
                        '[CustomField4] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", oSalesReceipt.CustomField4))
                            sSQLL = sSQLL & ",CustomField4=:CustomField4"
                        End If
                        '[CustomField5] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", oSalesReceipt.CustomField5))
                            sSQLL = sSQLL & ",CustomField5=:CustomField5"
                        End If
                        '[CustomField6] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", oSalesReceipt.CustomField6))
                            sSQLL = sSQLL & ",CustomField6=:CustomField6"
                        End If
                        '[CustomField7] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", oSalesReceipt.CustomField7))
                            sSQLL = sSQLL & ",CustomField7=:CustomField7"
                        End If
                        '[CustomField8] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", oSalesReceipt.CustomField8))
                            ' CustomField8 sits in the middle of the custom field run. Its
                            ' parameter must still be added between CustomField7 and CustomField9
                            ' to match the text.
                            sSQLL = sSQLL & ",CustomField8=:CustomField8"
                        End If
                        '[CustomField9] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", oSalesReceipt.CustomField9))
                            sSQLL = sSQLL & ",CustomField9=:CustomField9"
                        End If
                        '[CustomField10] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", oSalesReceipt.CustomField10))
                            sSQLL = sSQLL & ",CustomField10=:CustomField10"
                        End If
                        '[CustomField11] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", oSalesReceipt.CustomField11))
                            sSQLL = sSQLL & ",CustomField11=:CustomField11"
                        End If
                        '[CustomField12] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", oSalesReceipt.CustomField12))
                            sSQLL = sSQLL & ",CustomField12=:CustomField12"
                        End If
                        '[CustomField13] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", oSalesReceipt.CustomField13))
                            sSQLL = sSQLL & ",CustomField13=:CustomField13"
                        End If
                        '[CustomField14] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", oSalesReceipt.CustomField14))
                            sSQLL = sSQLL & ",CustomField14=:CustomField14"
                        End If
                        '[CustomField15] NVARCHAR(16)  NULL,
                        If oSalesReceipt.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", oSalesReceipt.CustomField15))
                            ' Last custom field. After it, only UserData and the WHERE placeholder
                            ' can follow.
                            sSQLL = sSQLL & ",CustomField15=:CustomField15"
                        End If
                        '[UserData] NVARCHAR(MAX)  NULL,
                        If oSalesReceipt.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", oSalesReceipt.UserData))
                            ' When present, UserData is the last SET parameter, directly before
                            ' the TxnID parameter of the WHERE clause.
                            sSQLL = sSQLL & ",UserData=:UserData"
                        End If
                        ' Worked example: with TimeCreated empty and only EditSequence and
                        ' RefNumber set, the text "UPDATE salesreceipt Set
                        ' ,EditSequence=:EditSequence,RefNumber=:RefNumber" becomes "UPDATE
                        ' salesreceipt Set EditSequence=:EditSequence,RefNumber=:RefNumber".
                        sSQLL = sSQLL.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        'WHERE
                        If oSalesReceipt.TxnID <> "" Then
                            ' TxnID is added last because its placeholder comes last, after every
                            ' SET item. With positional binding, moving this block up would shift
                            ' every value onto the wrong column.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", oSalesReceipt.TxnID))
                            sSQLL = sSQLL & " WHERE TxnID=:TxnID"
                        End If

                        ' The connection is attached only after all parameters are added. The same
                        ' oConnOracle serves every command in this method.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' CommandText takes the finished sSQLL. sSQLL still holds this text
                        ' afterwards, so the Catch can print it if the execute fails.
                        .CommandText = sSQLL
                    End With
                    ' The counter below goes up only after this returns. A receipt that throws
                    ' counts as neither updated nor added.
                    commandOracle.ExecuteNonQuery()
                    ' Disposed after a successful execute. On failure, control jumps to the Catch,
                    ' which disposes it instead.
                    commandOracle.Dispose()
                    ' Updated and added counts are kept apart, so a batch of 5 receipts of which 2
                    ' already existed ends with gRowsUpdated 2 and gRowsAdded 3, if nothing fails.
                    gRowsUpdated += 1
                Else

                    ' Cleared for each receipt so that the previous receipt's column list does not
                    ' leak into this INSERT.
                    sSQLI = ""
                    ' Cleared together with sSQLI; the two must start empty together to grow in
                    ' step.
                    sSQLV = ""
                    ' Only the opening of the statement. The column and value lists are built
                    ' separately and joined to it once, after the last field.
                    sSQLL = "INSERT INTO salesreceipt ( "
                    ' A new command is created for each statement, so no parameters carry over
                    ' from the previous one.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()

                    With commandOracle
                        ' As on the update path, the new command has no parameters yet, so this
                        ' Clear removes nothing.
                        .Parameters.Clear()

                        'INSERT RECORD IF IT DOES NOT EXIST
                        If oSalesReceipt.TxnID <> "" Then
                            ' TxnID is the only entry written without a leading comma in both the
                            ' column list and the value list. It must stay first and be non-empty
                            ' for the INSERT to parse.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", oSalesReceipt.TxnID))

                            sSQLI = sSQLI & "TxnID"
                            ' Unlike the UPDATE, which ends with TxnID in the WHERE clause, the
                            ' INSERT carries TxnID first, so here it is parameter one.
                            sSQLV = sSQLV & ":TxnID"
                        End If

                        If oSalesReceipt.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(oSalesReceipt.TimeCreated)))

                            ' Worked example: TxnID and TimeCreated set gives sSQLI
                            ' "TxnID,TimeCreated" and sSQLV ":TxnID,:TimeCreated", with the two
                            ' parameters added in that order.
                            sSQLI = sSQLI & ",TimeCreated"
                            sSQLV = sSQLV & ",:TimeCreated"
                        End If

                        If oSalesReceipt.TimeModified <> "" Then
                            ' Parsed under the current culture before the statement is built. A
                            ' failure here leaves sSQLL as just "INSERT INTO salesreceipt ( ",
                            ' which is what the Catch logs.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(oSalesReceipt.TimeModified)))

                            sSQLI = sSQLI & ",TimeModified"
                            sSQLV = sSQLV & ",:TimeModified"
                        End If

                        If oSalesReceipt.EditSequence <> "" Then
                            ' On insert an empty optional column is left out entirely, so the
                            ' database stores the column's default, or NULL when it has none.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", oSalesReceipt.EditSequence))

                            sSQLI = sSQLI & ",EditSequence"
                            sSQLV = sSQLV & ",:EditSequence"
                        End If

                        If oSalesReceipt.TxnNumber <> "" Then
                            ' Bound as text for an integer column, as on the update path.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", oSalesReceipt.TxnNumber))

                            sSQLI = sSQLI & ",TxnNumber"
                            sSQLV = sSQLV & ",:TxnNumber"
                        End If

                        If oSalesReceipt.CustomerRef_ListID <> "" Then
                            ' Reference halves are listed independently on insert too; a receipt
                            ' may create the row with only the ListID or only the FullName.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", oSalesReceipt.CustomerRef_ListID))

                            sSQLI = sSQLI & ",CustomerRef_ListID"
                            sSQLV = sSQLV & ",:CustomerRef_ListID"
                        End If

                        If oSalesReceipt.CustomerRef_FullName <> "" Then
                            ' Customer name, added to the column list only when non-empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", oSalesReceipt.CustomerRef_FullName))

                            sSQLI = sSQLI & ",CustomerRef_FullName"
                            sSQLV = sSQLV & ",:CustomerRef_FullName"
                        End If

                        If oSalesReceipt.ClassRef_ListID <> "" Then
                            ' Class ListID, independent of ClassRef_FullName.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", oSalesReceipt.ClassRef_ListID))

                            sSQLI = sSQLI & ",ClassRef_ListID"
                            sSQLV = sSQLV & ",:ClassRef_ListID"
                        End If

                        If oSalesReceipt.ClassRef_FullName <> "" Then
                            ' Class name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", oSalesReceipt.ClassRef_FullName))

                            sSQLI = sSQLI & ",ClassRef_FullName"
                            sSQLV = sSQLV & ",:ClassRef_FullName"
                        End If

                        If oSalesReceipt.TemplateRef_ListID <> "" Then
                            ' Template ListID, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_ListID", oSalesReceipt.TemplateRef_ListID))

                            sSQLI = sSQLI & ",TemplateRef_ListID"
                            sSQLV = sSQLV & ",:TemplateRef_ListID"
                        End If

                        If oSalesReceipt.TemplateRef_FullName <> "" Then
                            ' Template name, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateRef_FullName", oSalesReceipt.TemplateRef_FullName))

                            sSQLI = sSQLI & ",TemplateRef_FullName"
                            sSQLV = sSQLV & ",:TemplateRef_FullName"
                        End If

                        If oSalesReceipt.TxnDate <> "" Then
                            ' Same culture-dependent date parse as on the update path.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(oSalesReceipt.TxnDate)))

                            sSQLI = sSQLI & ",TxnDate"
                            sSQLV = sSQLV & ",:TxnDate"
                        End If

                        If oSalesReceipt.RefNumber <> "" Then
                            ' RefNumber text, kept with any leading zeros.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", oSalesReceipt.RefNumber))

                            sSQLI = sSQLI & ",RefNumber"
                            sSQLV = sSQLV & ",:RefNumber"
                        End If

                        If oSalesReceipt.BillAddress_Addr1 <> "" Then
                            ' This value reaches the BillAddress_Addr1 column by position, because
                            ' it is added right after RefNumber and right before
                            ' BillAddress_Addr2, in step with both lists.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter(",BillAddress_Addr1", oSalesReceipt.BillAddress_Addr1))

                            sSQLI = sSQLI & ",BillAddress_Addr1"
                            sSQLV = sSQLV & ",:BillAddress_Addr1"
                        End If

                        If oSalesReceipt.BillAddress_Addr2 <> "" Then
                            ' Each bill address line is optional on insert; a missing line simply
                            ' leaves its column out of the INSERT.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr2", oSalesReceipt.BillAddress_Addr2))

                            sSQLI = sSQLI & ",BillAddress_Addr2"
                            sSQLV = sSQLV & ",:BillAddress_Addr2"
                        End If

                        If oSalesReceipt.BillAddress_Addr3 <> "" Then
                            ' Third bill line, listed only when present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr3", oSalesReceipt.BillAddress_Addr3))

                            sSQLI = sSQLI & ",BillAddress_Addr3"
                            sSQLV = sSQLV & ",:BillAddress_Addr3"
                        End If

                        If oSalesReceipt.BillAddress_Addr4 <> "" Then
                            ' Fourth bill line, listed only when present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr4", oSalesReceipt.BillAddress_Addr4))

                            sSQLI = sSQLI & ",BillAddress_Addr4"
                            sSQLV = sSQLV & ",:BillAddress_Addr4"
                        End If

                        If oSalesReceipt.BillAddress_Addr5 <> "" Then
                            ' Fifth bill line, listed only when present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Addr5", oSalesReceipt.BillAddress_Addr5))

                            sSQLI = sSQLI & ",BillAddress_Addr5"
                            sSQLV = sSQLV & ",:BillAddress_Addr5"
                        End If

                        If oSalesReceipt.BillAddress_City <> "" Then
                            ' City, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_City", oSalesReceipt.BillAddress_City))

                            sSQLI = sSQLI & ",BillAddress_City"
                            sSQLV = sSQLV & ",:BillAddress_City"
                        End If

                        If oSalesReceipt.BillAddress_State <> "" Then
                            ' State, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_State", oSalesReceipt.BillAddress_State))

                            sSQLI = sSQLI & ",BillAddress_State"
                            sSQLV = sSQLV & ",:BillAddress_State"
                        End If

                        If oSalesReceipt.BillAddress_PostalCode <> "" Then
                            ' Postal code as text, leading zeros kept.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_PostalCode", oSalesReceipt.BillAddress_PostalCode))

                            sSQLI = sSQLI & ",BillAddress_PostalCode"
                            sSQLV = sSQLV & ",:BillAddress_PostalCode"
                        End If

                        If oSalesReceipt.BillAddress_Country <> "" Then
                            ' Country, bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Country", oSalesReceipt.BillAddress_Country))

                            sSQLI = sSQLI & ",BillAddress_Country"
                            sSQLV = sSQLV & ",:BillAddress_Country"
                        End If

                        If oSalesReceipt.BillAddress_Note <> "" Then
                            ' Bill address note, bound as a parameter with no escaping needed.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillAddress_Note", oSalesReceipt.BillAddress_Note))

                            sSQLI = sSQLI & ",BillAddress_Note"
                            sSQLV = sSQLV & ",:BillAddress_Note"
                        End If

                        If oSalesReceipt.ShipAddress_Addr1 <> "" Then
                            ' The ship address follows the bill address in the same field order as
                            ' on the update path.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", oSalesReceipt.ShipAddress_Addr1))

                            sSQLI = sSQLI & ",ShipAddress_Addr1"
                            sSQLV = sSQLV & ",:ShipAddress_Addr1"
                        End If

                        If oSalesReceipt.ShipAddress_Addr2 <> "" Then
                            ' Second ship line.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", oSalesReceipt.ShipAddress_Addr2))

                            sSQLI = sSQLI & ",ShipAddress_Addr2"
                            sSQLV = sSQLV & ",:ShipAddress_Addr2"
                        End If

                        If oSalesReceipt.ShipAddress_Addr3 <> "" Then
                            ' Third ship line.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", oSalesReceipt.ShipAddress_Addr3))

                            sSQLI = sSQLI & ",ShipAddress_Addr3"
                            sSQLV = sSQLV & ",:ShipAddress_Addr3"
                        End If

                        If oSalesReceipt.ShipAddress_Addr4 <> "" Then
                            ' Fourth ship line.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", oSalesReceipt.ShipAddress_Addr4))

                            sSQLI = sSQLI & ",ShipAddress_Addr4"
                            sSQLV = sSQLV & ",:ShipAddress_Addr4"
                        End If

                        If oSalesReceipt.ShipAddress_Addr5 <> "" Then
                            ' Fifth ship line.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", oSalesReceipt.ShipAddress_Addr5))

                            sSQLI = sSQLI & ",ShipAddress_Addr5"
                            sSQLV = sSQLV & ",:ShipAddress_Addr5"
                        End If

                        If oSalesReceipt.ShipAddress_City <> "" Then
                            ' Ship city.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", oSalesReceipt.ShipAddress_City))

                            sSQLI = sSQLI & ",ShipAddress_City"
                            sSQLV = sSQLV & ",:ShipAddress_City"
                        End If

                        If oSalesReceipt.ShipAddress_State <> "" Then
                            ' Ship state.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", oSalesReceipt.ShipAddress_State))

                            sSQLI = sSQLI & ",ShipAddress_State"
                            sSQLV = sSQLV & ",:ShipAddress_State"
                        End If

                        If oSalesReceipt.ShipAddress_PostalCode <> "" Then
                            ' Ship postal code, as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", oSalesReceipt.ShipAddress_PostalCode))

                            sSQLI = sSQLI & ",ShipAddress_PostalCode"
                            sSQLV = sSQLV & ",:ShipAddress_PostalCode"
                        End If

                        If oSalesReceipt.ShipAddress_Country <> "" Then
                            ' Ship country.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", oSalesReceipt.ShipAddress_Country))

                            sSQLI = sSQLI & ",ShipAddress_Country"
                            sSQLV = sSQLV & ",:ShipAddress_Country"
                        End If

                        If oSalesReceipt.ShipAddress_Note <> "" Then
                            ' Ship note, bound as a parameter.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", oSalesReceipt.ShipAddress_Note))

                            sSQLI = sSQLI & ",ShipAddress_Note"
                            sSQLV = sSQLV & ",:ShipAddress_Note"
                        End If

                        If oSalesReceipt.IsPending <> "" Then
                            ' Raw string flag on insert, as on update.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPending", oSalesReceipt.IsPending))

                            sSQLI = sSQLI & ",IsPending"
                            sSQLV = sSQLV & ",:IsPending"
                        End If

                        If oSalesReceipt.CheckNumber <> "" Then
                            ' Check number as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CheckNumber", oSalesReceipt.CheckNumber))

                            sSQLI = sSQLI & ",CheckNumber"
                            sSQLV = sSQLV & ",:CheckNumber"
                        End If

                        If oSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            ' Payment method ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", oSalesReceipt.PaymentMethodRef_ListID))

                            sSQLI = sSQLI & ",PaymentMethodRef_ListID"
                            sSQLV = sSQLV & ",:PaymentMethodRef_ListID"
                        End If

                        If oSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            ' Payment method name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", oSalesReceipt.PaymentMethodRef_FullName))

                            sSQLI = sSQLI & ",PaymentMethodRef_FullName"
                            sSQLV = sSQLV & ",:PaymentMethodRef_FullName"
                        End If

                        If oSalesReceipt.DueDate <> "" Then
                            ' Due date, parsed under the current culture.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", Convert.ToDateTime(oSalesReceipt.DueDate)))

                            sSQLI = sSQLI & ",DueDate"
                            sSQLV = sSQLV & ",:DueDate"
                        End If

                        If oSalesReceipt.SalesRepRef_ListID <> "" Then
                            ' Sales rep ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_ListID", oSalesReceipt.SalesRepRef_ListID))

                            sSQLI = sSQLI & ",SalesRepRef_ListID"
                            sSQLV = sSQLV & ",:SalesRepRef_ListID"
                        End If

                        If oSalesReceipt.SalesRepRef_FullName <> "" Then
                            ' Sales rep name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesRepRef_FullName", oSalesReceipt.SalesRepRef_FullName))

                            sSQLI = sSQLI & ",SalesRepRef_FullName"
                            sSQLV = sSQLV & ",:SalesRepRef_FullName"
                        End If

                        If oSalesReceipt.ShipDate <> "" Then
                            ' Ship date, parsed under the current culture.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipDate", Convert.ToDateTime(oSalesReceipt.ShipDate)))

                            sSQLI = sSQLI & ",ShipDate"
                            sSQLV = sSQLV & ",:ShipDate"
                        End If

                        If oSalesReceipt.ShipMethodRef_ListID <> "" Then
                            ' Ship method ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_ListID", oSalesReceipt.ShipMethodRef_ListID))

                            sSQLI = sSQLI & ",ShipMethodRef_ListID"
                            sSQLV = sSQLV & ",:ShipMethodRef_ListID"
                        End If

                        If oSalesReceipt.ShipMethodRef_FullName <> "" Then
                            ' Ship method name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipMethodRef_FullName", oSalesReceipt.ShipMethodRef_FullName))

                            sSQLI = sSQLI & ",ShipMethodRef_FullName"
                            sSQLV = sSQLV & ",:ShipMethodRef_FullName"
                        End If

                        If oSalesReceipt.FOB <> "" Then
                            ' FOB text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FOB", oSalesReceipt.FOB))

                            sSQLI = sSQLI & ",FOB"
                            sSQLV = sSQLV & ",:FOB"
                        End If

                        If oSalesReceipt.Subtotal <> "" Then
                            ' Subtotal is parsed with Convert.ToDecimal, so a malformed amount
                            ' stops this INSERT before it is sent.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Subtotal", Convert.ToDecimal(oSalesReceipt.Subtotal)))

                            sSQLI = sSQLI & ",Subtotal"
                            sSQLV = sSQLV & ",:Subtotal"
                        End If

                        If oSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            ' Sales tax item ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_ListID", oSalesReceipt.ItemSalesTaxRef_ListID))

                            sSQLI = sSQLI & ",ItemSalesTaxRef_ListID"
                            sSQLV = sSQLV & ",:ItemSalesTaxRef_ListID"
                        End If

                        If oSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            ' Sales tax item name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemSalesTaxRef_FullName", oSalesReceipt.ItemSalesTaxRef_FullName))

                            sSQLI = sSQLI & ",ItemSalesTaxRef_FullName"
                            sSQLV = sSQLV & ",:ItemSalesTaxRef_FullName"
                        End If


                        If oSalesReceipt.SalesTaxPercentage <> "" Then
                            ' Percentage stored as parsed, not scaled.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxPercentage", Convert.ToDecimal(oSalesReceipt.SalesTaxPercentage)))

                            sSQLI = sSQLI & ",SalesTaxPercentage"
                            sSQLV = sSQLV & ",:SalesTaxPercentage"
                        End If

                        If oSalesReceipt.SalesTaxTotal <> "" Then
                            ' Tax total parsed as a decimal.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxTotal", Convert.ToDecimal(oSalesReceipt.SalesTaxTotal)))

                            sSQLI = sSQLI & ",SalesTaxTotal"
                            sSQLV = sSQLV & ",:SalesTaxTotal"
                        End If

                        If oSalesReceipt.TotalAmount <> "" Then
                            ' Total amount parsed as a decimal and stored as sent, with no
                            ' cross-check against the other amounts.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(oSalesReceipt.TotalAmount)))

                            sSQLI = sSQLI & ",TotalAmount"
                            sSQLV = sSQLV & ",:TotalAmount"
                        End If

                        If oSalesReceipt.CurrencyRef_ListID <> "" Then
                            ' Currency ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", oSalesReceipt.CurrencyRef_ListID))

                            sSQLI = sSQLI & ",CurrencyRef_ListID"
                            sSQLV = sSQLV & ",:CurrencyRef_ListID"
                        End If

                        If oSalesReceipt.CurrencyRef_FullName <> "" Then
                            ' Currency name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", oSalesReceipt.CurrencyRef_FullName))

                            sSQLI = sSQLI & ",CurrencyRef_FullName"
                            sSQLV = sSQLV & ",:CurrencyRef_FullName"
                        End If

                        If oSalesReceipt.ExchangeRate <> "" Then
                            ' Exchange rate parsed as a decimal under the current culture.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(oSalesReceipt.ExchangeRate)))

                            sSQLI = sSQLI & ",ExchangeRate"
                            sSQLV = sSQLV & ",:ExchangeRate"
                        End If

                        If oSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            ' Home-currency total parsed as a decimal.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesReceipt.TotalAmountInHomeCurrency)))

                            sSQLI = sSQLI & ",TotalAmountInHomeCurrency"
                            sSQLV = sSQLV & ",:TotalAmountInHomeCurrency"
                        End If

                        If oSalesReceipt.Memo <> "" Then
                            ' Memo, bound as a parameter.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", oSalesReceipt.Memo))

                            sSQLI = sSQLI & ",Memo"
                            sSQLV = sSQLV & ",:Memo"
                        End If

                        If oSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            ' Customer message ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_ListID", oSalesReceipt.CustomerMsgRef_ListID))

                            sSQLI = sSQLI & ",CustomerMsgRef_ListID"
                            sSQLV = sSQLV & ",:CustomerMsgRef_ListID"
                        End If

                        If oSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            ' Customer message name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerMsgRef_FullName", oSalesReceipt.CustomerMsgRef_FullName))

                            sSQLI = sSQLI & ",CustomerMsgRef_FullName"
                            sSQLV = sSQLV & ",:CustomerMsgRef_FullName"
                        End If

                        If oSalesReceipt.IsToBePrinted <> "" Then
                            ' Raw string flag.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBePrinted", oSalesReceipt.IsToBePrinted))

                            sSQLI = sSQLI & ",IsToBePrinted"
                            sSQLV = sSQLV & ",:IsToBePrinted"
                        End If

                        If oSalesReceipt.IsToBeEmailed <> "" Then
                            ' Raw string flag.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsToBeEmailed", oSalesReceipt.IsToBeEmailed))

                            sSQLI = sSQLI & ",IsToBeEmailed"
                            sSQLV = sSQLV & ",:IsToBeEmailed"
                        End If

                        If oSalesReceipt.IsTaxIncluded <> "" Then
                            ' Raw string flag.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxIncluded", oSalesReceipt.IsTaxIncluded))

                            sSQLI = sSQLI & ",IsTaxIncluded"
                            sSQLV = sSQLV & ",:IsTaxIncluded"
                        End If

                        If oSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            ' Customer tax code ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_ListID", oSalesReceipt.CustSalesTaxCodeRef_ListID))

                            sSQLI = sSQLI & ",CustSalesTaxCodeRef_ListID"
                            sSQLV = sSQLV & ",:CustSalesTaxCodeRef_ListID"
                        End If

                        If oSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            ' Customer tax code name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustSalesTaxCodeRef_FullName", oSalesReceipt.CustSalesTaxCodeRef_FullName))

                            sSQLI = sSQLI & ",CustSalesTaxCodeRef_FullName"
                            sSQLV = sSQLV & ",:CustSalesTaxCodeRef_FullName"
                        End If

                        If oSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            ' Deposit account ListID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", oSalesReceipt.DepositToAccountRef_ListID))

                            sSQLI = sSQLI & ",DepositToAccountRef_ListID"
                            sSQLV = sSQLV & ",:DepositToAccountRef_ListID"
                        End If

                        If oSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            ' Deposit account name.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", oSalesReceipt.DepositToAccountRef_FullName))

                            sSQLI = sSQLI & ",DepositToAccountRef_FullName"
                            sSQLV = sSQLV & ",:DepositToAccountRef_FullName"
                        End If

                        If oSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            ' Card number stored as received, with no masking in this method.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", oSalesReceipt.CCTII_CreditCardNumber))

                            sSQLI = sSQLI & ",CCTII_CreditCardNumber"
                            sSQLV = sSQLV & ",:CCTII_CreditCardNumber"
                        End If

                        If oSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            ' Integer column bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", oSalesReceipt.CCTII_ExpirationMonth))

                            sSQLI = sSQLI & ",CCTII_ExpirationMonth"
                            sSQLV = sSQLV & ",:CCTII_ExpirationMonth"
                        End If

                        If oSalesReceipt.CCTII_ExpirationYear <> "" Then
                            ' Integer column bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", oSalesReceipt.CCTII_ExpirationYear))

                            sSQLI = sSQLI & ",CCTII_ExpirationYear"
                            sSQLV = sSQLV & ",:CCTII_ExpirationYear"
                        End If

                        If oSalesReceipt.CCTII_NameOnCard <> "" Then
                            ' Name on card.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", oSalesReceipt.CCTII_NameOnCard))

                            sSQLI = sSQLI & ",CCTII_NameOnCard"
                            sSQLV = sSQLV & ",:CCTII_NameOnCard"
                        End If

                        If oSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            ' Card billing address.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", oSalesReceipt.CCTII_CreditCardAddress))

                            sSQLI = sSQLI & ",CCTII_CreditCardAddress"
                            sSQLV = sSQLV & ",:CCTII_CreditCardAddress"
                        End If

                        If oSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            ' Card postal code as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", oSalesReceipt.CCTII_CreditCardPostalCode))

                            sSQLI = sSQLI & ",CCTII_CreditCardPostalCode"
                            sSQLV = sSQLV & ",:CCTII_CreditCardPostalCode"
                        End If


                        If oSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            ' Commercial card code.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", oSalesReceipt.CCTII_CommercialCardCode))

                            sSQLI = sSQLI & ",CCTII_CommercialCardCode"
                            sSQLV = sSQLV & ",:CCTII_CommercialCardCode"
                        End If


                        If oSalesReceipt.CCTII_TransactionMode <> "" Then
                            ' Transaction mode.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", oSalesReceipt.CCTII_TransactionMode))

                            sSQLI = sSQLI & ",CCTII_TransactionMode"
                            sSQLV = sSQLV & ",:CCTII_TransactionMode"
                        End If


                        If oSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            ' Card transaction type.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", oSalesReceipt.CCTII_CreditCardTxnType))

                            sSQLI = sSQLI & ",CCTII_CreditCardTxnType"
                            sSQLV = sSQLV & ",:CCTII_CreditCardTxnType"
                        End If

                        If oSalesReceipt.CCTRI_ResultCode <> "" Then
                            ' The result fields below follow the optional-column rule: left out of
                            ' the INSERT when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", oSalesReceipt.CCTRI_ResultCode))

                            sSQLI = sSQLI & ",CCTRI_ResultCode"
                            sSQLV = sSQLV & ",:CCTRI_ResultCode"
                        End If

                        If oSalesReceipt.CCTRI_ResultMessage <> "" Then
                            ' Result message.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", oSalesReceipt.CCTRI_ResultMessage))

                            sSQLI = sSQLI & ",CCTRI_ResultMessage"
                            sSQLV = sSQLV & ",:CCTRI_ResultMessage"
                        End If


                        If oSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            ' Card transaction ID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", oSalesReceipt.CCTRI_CreditCardTransID))

                            sSQLI = sSQLI & ",CCTRI_CreditCardTransID"
                            sSQLV = sSQLV & ",:CCTRI_CreditCardTransID"
                        End If


                        If oSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            ' Merchant account number.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", oSalesReceipt.CCTRI_MerchantAccountNumber))

                            sSQLI = sSQLI & ",CCTRI_MerchantAccountNumber"
                            sSQLV = sSQLV & ",:CCTRI_MerchantAccountNumber"
                        End If


                        If oSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            ' Authorization code.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", oSalesReceipt.CCTRI_AuthorizationCode))

                            sSQLI = sSQLI & ",CCTRI_AuthorizationCode"
                            sSQLV = sSQLV & ",:CCTRI_AuthorizationCode"
                        End If

                        If oSalesReceipt.CCTRI_AVSStreet <> "" Then
                            ' AVS street result.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", oSalesReceipt.CCTRI_AVSStreet))

                            sSQLI = sSQLI & ",CCTRI_AVSStreet"
                            sSQLV = sSQLV & ",:CCTRI_AVSStreet"
                        End If

                        If oSalesReceipt.CCTRI_AVSZip <> "" Then
                            ' AVS zip result.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", oSalesReceipt.CCTRI_AVSZip))

                            sSQLI = sSQLI & ",CCTRI_AVSZip"
                            sSQLV = sSQLV & ",:CCTRI_AVSZip"
                        End If

                        If oSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            ' Security code match.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", oSalesReceipt.CCTRI_CardSecurityCodeMatch))

                            sSQLI = sSQLI & ",CCTRI_CardSecurityCodeMatch"
                            sSQLV = sSQLV & ",:CCTRI_CardSecurityCodeMatch"
                        End If

                        If oSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            ' Reconciliation batch ID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", oSalesReceipt.CCTRI_ReconBatchID))

                            sSQLI = sSQLI & ",CCTRI_ReconBatchID"
                            sSQLV = sSQLV & ",:CCTRI_ReconBatchID"
                        End If


                        If oSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            ' Integer column bound as text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", oSalesReceipt.CCTRI_PaymentGroupingCode))

                            sSQLI = sSQLI & ",CCTRI_PaymentGroupingCode"
                            sSQLV = sSQLV & ",:CCTRI_PaymentGroupingCode"
                        End If

                        If oSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            ' Payment status.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", oSalesReceipt.CCTRI_PaymentStatus))

                            sSQLI = sSQLI & ",CCTRI_PaymentStatus"
                            sSQLV = sSQLV & ",:CCTRI_PaymentStatus"
                        End If

                        If oSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            ' Authorization time, parsed under the current culture.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceipt.CCTRI_TxnAuthorizationTime)))

                            sSQLI = sSQLI & ",CCTRI_TxnAuthorizationTime"
                            sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationTime"
                        End If

                        If oSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' Bound as text and converted by the database.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", oSalesReceipt.CCTRI_TxnAuthorizationStamp))

                            sSQLI = sSQLI & ",CCTRI_TxnAuthorizationStamp"
                            sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationStamp"
                        End If

                        If oSalesReceipt.CCTRI_ClientTransID <> "" Then
                            ' Client transaction ID.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", oSalesReceipt.CCTRI_ClientTransID))

                            sSQLI = sSQLI & ",CCTRI_ClientTransID"
                            sSQLV = sSQLV & ",:CCTRI_ClientTransID"
                        End If

                        If oSalesReceipt.Other <> "" Then
                            ' Other, listed only when present.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other", oSalesReceipt.Other))

                            sSQLI = sSQLI & ",Other"
                            sSQLV = sSQLV & ",:Other"
                        End If

                        If oSalesReceipt.ExternalGUID <> "" Then
                            ' External GUID as text, with no parsing.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", oSalesReceipt.ExternalGUID))

                            sSQLI = sSQLI & ",ExternalGUID"
                            sSQLV = sSQLV & ",:ExternalGUID"
                        End If

                        If oSalesReceipt.CustomField1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", oSalesReceipt.CustomField1))
                        Else
                            ' Unlike the other columns, custom fields are always listed in the
                            ' INSERT and get DBNull when empty, so this block always adds fifteen
                            ' placeholders. On the update path an empty custom field is left out
                            ' and the stored value stays.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", Convert.DBNull))
                        End If
                        ' The column and placeholder are appended outside the If, so they are
                        ' listed whether the field is empty or not. The If above chooses only the
                        ' bound value.
                        sSQLI = sSQLI & ",CustomField1"
                        sSQLV = sSQLV & ",:CustomField1"

                        If oSalesReceipt.CustomField2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", oSalesReceipt.CustomField2))
                        Else
                            ' An empty CustomField2 binds DBNull at this position, which keeps the
                            ' positional count equal to the placeholder count.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField2"
                        sSQLV = sSQLV & ",:CustomField2"

                        If oSalesReceipt.CustomField3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", oSalesReceipt.CustomField3))
                        Else
                            ' DBNull keeps CustomField3 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField3"
                        sSQLV = sSQLV & ",:CustomField3"

                        If oSalesReceipt.CustomField4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", oSalesReceipt.CustomField4))
                        Else
                            ' DBNull keeps CustomField4 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField4"
                        sSQLV = sSQLV & ",:CustomField4"

                        If oSalesReceipt.CustomField5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", oSalesReceipt.CustomField5))
                        Else
                            ' DBNull keeps CustomField5 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField5"
                        sSQLV = sSQLV & ",:CustomField5"

                        If oSalesReceipt.CustomField6 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", oSalesReceipt.CustomField6))
                        Else
                            ' DBNull keeps CustomField6 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField6"
                        sSQLV = sSQLV & ",:CustomField6"

                        If oSalesReceipt.CustomField7 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", oSalesReceipt.CustomField7))
                        Else
                            ' DBNull keeps CustomField7 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField7"
                        sSQLV = sSQLV & ",:CustomField7"

                        If oSalesReceipt.CustomField8 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", oSalesReceipt.CustomField8))
                        Else
                            ' DBNull keeps CustomField8 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField8"
                        sSQLV = sSQLV & ",:CustomField8"

                        If oSalesReceipt.CustomField9 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", oSalesReceipt.CustomField9))
                        Else
                            ' DBNull keeps CustomField9 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField9"
                        sSQLV = sSQLV & ",:CustomField9"

                        If oSalesReceipt.CustomField10 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", oSalesReceipt.CustomField10))
                        Else
                            ' DBNull keeps CustomField10 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField10"
                        sSQLV = sSQLV & ",:CustomField10"

                        If oSalesReceipt.CustomField11 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", oSalesReceipt.CustomField11))
                        Else
                            ' DBNull keeps CustomField11 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField11"
                        sSQLV = sSQLV & ",:CustomField11"

                        If oSalesReceipt.CustomField12 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", oSalesReceipt.CustomField12))
                        Else
                            ' DBNull keeps CustomField12 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField12"
                        sSQLV = sSQLV & ",:CustomField12"

                        If oSalesReceipt.CustomField13 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", oSalesReceipt.CustomField13))
                        Else
                            ' DBNull keeps CustomField13 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField13"
                        sSQLV = sSQLV & ",:CustomField13"

                        If oSalesReceipt.CustomField14 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", oSalesReceipt.CustomField14))
                        Else
                            ' DBNull keeps CustomField14 in place when empty.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField14"
                        sSQLV = sSQLV & ",:CustomField14"

                        If oSalesReceipt.CustomField15 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", oSalesReceipt.CustomField15))
                        Else
                            ' After CustomField15 the parameter count is at least fifteen more
                            ' than before the custom fields, whatever the receipt holds.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", Convert.DBNull))
                        End If
                        sSQLI = sSQLI & ",CustomField15"
                        sSQLV = sSQLV & ",:CustomField15"

                        ' UserData is written only when non-empty, on both the update and the
                        ' insert path.
                        If oSalesReceipt.UserData <> "" Then
                            ' When present, UserData is the last column and the last parameter of
                            ' the header INSERT.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", oSalesReceipt.UserData))

                            sSQLI = sSQLI & ",UserData"
                            sSQLV = sSQLV & ",:UserData"
                        End If

                        ' Worked example: with only TxnID, TimeCreated and the custom fields set,
                        ' this builds "INSERT INTO salesreceipt (
                        ' TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' :TxnID,:TimeCreated,:CustomField1,...,:CustomField15 )".
                        sSQLL = sSQLL & sSQLI & " ) VALUES ( " & sSQLV & " )"

                        ' As on the update path, the shared connection is attached only after the
                        ' text and parameters are complete.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' The joined text becomes the command text, and sSQLL keeps it for the
                        ' Catch to print if the execute fails.
                        .CommandText = sSQLL
                    End With
                    ' The counter below goes up only after this returns, so a failed insert is not
                    ' counted in gRowsAdded.
                    commandOracle.ExecuteNonQuery()
                    ' Disposed only on success. On failure, the Catch disposes the command through
                    ' the same variable.
                    commandOracle.Dispose()
                    ' Counted as added only after the INSERT returned, so gRowsAdded +
                    ' gRowsUpdated is the number of headers written so far.
                    gRowsAdded += 1
                End If

                ' Progress is rows written so far against gtotalRecord: with 3 added and 2 updated
                ' it reports 5. A receipt that failed raises no RecordEvent.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                'Total Line count
                tLineCount = tLineCount + oSalesReceipt.salesReceiptLineRetList.Count
                ' These sums run only after the header write succeeded, so lines of failed
                ' receipts are not counted. Receipts with 4 and 2 lines give tLineCount 6.
                tGroupLineCount = tGroupLineCount + oSalesReceipt.salesReceiptLineGroupRetList.Count

            Catch ex As Exception
                ' commandOracle may already have been disposed by the time of the failure, for
                ' example after the COUNT query. A second Dispose call is allowed for .NET
                ' disposables.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' Logs the TxnID together with sSQLL as it stood when the error occurred. If a
                ' value failed to convert, that is a partly built statement.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oSalesReceipt.TxnID & ". " & sSQLL & " " & ex.Message, gMyName, False)
                ' Also recorded through NewError under TableNameQB, with the exception message
                ' only.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next

        'Popuate line table
        If gSupportSubTablesPopulate = True Then

            ' The line pass starts only after every header has been written. It walks the whole
            ' list again, including receipts whose header write failed above.
            For Each oSalesReceipt As SalesReceipt In _salesReceiptList


                ' A receipt with no lines also skips the delete, so any line rows already stored
                ' for it stay in the table.
                If oSalesReceipt.salesReceiptLineRetList.Count > 0 Then

                    ' One Try covers all lines of a receipt. A failure on one line stops the rest
                    ' of that receipt's lines, and the lines inserted after the delete stay.
                    Try
                        ' Checked once per receipt, before its delete, so a receipt's lines are
                        ' never left half replaced by a cancel.
                        If gCancel = True Then
                            ' CancelEvent fires here too, so listeners see the same signal whether
                            ' the cancel came during headers or lines.
                            RaiseEvent CancelEvent()
                            ' Leaves at once: this receipt's delete does not run, and the group
                            ' pass is skipped for every receipt.
                            Exit Sub
                        End If

                        ' Runs before the inserts so that sending a receipt again replaces its
                        ' lines instead of adding a second copy of each.
                        DeleteChildRecordFromDB("salesreceiptlineret", oSalesReceipt.TxnID)

                        ' Tells listeners which child table is now being filled. It is raised per
                        ' receipt, not once for the whole pass.
                        RaiseEvent ChildTableEvent("SalesReceiptLineRet")
                        ' Raised once per receipt that has lines, after its delete.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")
                        ' Declared inside the Try, so it starts at 0 again for each receipt.
                        Dim vlines As Long = 0

                        'add
                        For Each oSalesReceiptLineRet As SalesReceiptLineRet In oSalesReceipt.salesReceiptLineRetList
                            ' Incremented before the event, so the first line of a receipt reports
                            ' 1 and a receipt with 3 lines reports 1, 2 and 3.
                            vlines += 1
                            ' vlines counts within this receipt only. tLineCount is the total
                            ' built in the header loop.
                            RaiseEvent ChildRecordEvent(vlines, tLineCount)

                            ' Reset for every line, so each line gets its own INSERT text.
                            sSQLI = ""
                            sSQLV = ""
                            ' Each line becomes a separate single-row INSERT.
                            sSQLL = "INSERT INTO salesreceiptlineret ( "

                            ' A fresh command for each line; nothing from the previous line's
                            ' parameters carries over.
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()

                            With commandOracle
                                ' The new command has no parameters, so this Clear removes
                                ' nothing.
                                .Parameters.Clear()

                                'INSERT RECORD IF IT DOES NOT EXIST
                                If oSalesReceiptLineRet.TxnLineID <> "" Then
                                    ' Same rule as the header insert: TxnLineID is the only entry
                                    ' with no leading comma, so it stays first and must be
                                    ' non-empty.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", oSalesReceiptLineRet.TxnLineID))

                                    sSQLI = sSQLI & "TxnLineID"
                                    sSQLV = sSQLV & ":TxnLineID"
                                End If

                                If oSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                    ' The item ListID is text. A line with no item reference
                                    ' simply leaves the column out.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", oSalesReceiptLineRet.ItemRef_ListID))

                                    sSQLI = sSQLI & ",ItemRef_ListID"
                                    sSQLV = sSQLV & ",:ItemRef_ListID"
                                End If

                                If oSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                    ' Item name, independent of the ListID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", oSalesReceiptLineRet.ItemRef_FullName))

                                    sSQLI = sSQLI & ",ItemRef_FullName"
                                    sSQLV = sSQLV & ",:ItemRef_FullName"
                                End If

                                If oSalesReceiptLineRet.Desc <> "" Then
                                    ' The property is Desc but the column is Description. DESC is
                                    ' a reserved word in Oracle SQL and cannot be used as a plain
                                    ' column name.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", oSalesReceiptLineRet.Desc))

                                    sSQLI = sSQLI & ",Description"
                                    sSQLV = sSQLV & ",:Description"
                                End If

                                If oSalesReceiptLineRet.Quantity <> "" Then
                                    ' Amounts and quantities on lines parse with the same
                                    ' culture-dependent rules as the header amounts.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(oSalesReceiptLineRet.Quantity)))

                                    sSQLI = sSQLI & ",Quantity"
                                    sSQLV = sSQLV & ",:Quantity"
                                End If

                                If oSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                    ' Unit of measure, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", oSalesReceiptLineRet.UnitOfMeasure))

                                    sSQLI = sSQLI & ",UnitOfMeasure"
                                    sSQLV = sSQLV & ",:UnitOfMeasure"
                                End If

                                If oSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' Override unit-of-measure set ListID, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", oSalesReceiptLineRet.OverrideUOMSetRef_ListID))

                                    sSQLI = sSQLI & ",OverrideUOMSetRef_ListID"
                                    sSQLV = sSQLV & ",:OverrideUOMSetRef_ListID"
                                End If

                                If oSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    ' Override unit-of-measure set name, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", oSalesReceiptLineRet.OverrideUOMSetRef_FullName))

                                    sSQLI = sSQLI & ",OverrideUOMSetRef_FullName"
                                    sSQLV = sSQLV & ",:OverrideUOMSetRef_FullName"
                                End If

                                If oSalesReceiptLineRet.Rate <> "" Then
                                    ' Rate is parsed with Convert.ToDecimal under the current
                                    ' culture, so "12.5" is 12.5 with a "." decimal separator.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Convert.ToDecimal(oSalesReceiptLineRet.Rate)))

                                    sSQLI = sSQLI & ",Rate"
                                    sSQLV = sSQLV & ",:Rate"
                                End If

                                If oSalesReceiptLineRet.RatePercent <> "" Then
                                    ' RatePercent is parsed as a decimal and not scaled, so "10"
                                    ' stays 10.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RatePercent", Convert.ToDecimal(oSalesReceiptLineRet.RatePercent)))

                                    sSQLI = sSQLI & ",RatePercent"
                                    sSQLV = sSQLV & ",:RatePercent"
                                End If

                                If oSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                    ' Class ListID for the line, separate from the header's class.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", oSalesReceiptLineRet.ClassRef_ListID))

                                    sSQLI = sSQLI & ",ClassRef_ListID"
                                    sSQLV = sSQLV & ",:ClassRef_ListID"
                                End If

                                If oSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                    ' Class name for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", oSalesReceiptLineRet.ClassRef_FullName))

                                    sSQLI = sSQLI & ",ClassRef_FullName"
                                    sSQLV = sSQLV & ",:ClassRef_FullName"
                                End If

                                If oSalesReceiptLineRet.Amount <> "" Then
                                    ' Line amount parsed as a decimal. It is not recomputed here
                                    ' from Quantity and Rate.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(oSalesReceiptLineRet.Amount)))

                                    sSQLI = sSQLI & ",Amount"
                                    sSQLV = sSQLV & ",:Amount"
                                End If

                                If oSalesReceiptLineRet.TaxAmount <> "" Then
                                    ' Tax amount parsed as a decimal.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxAmount", Convert.ToDecimal(oSalesReceiptLineRet.TaxAmount)))

                                    sSQLI = sSQLI & ",TaxAmount"
                                    sSQLV = sSQLV & ",:TaxAmount"
                                End If

                                If oSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                    ' Inventory site ListID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", oSalesReceiptLineRet.InvSiteRef_ListID))

                                    sSQLI = sSQLI & ",InvSiteRef_ListID"
                                    sSQLV = sSQLV & ",:InvSiteRef_ListID"
                                End If

                                If oSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                    ' Inventory site name.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", oSalesReceiptLineRet.InvSiteRef_FullName))

                                    sSQLI = sSQLI & ",InvSiteRef_FullName"
                                    sSQLV = sSQLV & ",:InvSiteRef_FullName"
                                End If

                                If oSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                    ' Site location ListID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", oSalesReceiptLineRet.InvSiteLocRef_ListID))

                                    sSQLI = sSQLI & ",InvSiteLocRef_ListID"
                                    sSQLV = sSQLV & ",:InvSiteLocRef_ListID"
                                End If

                                If oSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                    ' Site location name.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", oSalesReceiptLineRet.InvSiteLocRef_FullName))

                                    sSQLI = sSQLI & ",InvSiteLocRef_FullName"
                                    sSQLV = sSQLV & ",:InvSiteLocRef_FullName"
                                End If

                                If oSalesReceiptLineRet.SerialNumber <> "" Then
                                    ' Serial number as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber", oSalesReceiptLineRet.SerialNumber))

                                    sSQLI = sSQLI & ",SerialNumber"
                                    sSQLV = sSQLV & ",:SerialNumber"
                                End If

                                If oSalesReceiptLineRet.LotNumber <> "" Then
                                    ' Lot number as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber", oSalesReceiptLineRet.LotNumber))

                                    sSQLI = sSQLI & ",LotNumber"
                                    sSQLV = sSQLV & ",:LotNumber"
                                End If

                                If oSalesReceiptLineRet.ServiceDate <> "" Then
                                    ' Culture-dependent parse; unreadable text throws and ends
                                    ' this receipt's line pass.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ServiceDate", Convert.ToDateTime(oSalesReceiptLineRet.ServiceDate)))

                                    sSQLI = sSQLI & ",ServiceDate"
                                    sSQLV = sSQLV & ",:ServiceDate"
                                End If


                                If oSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' Sales tax code ListID for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", oSalesReceiptLineRet.SalesTaxCodeRef_ListID))

                                    sSQLI = sSQLI & ",SalesTaxCodeRef_ListID"
                                    sSQLV = sSQLV & ",:SalesTaxCodeRef_ListID"
                                End If

                                If oSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    ' Sales tax code name for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", oSalesReceiptLineRet.SalesTaxCodeRef_FullName))

                                    sSQLI = sSQLI & ",SalesTaxCodeRef_FullName"
                                    sSQLV = sSQLV & ",:SalesTaxCodeRef_FullName"
                                End If


                                If oSalesReceiptLineRet.Other1 <> "" Then
                                    ' Other1, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", oSalesReceiptLineRet.Other1))

                                    sSQLI = sSQLI & ",Other1"
                                    sSQLV = sSQLV & ",:Other1"
                                End If

                                If oSalesReceiptLineRet.Other2 <> "" Then
                                    ' Other2, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", oSalesReceiptLineRet.Other2))

                                    sSQLI = sSQLI & ",Other2"
                                    sSQLV = sSQLV & ",:Other2"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                    ' Line-level card number, stored as received.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", oSalesReceiptLineRet.CCTII_CreditCardNumber))

                                    sSQLI = sSQLI & ",CCTII_CreditCardNumber"
                                    sSQLV = sSQLV & ",:CCTII_CreditCardNumber"
                                End If

                                If oSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                    ' Integer column bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", oSalesReceiptLineRet.CCTII_ExpirationMonth))

                                    sSQLI = sSQLI & ",CCTII_ExpirationMonth"
                                    sSQLV = sSQLV & ",:CCTII_ExpirationMonth"
                                End If

                                If oSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                    ' Integer column bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", oSalesReceiptLineRet.CCTII_ExpirationYear))

                                    sSQLI = sSQLI & ",CCTII_ExpirationYear"
                                    sSQLV = sSQLV & ",:CCTII_ExpirationYear"
                                End If

                                If oSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                    ' Name on card for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", oSalesReceiptLineRet.CCTII_NameOnCard))

                                    sSQLI = sSQLI & ",CCTII_NameOnCard"
                                    sSQLV = sSQLV & ",:CCTII_NameOnCard"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                    ' Card billing address for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", oSalesReceiptLineRet.CCTII_CreditCardAddress))

                                    sSQLI = sSQLI & ",CCTII_CreditCardAddress"
                                    sSQLV = sSQLV & ",:CCTII_CreditCardAddress"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                    ' Card postal code as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", oSalesReceiptLineRet.CCTII_CreditCardPostalCode))

                                    sSQLI = sSQLI & ",CCTII_CreditCardPostalCode"
                                    sSQLV = sSQLV & ",:CCTII_CreditCardPostalCode"
                                End If


                                If oSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                    ' Commercial card code for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", oSalesReceiptLineRet.CCTII_CommercialCardCode))

                                    sSQLI = sSQLI & ",CCTII_CommercialCardCode"
                                    sSQLV = sSQLV & ",:CCTII_CommercialCardCode"
                                End If


                                If oSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                    ' Transaction mode for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", oSalesReceiptLineRet.CCTII_TransactionMode))

                                    sSQLI = sSQLI & ",CCTII_TransactionMode"
                                    sSQLV = sSQLV & ",:CCTII_TransactionMode"
                                End If


                                If oSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                    ' Card transaction type for the line.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", oSalesReceiptLineRet.CCTII_CreditCardTxnType))

                                    sSQLI = sSQLI & ",CCTII_CreditCardTxnType"
                                    sSQLV = sSQLV & ",:CCTII_CreditCardTxnType"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                    ' Line result code.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", oSalesReceiptLineRet.CCTRI_ResultCode))

                                    sSQLI = sSQLI & ",CCTRI_ResultCode"
                                    sSQLV = sSQLV & ",:CCTRI_ResultCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                    ' Line result message.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", oSalesReceiptLineRet.CCTRI_ResultMessage))

                                    sSQLI = sSQLI & ",CCTRI_ResultMessage"
                                    sSQLV = sSQLV & ",:CCTRI_ResultMessage"
                                End If


                                If oSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                    ' Line card transaction ID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", oSalesReceiptLineRet.CCTRI_CreditCardTransID))

                                    sSQLI = sSQLI & ",CCTRI_CreditCardTransID"
                                    sSQLV = sSQLV & ",:CCTRI_CreditCardTransID"
                                End If


                                If oSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                    ' Line merchant account number.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", oSalesReceiptLineRet.CCTRI_MerchantAccountNumber))

                                    sSQLI = sSQLI & ",CCTRI_MerchantAccountNumber"
                                    sSQLV = sSQLV & ",:CCTRI_MerchantAccountNumber"
                                End If


                                If oSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                    ' Line authorization code.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", oSalesReceiptLineRet.CCTRI_AuthorizationCode))

                                    sSQLI = sSQLI & ",CCTRI_AuthorizationCode"
                                    sSQLV = sSQLV & ",:CCTRI_AuthorizationCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                    ' Line AVS street result.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", oSalesReceiptLineRet.CCTRI_AVSStreet))

                                    sSQLI = sSQLI & ",CCTRI_AVSStreet"
                                    sSQLV = sSQLV & ",:CCTRI_AVSStreet"
                                End If

                                If oSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                    ' Line AVS zip result.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", oSalesReceiptLineRet.CCTRI_AVSZip))

                                    sSQLI = sSQLI & ",CCTRI_AVSZip"
                                    sSQLV = sSQLV & ",:CCTRI_AVSZip"
                                End If

                                If oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                    ' Line security code match.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch))

                                    sSQLI = sSQLI & ",CCTRI_CardSecurityCodeMatch"
                                    sSQLV = sSQLV & ",:CCTRI_CardSecurityCodeMatch"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                    ' Line reconciliation batch ID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", oSalesReceiptLineRet.CCTRI_ReconBatchID))

                                    sSQLI = sSQLI & ",CCTRI_ReconBatchID"
                                    sSQLV = sSQLV & ",:CCTRI_ReconBatchID"
                                End If


                                If oSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                    ' Integer column bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", oSalesReceiptLineRet.CCTRI_PaymentGroupingCode))

                                    sSQLI = sSQLI & ",CCTRI_PaymentGroupingCode"
                                    sSQLV = sSQLV & ",:CCTRI_PaymentGroupingCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                    ' Line payment status.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", oSalesReceiptLineRet.CCTRI_PaymentStatus))

                                    sSQLI = sSQLI & ",CCTRI_PaymentStatus"
                                    sSQLV = sSQLV & ",:CCTRI_PaymentStatus"
                                End If

                                If oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' Authorization time, parsed under the current culture.
                                    ' Failure ends this receipt's line pass.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime)))

                                    sSQLI = sSQLI & ",CCTRI_TxnAuthorizationTime"
                                    sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationTime"
                                End If

                                If oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' Bound as text for the database to convert.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))

                                    sSQLI = sSQLI & ",CCTRI_TxnAuthorizationStamp"
                                    sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationStamp"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                    ' Line client transaction ID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", oSalesReceiptLineRet.CCTRI_ClientTransID))

                                    sSQLI = sSQLI & ",CCTRI_ClientTransID"
                                    sSQLV = sSQLV & ",:CCTRI_ClientTransID"
                                End If

                                If oSalesReceiptLineRet.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", oSalesReceiptLineRet.CustomField1))
                                Else
                                    ' As on the header insert, each custom column on a line is
                                    ' always listed and gets DBNull when empty.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField1"
                                ' The placeholder is appended outside the If for all fifteen
                                ' custom fields, so a line INSERT always names them.
                                sSQLV = sSQLV & ",:CustomField1"

                                If oSalesReceiptLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", oSalesReceiptLineRet.CustomField2))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField2"
                                sSQLV = sSQLV & ",:CustomField2"

                                If oSalesReceiptLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", oSalesReceiptLineRet.CustomField3))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField3"
                                sSQLV = sSQLV & ",:CustomField3"

                                If oSalesReceiptLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", oSalesReceiptLineRet.CustomField4))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField4"
                                sSQLV = sSQLV & ",:CustomField4"

                                If oSalesReceiptLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", oSalesReceiptLineRet.CustomField5))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField5"
                                sSQLV = sSQLV & ",:CustomField5"

                                If oSalesReceiptLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", oSalesReceiptLineRet.CustomField6))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField6"
                                sSQLV = sSQLV & ",:CustomField6"

                                If oSalesReceiptLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", oSalesReceiptLineRet.CustomField7))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField7"
                                sSQLV = sSQLV & ",:CustomField7"

                                If oSalesReceiptLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", oSalesReceiptLineRet.CustomField8))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField8"
                                sSQLV = sSQLV & ",:CustomField8"

                                If oSalesReceiptLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", oSalesReceiptLineRet.CustomField9))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField9"
                                sSQLV = sSQLV & ",:CustomField9"

                                If oSalesReceiptLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", oSalesReceiptLineRet.CustomField10))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField10"
                                sSQLV = sSQLV & ",:CustomField10"

                                If oSalesReceiptLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", oSalesReceiptLineRet.CustomField11))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField11"
                                sSQLV = sSQLV & ",:CustomField11"

                                If oSalesReceiptLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", oSalesReceiptLineRet.CustomField12))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField12"
                                sSQLV = sSQLV & ",:CustomField12"

                                If oSalesReceiptLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", oSalesReceiptLineRet.CustomField13))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField13"
                                sSQLV = sSQLV & ",:CustomField13"

                                If oSalesReceiptLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", oSalesReceiptLineRet.CustomField14))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField14"
                                sSQLV = sSQLV & ",:CustomField14"

                                If oSalesReceiptLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", oSalesReceiptLineRet.CustomField15))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField15"
                                sSQLV = sSQLV & ",:CustomField15"

                                If oSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is listed only when non-empty, so a line
                                    ' without it is stored with no parent key value from this
                                    ' method.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", oSalesReceiptLineRet.PARENT_IDKEY))

                                    sSQLI = sSQLI & ",PARENT_IDKEY"
                                    sSQLV = sSQLV & ",:PARENT_IDKEY"
                                End If

                                If oSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is optional in the same way and follows
                                    ' PARENT_IDKEY in both lists.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", oSalesReceiptLineRet.GroupPARENT_IDKEY))

                                    sSQLI = sSQLI & ",GroupPARENT_IDKEY"
                                    sSQLV = sSQLV & ",:GroupPARENT_IDKEY"
                                End If


                                ' -1 means no sequence number, and the column is then left out.
                                ' Any other value is sent as its text, so 3 goes as "3".
                                If oSalesReceiptLineRet.SeqNum <> -1 Then
                                    ' SeqNum.ToString uses the current culture, which for a plain
                                    ' non-negative integer gives its digits, for example "12".
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", oSalesReceiptLineRet.SeqNum.ToString))

                                    sSQLI = sSQLI & ",SeqNum"
                                    sSQLV = sSQLV & ",:SeqNum"
                                End If

                                ' The column list and the value list grew in step above, so the
                                ' Nth column always pairs with the Nth placeholder and the Nth
                                ' parameter added.
                                sSQLL = sSQLL & sSQLI & " ) VALUES ( " & sSQLV & " )"

                                ' The shared connection is attached last, as for the header
                                ' statements.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLL
                            End With
                            ' Runs one line at a time. A failure here leaves earlier lines of this
                            ' receipt inserted and skips its remaining lines.
                            commandOracle.ExecuteNonQuery()
                            ' Disposed only after a successful insert. The line pass's Catch does
                            ' not dispose the command.
                            commandOracle.Dispose()
                        Next
                        ' Raised with an empty name once this receipt's lines are all written. It
                        ' is not raised when a line fails.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' sSQLL here holds the line statement being built or run when the error
                        ' occurred.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oSalesReceipt.TxnID & ". " & sSQLL & " " & ex.Message, gMyName, False)
                        ' Recorded under the same TableNameQB and message text as header failures,
                        ' so line failures cannot be told apart from header failures by these
                        ' arguments.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try


                End If


            Next

            'Popuate Group line table
            For Each oSalesReceipt As SalesReceipt In _salesReceiptList

                ' Same rules as the line pass: a receipt with no groups is skipped, including its
                ' delete.
                If oSalesReceipt.salesReceiptLineGroupRetList.Count > 0 Then

                    ' One Try covers the receipt's delete, every group row and every nested line.
                    ' A failure in any of them ends the group pass for this receipt only.
                    Try
                        ' Checked once per receipt, before its delete; groups already started for
                        ' a receipt are finished.
                        If gCancel = True Then
                            ' Same cancel signal as the earlier passes.
                            RaiseEvent CancelEvent()
                            ' Returns before this receipt's group delete, so its stored groups
                            ' stay as they were.
                            Exit Sub
                        End If

                        ' Cleared before inserting, for the same reason as the line table: sending
                        ' a receipt again does not duplicate its group rows.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", oSalesReceipt.TxnID)

                        ' Announces the group table to listeners, once per receipt that has
                        ' groups.
                        RaiseEvent ChildTableEvent("SalesReceiptLineGroupRet")
                        ' Raised per receipt, after the delete of its group rows.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")
                        ' Starts at 0 for each receipt, because it is declared inside the Try.
                        Dim vGrouplines As Long = 0

                        'add
                        For Each oSalesReceiptLineGroupRet As SalesReceiptLineGroupRet In oSalesReceipt.salesReceiptLineGroupRetList
                            ' The first group of a receipt reports 1 against the running total
                            ' tGroupLineCount.
                            vGrouplines += 1
                            ' vGrouplines counts within this receipt only. tGroupLineCount is the
                            ' total built in the header loop.
                            RaiseEvent ChildRecordEvent(vGrouplines, tGroupLineCount)

                            ' Reset before each group row.
                            sSQLI = ""
                            sSQLV = ""
                            ' Each group is a separate single-row INSERT.
                            sSQLL = "INSERT INTO salesreceiptlinegroupret ( "

                            ' A fresh command for each group row.
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()

                            With commandOracle
                                ' The new command has no parameters, so this Clear removes
                                ' nothing.
                                .Parameters.Clear()

                                'INSERT RECORD IF IT DOES NOT EXIST
                                If oSalesReceiptLineGroupRet.TxnLineID <> "" Then
                                    ' TxnLineID is the only entry with no leading comma, so it
                                    ' stays first and must be non-empty for the INSERT to parse.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", oSalesReceiptLineGroupRet.TxnLineID))

                                    sSQLI = sSQLI & "TxnLineID"
                                    sSQLV = sSQLV & ":TxnLineID"
                                End If

                                If oSalesReceiptLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    ' Group item ListID, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_ListID", oSalesReceiptLineGroupRet.ItemGroupRef_ListID))

                                    sSQLI = sSQLI & ",ItemGroupRef_ListID"
                                    sSQLV = sSQLV & ",:ItemGroupRef_ListID"
                                End If

                                If oSalesReceiptLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    ' Group item name, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemGroupRef_FullName", oSalesReceiptLineGroupRet.ItemGroupRef_FullName))

                                    sSQLI = sSQLI & ",ItemGroupRef_FullName"
                                    sSQLV = sSQLV & ",:ItemGroupRef_FullName"
                                End If

                                If oSalesReceiptLineGroupRet.Desc <> "" Then
                                    ' Desc goes to the Description column because DESC is a
                                    ' reserved word in Oracle SQL.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", oSalesReceiptLineGroupRet.Desc))

                                    sSQLI = sSQLI & ",Description"
                                    sSQLV = sSQLV & ",:Description"
                                End If

                                If oSalesReceiptLineGroupRet.Quantity <> "" Then
                                    ' Group quantity, parsed as a decimal under the current
                                    ' culture.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(oSalesReceiptLineGroupRet.Quantity)))

                                    sSQLI = sSQLI & ",Quantity"
                                    sSQLV = sSQLV & ",:Quantity"
                                End If

                                If oSalesReceiptLineGroupRet.UnitOfMeasure <> "" Then
                                    ' Unit of measure, bound as text.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", oSalesReceiptLineGroupRet.UnitOfMeasure))

                                    sSQLI = sSQLI & ",UnitOfMeasure"
                                    sSQLV = sSQLV & ",:UnitOfMeasure"
                                End If

                                If oSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' Override unit-of-measure set ListID.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", oSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID))

                                    sSQLI = sSQLI & ",OverrideUOMSetRef_ListID"
                                    sSQLV = sSQLV & ",:OverrideUOMSetRef_ListID"
                                End If

                                If oSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    ' Override unit-of-measure set name.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", oSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName))

                                    sSQLI = sSQLI & ",OverrideUOMSetRef_FullName"
                                    sSQLV = sSQLV & ",:OverrideUOMSetRef_FullName"
                                End If

                                If oSalesReceiptLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' Convert.ToBoolean accepts only "True" or "False", in any
                                    ' case and with surrounding spaces. "1" or "0" throws
                                    ' FormatException, which ends this receipt's group pass.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPrintItemsInGroup", Convert.ToBoolean(oSalesReceiptLineGroupRet.IsPrintItemsInGroup)))

                                    sSQLI = sSQLI & ",IsPrintItemsInGroup"
                                    sSQLV = sSQLV & ",:IsPrintItemsInGroup"
                                End If

                                If oSalesReceiptLineGroupRet.TotalAmount <> "" Then
                                    ' Group total parsed as a decimal. It is not computed here
                                    ' from the group's nested lines.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(oSalesReceiptLineGroupRet.TotalAmount)))

                                    sSQLI = sSQLI & ",TotalAmount"
                                    sSQLV = sSQLV & ",:TotalAmount"
                                End If

                                If oSalesReceiptLineGroupRet.ServiceDate <> "" Then
                                    ' Group service date, parsed under the current culture.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ServiceDate", Convert.ToDateTime(oSalesReceiptLineGroupRet.ServiceDate)))

                                    sSQLI = sSQLI & ",ServiceDate"
                                    sSQLV = sSQLV & ",:ServiceDate"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", oSalesReceiptLineGroupRet.CustomField1))
                                Else
                                    ' Group custom fields follow the same always-listed rule, with
                                    ' DBNull for empty values.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField1"
                                ' Appended outside the If, so every group INSERT names all fifteen
                                ' custom columns.
                                sSQLV = sSQLV & ",:CustomField1"

                                If oSalesReceiptLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", oSalesReceiptLineGroupRet.CustomField2))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField2"
                                sSQLV = sSQLV & ",:CustomField2"

                                If oSalesReceiptLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", oSalesReceiptLineGroupRet.CustomField3))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField3"
                                sSQLV = sSQLV & ",:CustomField3"

                                If oSalesReceiptLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", oSalesReceiptLineGroupRet.CustomField4))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField4"
                                sSQLV = sSQLV & ",:CustomField4"

                                If oSalesReceiptLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", oSalesReceiptLineGroupRet.CustomField5))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField5"
                                sSQLV = sSQLV & ",:CustomField5"

                                If oSalesReceiptLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", oSalesReceiptLineGroupRet.CustomField6))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField6"
                                sSQLV = sSQLV & ",:CustomField6"

                                If oSalesReceiptLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", oSalesReceiptLineGroupRet.CustomField7))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField7"
                                sSQLV = sSQLV & ",:CustomField7"

                                If oSalesReceiptLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", oSalesReceiptLineGroupRet.CustomField8))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField8"
                                sSQLV = sSQLV & ",:CustomField8"

                                If oSalesReceiptLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", oSalesReceiptLineGroupRet.CustomField9))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField9"
                                sSQLV = sSQLV & ",:CustomField9"

                                If oSalesReceiptLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", oSalesReceiptLineGroupRet.CustomField10))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField10"
                                sSQLV = sSQLV & ",:CustomField10"

                                If oSalesReceiptLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", oSalesReceiptLineGroupRet.CustomField11))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField11"
                                sSQLV = sSQLV & ",:CustomField11"

                                If oSalesReceiptLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", oSalesReceiptLineGroupRet.CustomField12))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField12"
                                sSQLV = sSQLV & ",:CustomField12"

                                If oSalesReceiptLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", oSalesReceiptLineGroupRet.CustomField13))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField13"
                                sSQLV = sSQLV & ",:CustomField13"

                                If oSalesReceiptLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", oSalesReceiptLineGroupRet.CustomField14))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField14"
                                sSQLV = sSQLV & ",:CustomField14"

                                If oSalesReceiptLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", oSalesReceiptLineGroupRet.CustomField15))
                                Else
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", Convert.DBNull))
                                End If
                                sSQLI = sSQLI & ",CustomField15"
                                sSQLV = sSQLV & ",:CustomField15"

                                If oSalesReceiptLineGroupRet.PARENT_IDKEY <> "" Then
                                    ' Group parent key, listed only when non-empty.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", oSalesReceiptLineGroupRet.PARENT_IDKEY))

                                    sSQLI = sSQLI & ",PARENT_IDKEY"
                                    sSQLV = sSQLV & ",:PARENT_IDKEY"
                                End If

                                If oSalesReceiptLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    ' Group's own GroupPARENT_IDKEY, listed only when non-empty.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", oSalesReceiptLineGroupRet.GroupPARENT_IDKEY))

                                    sSQLI = sSQLI & ",GroupPARENT_IDKEY"
                                    sSQLV = sSQLV & ",:GroupPARENT_IDKEY"
                                End If


                                ' -1 means no sequence number and leaves the column out; other
                                ' values are sent as text.
                                If oSalesReceiptLineGroupRet.SeqNum <> -1 Then
                                    ' Sent as text, like the line SeqNum.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", oSalesReceiptLineGroupRet.SeqNum.ToString))

                                    sSQLI = sSQLI & ",SeqNum"
                                    sSQLV = sSQLV & ",:SeqNum"
                                End If

                                ' Worked example: a group with only TxnLineID and
                                ' ItemGroupRef_ListID gives "INSERT INTO salesreceiptlinegroupret
                                ' ( TxnLineID,ItemGroupRef_ListID,CustomField1,...,CustomField15 )
                                ' VALUES (
                                ' :TxnLineID,:ItemGroupRef_ListID,:CustomField1,...,:CustomField15
                                ' )".
                                sSQLL = sSQLL & sSQLI & " ) VALUES ( " & sSQLV & " )"

                                ' Same shared connection as every other command here.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLL
                            End With
                            ' The group row is written before its nested lines. If the group row
                            ' fails, its nested lines are not touched in this run.
                            commandOracle.ExecuteNonQuery()
                            ' After this Dispose the group's nested lines are cleared by the
                            ' group's TxnLineID. That delete runs for every group that was
                            ' written, even one whose nested list is empty.
                            commandOracle.Dispose()

                            'Handle ItemgroupLine
                            DeleteChildGroupRecordFromDB("salesreceiptlineret", oSalesReceiptLineGroupRet.TxnLineID)

                            ' A group's nested lines go into the same salesreceiptlineret table as
                            ' top-level lines. They are cleared by the group's TxnLineID rather
                            ' than the receipt's TxnID, and only after the group row itself has
                            ' been inserted.
                            For Each oSalesReceiptLineRet As SalesReceiptLineRet In oSalesReceiptLineGroupRet.salesReceiptLineRetList
                                ' Reset before each nested line's INSERT.
                                sSQLI = ""
                                sSQLV = ""
                                ' Nested lines go into the same table as top-level lines, built
                                ' with the same column rules.
                                sSQLL = "INSERT INTO salesreceiptlineret ( "

                                ' A fresh command for each nested line.
                                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()

                                With commandOracle
                                    ' The new command has no parameters, so this Clear removes
                                    ' nothing.
                                    .Parameters.Clear()

                                    'INSERT RECORD IF IT DOES NOT EXIST
                                    If oSalesReceiptLineRet.TxnLineID <> "" Then
                                        ' TxnLineID is the only entry with no leading comma, so it
                                        ' stays first and must be non-empty for the INSERT to
                                        ' parse.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", oSalesReceiptLineRet.TxnLineID))

                                        sSQLI = sSQLI & "TxnLineID"
                                        sSQLV = sSQLV & ":TxnLineID"
                                    End If

                                    If oSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                        ' The nested line's item ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", oSalesReceiptLineRet.ItemRef_ListID))

                                        sSQLI = sSQLI & ",ItemRef_ListID"
                                        sSQLV = sSQLV & ",:ItemRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                        ' The nested line's item name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", oSalesReceiptLineRet.ItemRef_FullName))

                                        sSQLI = sSQLI & ",ItemRef_FullName"
                                        sSQLV = sSQLV & ",:ItemRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.Desc <> "" Then
                                        ' Desc maps to Description here too.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", oSalesReceiptLineRet.Desc))

                                        sSQLI = sSQLI & ",Description"
                                        sSQLV = sSQLV & ",:Description"
                                    End If

                                    If oSalesReceiptLineRet.Quantity <> "" Then
                                        ' Quantity parsed as a decimal under the current culture.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Convert.ToDecimal(oSalesReceiptLineRet.Quantity)))

                                        sSQLI = sSQLI & ",Quantity"
                                        sSQLV = sSQLV & ",:Quantity"
                                    End If

                                    If oSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                        ' Unit of measure.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", oSalesReceiptLineRet.UnitOfMeasure))

                                        sSQLI = sSQLI & ",UnitOfMeasure"
                                        sSQLV = sSQLV & ",:UnitOfMeasure"
                                    End If

                                    If oSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        ' Override unit-of-measure set ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", oSalesReceiptLineRet.OverrideUOMSetRef_ListID))

                                        sSQLI = sSQLI & ",OverrideUOMSetRef_ListID"
                                        sSQLV = sSQLV & ",:OverrideUOMSetRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        ' Override unit-of-measure set name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", oSalesReceiptLineRet.OverrideUOMSetRef_FullName))

                                        sSQLI = sSQLI & ",OverrideUOMSetRef_FullName"
                                        sSQLV = sSQLV & ",:OverrideUOMSetRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.Rate <> "" Then
                                        ' Rate parsed as a decimal.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Convert.ToDecimal(oSalesReceiptLineRet.Rate)))

                                        sSQLI = sSQLI & ",Rate"
                                        sSQLV = sSQLV & ",:Rate"
                                    End If

                                    If oSalesReceiptLineRet.RatePercent <> "" Then
                                        ' RatePercent parsed as a decimal and not scaled.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RatePercent", Convert.ToDecimal(oSalesReceiptLineRet.RatePercent)))

                                        sSQLI = sSQLI & ",RatePercent"
                                        sSQLV = sSQLV & ",:RatePercent"
                                    End If

                                    If oSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                        ' Class ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", oSalesReceiptLineRet.ClassRef_ListID))

                                        sSQLI = sSQLI & ",ClassRef_ListID"
                                        sSQLV = sSQLV & ",:ClassRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                        ' Class name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", oSalesReceiptLineRet.ClassRef_FullName))

                                        sSQLI = sSQLI & ",ClassRef_FullName"
                                        sSQLV = sSQLV & ",:ClassRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.Amount <> "" Then
                                        ' Amount parsed as a decimal.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(oSalesReceiptLineRet.Amount)))

                                        sSQLI = sSQLI & ",Amount"
                                        sSQLV = sSQLV & ",:Amount"
                                    End If

                                    If oSalesReceiptLineRet.TaxAmount <> "" Then
                                        ' Tax amount parsed as a decimal.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxAmount", Convert.ToDecimal(oSalesReceiptLineRet.TaxAmount)))

                                        sSQLI = sSQLI & ",TaxAmount"
                                        sSQLV = sSQLV & ",:TaxAmount"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                        ' Inventory site ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", oSalesReceiptLineRet.InvSiteRef_ListID))

                                        sSQLI = sSQLI & ",InvSiteRef_ListID"
                                        sSQLV = sSQLV & ",:InvSiteRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                        ' Inventory site name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", oSalesReceiptLineRet.InvSiteRef_FullName))

                                        sSQLI = sSQLI & ",InvSiteRef_FullName"
                                        sSQLV = sSQLV & ",:InvSiteRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                        ' Site location ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", oSalesReceiptLineRet.InvSiteLocRef_ListID))

                                        sSQLI = sSQLI & ",InvSiteLocRef_ListID"
                                        sSQLV = sSQLV & ",:InvSiteLocRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                        ' Site location name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", oSalesReceiptLineRet.InvSiteLocRef_FullName))

                                        sSQLI = sSQLI & ",InvSiteLocRef_FullName"
                                        sSQLV = sSQLV & ",:InvSiteLocRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.SerialNumber <> "" Then
                                        ' Serial number as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber", oSalesReceiptLineRet.SerialNumber))

                                        sSQLI = sSQLI & ",SerialNumber"
                                        sSQLV = sSQLV & ",:SerialNumber"
                                    End If

                                    If oSalesReceiptLineRet.LotNumber <> "" Then
                                        ' Lot number as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber", oSalesReceiptLineRet.LotNumber))

                                        sSQLI = sSQLI & ",LotNumber"
                                        sSQLV = sSQLV & ",:LotNumber"
                                    End If

                                    If oSalesReceiptLineRet.ServiceDate <> "" Then
                                        ' Service date parsed under the current culture. An
                                        ' unreadable value ends the whole group pass for this
                                        ' receipt.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ServiceDate", Convert.ToDateTime(oSalesReceiptLineRet.ServiceDate)))

                                        sSQLI = sSQLI & ",ServiceDate"
                                        sSQLV = sSQLV & ",:ServiceDate"
                                    End If


                                    If oSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        ' Sales tax code ListID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", oSalesReceiptLineRet.SalesTaxCodeRef_ListID))

                                        sSQLI = sSQLI & ",SalesTaxCodeRef_ListID"
                                        sSQLV = sSQLV & ",:SalesTaxCodeRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        ' Sales tax code name.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", oSalesReceiptLineRet.SalesTaxCodeRef_FullName))

                                        sSQLI = sSQLI & ",SalesTaxCodeRef_FullName"
                                        sSQLV = sSQLV & ",:SalesTaxCodeRef_FullName"
                                    End If


                                    If oSalesReceiptLineRet.Other1 <> "" Then
                                        ' Other1.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other1", oSalesReceiptLineRet.Other1))

                                        sSQLI = sSQLI & ",Other1"
                                        sSQLV = sSQLV & ",:Other1"
                                    End If

                                    If oSalesReceiptLineRet.Other2 <> "" Then
                                        ' Other2.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Other2", oSalesReceiptLineRet.Other2))

                                        sSQLI = sSQLI & ",Other2"
                                        sSQLV = sSQLV & ",:Other2"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                        ' Card number as received.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", oSalesReceiptLineRet.CCTII_CreditCardNumber))

                                        sSQLI = sSQLI & ",CCTII_CreditCardNumber"
                                        sSQLV = sSQLV & ",:CCTII_CreditCardNumber"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                        ' Integer column bound as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", oSalesReceiptLineRet.CCTII_ExpirationMonth))

                                        sSQLI = sSQLI & ",CCTII_ExpirationMonth"
                                        sSQLV = sSQLV & ",:CCTII_ExpirationMonth"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                        ' Integer column bound as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", oSalesReceiptLineRet.CCTII_ExpirationYear))

                                        sSQLI = sSQLI & ",CCTII_ExpirationYear"
                                        sSQLV = sSQLV & ",:CCTII_ExpirationYear"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                        ' Name on card.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", oSalesReceiptLineRet.CCTII_NameOnCard))

                                        sSQLI = sSQLI & ",CCTII_NameOnCard"
                                        sSQLV = sSQLV & ",:CCTII_NameOnCard"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                        ' Card billing address.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", oSalesReceiptLineRet.CCTII_CreditCardAddress))

                                        sSQLI = sSQLI & ",CCTII_CreditCardAddress"
                                        sSQLV = sSQLV & ",:CCTII_CreditCardAddress"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                        ' Card postal code as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", oSalesReceiptLineRet.CCTII_CreditCardPostalCode))

                                        sSQLI = sSQLI & ",CCTII_CreditCardPostalCode"
                                        sSQLV = sSQLV & ",:CCTII_CreditCardPostalCode"
                                    End If


                                    If oSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                        ' Commercial card code.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", oSalesReceiptLineRet.CCTII_CommercialCardCode))

                                        sSQLI = sSQLI & ",CCTII_CommercialCardCode"
                                        sSQLV = sSQLV & ",:CCTII_CommercialCardCode"
                                    End If


                                    If oSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                        ' Transaction mode.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", oSalesReceiptLineRet.CCTII_TransactionMode))

                                        sSQLI = sSQLI & ",CCTII_TransactionMode"
                                        sSQLV = sSQLV & ",:CCTII_TransactionMode"
                                    End If


                                    If oSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                        ' Card transaction type.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", oSalesReceiptLineRet.CCTII_CreditCardTxnType))

                                        sSQLI = sSQLI & ",CCTII_CreditCardTxnType"
                                        sSQLV = sSQLV & ",:CCTII_CreditCardTxnType"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                        ' Result code.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", oSalesReceiptLineRet.CCTRI_ResultCode))

                                        sSQLI = sSQLI & ",CCTRI_ResultCode"
                                        sSQLV = sSQLV & ",:CCTRI_ResultCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                        ' Result message.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", oSalesReceiptLineRet.CCTRI_ResultMessage))

                                        sSQLI = sSQLI & ",CCTRI_ResultMessage"
                                        sSQLV = sSQLV & ",:CCTRI_ResultMessage"
                                    End If


                                    If oSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                        ' Card transaction ID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", oSalesReceiptLineRet.CCTRI_CreditCardTransID))

                                        sSQLI = sSQLI & ",CCTRI_CreditCardTransID"
                                        sSQLV = sSQLV & ",:CCTRI_CreditCardTransID"
                                    End If


                                    If oSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                        ' Merchant account number.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", oSalesReceiptLineRet.CCTRI_MerchantAccountNumber))

                                        sSQLI = sSQLI & ",CCTRI_MerchantAccountNumber"
                                        sSQLV = sSQLV & ",:CCTRI_MerchantAccountNumber"
                                    End If


                                    If oSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                        ' Authorization code.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", oSalesReceiptLineRet.CCTRI_AuthorizationCode))

                                        sSQLI = sSQLI & ",CCTRI_AuthorizationCode"
                                        sSQLV = sSQLV & ",:CCTRI_AuthorizationCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                        ' AVS street result.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", oSalesReceiptLineRet.CCTRI_AVSStreet))

                                        sSQLI = sSQLI & ",CCTRI_AVSStreet"
                                        sSQLV = sSQLV & ",:CCTRI_AVSStreet"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                        ' AVS zip result.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", oSalesReceiptLineRet.CCTRI_AVSZip))

                                        sSQLI = sSQLI & ",CCTRI_AVSZip"
                                        sSQLV = sSQLV & ",:CCTRI_AVSZip"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                        ' Security code match.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch))

                                        sSQLI = sSQLI & ",CCTRI_CardSecurityCodeMatch"
                                        sSQLV = sSQLV & ",:CCTRI_CardSecurityCodeMatch"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                        ' Reconciliation batch ID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", oSalesReceiptLineRet.CCTRI_ReconBatchID))

                                        sSQLI = sSQLI & ",CCTRI_ReconBatchID"
                                        sSQLV = sSQLV & ",:CCTRI_ReconBatchID"
                                    End If


                                    If oSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                        ' Integer column bound as text.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", oSalesReceiptLineRet.CCTRI_PaymentGroupingCode))

                                        sSQLI = sSQLI & ",CCTRI_PaymentGroupingCode"
                                        sSQLV = sSQLV & ",:CCTRI_PaymentGroupingCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                        ' Payment status.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", oSalesReceiptLineRet.CCTRI_PaymentStatus))

                                        sSQLI = sSQLI & ",CCTRI_PaymentStatus"
                                        sSQLV = sSQLV & ",:CCTRI_PaymentStatus"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                        ' Authorization time, parsed under the current culture.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime)))

                                        sSQLI = sSQLI & ",CCTRI_TxnAuthorizationTime"
                                        sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationTime"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                        ' Bound as text for the database to convert.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))

                                        sSQLI = sSQLI & ",CCTRI_TxnAuthorizationStamp"
                                        sSQLV = sSQLV & ",:CCTRI_TxnAuthorizationStamp"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                        ' Client transaction ID.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", oSalesReceiptLineRet.CCTRI_ClientTransID))

                                        sSQLI = sSQLI & ",CCTRI_ClientTransID"
                                        sSQLV = sSQLV & ",:CCTRI_ClientTransID"
                                    End If

                                    If oSalesReceiptLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", oSalesReceiptLineRet.CustomField1))
                                    Else
                                        ' Nested lines always list the fifteen custom columns as
                                        ' well, with DBNull for empty values.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField1"
                                    ' Appended outside the If, as for top-level lines.
                                    sSQLV = sSQLV & ",:CustomField1"

                                    If oSalesReceiptLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", oSalesReceiptLineRet.CustomField2))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField2"
                                    sSQLV = sSQLV & ",:CustomField2"

                                    If oSalesReceiptLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", oSalesReceiptLineRet.CustomField3))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField3"
                                    sSQLV = sSQLV & ",:CustomField3"

                                    If oSalesReceiptLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", oSalesReceiptLineRet.CustomField4))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField4"
                                    sSQLV = sSQLV & ",:CustomField4"

                                    If oSalesReceiptLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", oSalesReceiptLineRet.CustomField5))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField5"
                                    sSQLV = sSQLV & ",:CustomField5"

                                    If oSalesReceiptLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", oSalesReceiptLineRet.CustomField6))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField6"
                                    sSQLV = sSQLV & ",:CustomField6"

                                    If oSalesReceiptLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", oSalesReceiptLineRet.CustomField7))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField7"
                                    sSQLV = sSQLV & ",:CustomField7"

                                    If oSalesReceiptLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", oSalesReceiptLineRet.CustomField8))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField8"
                                    sSQLV = sSQLV & ",:CustomField8"

                                    If oSalesReceiptLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", oSalesReceiptLineRet.CustomField9))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField9"
                                    sSQLV = sSQLV & ",:CustomField9"

                                    If oSalesReceiptLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", oSalesReceiptLineRet.CustomField10))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField10"
                                    sSQLV = sSQLV & ",:CustomField10"

                                    If oSalesReceiptLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", oSalesReceiptLineRet.CustomField11))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField11"
                                    sSQLV = sSQLV & ",:CustomField11"

                                    If oSalesReceiptLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", oSalesReceiptLineRet.CustomField12))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField12"
                                    sSQLV = sSQLV & ",:CustomField12"

                                    If oSalesReceiptLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", oSalesReceiptLineRet.CustomField13))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField13"
                                    sSQLV = sSQLV & ",:CustomField13"

                                    If oSalesReceiptLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", oSalesReceiptLineRet.CustomField14))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField14"
                                    sSQLV = sSQLV & ",:CustomField14"

                                    If oSalesReceiptLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", oSalesReceiptLineRet.CustomField15))
                                    Else
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", Convert.DBNull))
                                    End If
                                    sSQLI = sSQLI & ",CustomField15"
                                    sSQLV = sSQLV & ",:CustomField15"

                                    If oSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                        ' Parent key of the nested line, listed only when
                                        ' non-empty.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", oSalesReceiptLineRet.PARENT_IDKEY))

                                        sSQLI = sSQLI & ",PARENT_IDKEY"
                                        sSQLV = sSQLV & ",:PARENT_IDKEY"
                                    End If

                                    If oSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' The nested line's GroupPARENT_IDKEY, listed only when
                                        ' non-empty.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", oSalesReceiptLineRet.GroupPARENT_IDKEY))

                                        sSQLI = sSQLI & ",GroupPARENT_IDKEY"
                                        sSQLV = sSQLV & ",:GroupPARENT_IDKEY"
                                    End If


                                    ' -1 means no sequence number and leaves the column out; other
                                    ' values are sent as text.
                                    If oSalesReceiptLineRet.SeqNum <> -1 Then
                                        ' Sent as text, like the other SeqNum values.
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", oSalesReceiptLineRet.SeqNum.ToString))

                                        sSQLI = sSQLI & ",SeqNum"
                                        sSQLV = sSQLV & ",:SeqNum"
                                    End If

                                    ' Same join of column list and placeholder list as for
                                    ' top-level lines.
                                    sSQLL = sSQLL & sSQLI & " ) VALUES ( " & sSQLV & " )"

                                    ' Same shared connection.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    ' sSQLL keeps this nested-line text for the Catch if the
                                    ' insert fails.
                                    .CommandText = sSQLL
                                End With
                                ' Runs per nested line. A failure leaves the group row and earlier
                                ' nested lines in place and ends this receipt's group pass.
                                commandOracle.ExecuteNonQuery()
                                ' Disposed only after a successful insert.
                                commandOracle.Dispose()
                            Next

                        Next
                        ' Raised with an empty name once this receipt's groups and nested lines
                        ' are all written. It is not raised on failure.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The failure ends this receipt's group pass, including any groups and
                        ' nested lines not yet written.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & oSalesReceipt.TxnID & ". " & sSQLL & " " & ex.Message, gMyName, False)
                        ' Recorded under the same TableNameQB and message as the other passes,
                        ' with only the exception text as detail.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try


                End If


            Next
        End If

    End Sub

#End Region

End Class
