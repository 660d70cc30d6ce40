Imports Oracle.ManagedDataAccess.Client

Partial Public Class Bills

    '**********************************************************************************************************
    '
    'START OF POPOULATE SECTION SECTION
    '
    '**********************************************************************************************************

    Private Sub OraclePopulate(_billList As List(Of Bill))

        ' For each bill, the bill row is updated if a row with its TxnID exists and inserted
        ' otherwise, then its linked transactions, expense lines, item lines and item group lines
        ' are replaced. A failure on one row is logged and recorded, and the loop moves on to the
        ' next row. The SQL text and column lists are declared once and rebuilt for every
        ' statement.
        Dim SQLcmdCount As String = ""
        ' SQLcmd carries the text of whichever statement is being built or was last run, and each
        ' Catch in this method writes it into the log line. It is shared by the bill UPDATE, the
        ' bill INSERT and the four kinds of child INSERT. After a failure, the log therefore shows
        ' the statement that was in progress at that moment rather than the last one that
        ' succeeded.
        Dim SQLcmd As String = ""
        ' LEFTSQLcmd gathers the column names of an INSERT, such as "TxnID,TxnDate", and is reset
        ' to "" before each INSERT is built. The UPDATE path does not use it, because the update
        ' writes column names and placeholders together straight into SQLcmd.
        Dim LEFTSQLcmd As String = ""
        ' RIGHTSQLcmd gathers the placeholders of the same INSERT, such as ":TxnID,:TxnDate". It
        ' grows in step with LEFTSQLcmd, so the Nth column name, the Nth placeholder and the Nth
        ' parameter added to the command all refer to the same value.
        Dim RIGHTSQLcmd As String = ""
        ' Exists is typed Object because it takes the boxed result of ExecuteScalar. Its starting
        ' value of 0 means that if the first bill skips the COUNT lookup, the test "0 > 0" is
        ' False and that bill takes the INSERT path. It is declared outside the loop and is
        ' assigned only where the lookup runs.
        Dim Exists As Object = 0
        ' totalLinkedTxn and the three totals below it are passed as the second argument of
        ' ChildRecordEvent for their child tables. They are filled inside the bill's Try and read
        ' in the child section after it, so they have to be declared outside that Try. Declaring
        ' them outside the loop also lets them keep their values from one bill to the next until a
        ' child section sets them back to 0.
        Dim totalLinkedTxn As Long = 0
        ' When a bill's row fails to store, its expense lines are not added to this total. For
        ' example, with the total at 0 from an earlier reset, a failed bill with 2 expense lines
        ' reports (1,0) and (2,0), and the lines themselves are still inserted, because the child
        ' section runs whether or not the bill row was stored.
        Dim totalExpenseLineRet As Long = 0
        ' totalItemLineRet counts the bill-level item lines only. Item lines nested inside item
        ' groups are not added to it or to any other total in this method.
        Dim totalItemLineRet As Long = 0
        ' totalItemGroupLineRet counts group rows, one per entry in itemGroupLineRetList, and not
        ' the item lines that each group contains.
        Dim totalItemGroupLineRet As Long = 0

        ' Bills are handled one at a time in list order, and a bill's row and its four child
        ' tables are finished before the next bill's first StatusEvent. An empty list raises no
        ' events and runs no statements. The list is walked with For Each, so it must not be
        ' changed while the loop runs, for example by an event handler; List(Of T) throws at the
        ' next step if it is.
        For Each bill As Bill In _billList
            ' The Try covers the COUNT lookup, the UPDATE or INSERT, the value conversions and the
            ' events raised between them. An exception thrown by a handler of StatusEvent or
            ' RecordEvent is caught here as well and is logged as a failure for this bill. In the
            ' RecordEvent case this happens after the row was written and after gRowsAdded or
            ' gRowsUpdated was already increased.
            Try
                ' The status event is raised before the cancel check, so a cancelled run still
                ' reports that a bill was being sent.
                RaiseEvent StatusEvent("Sending to database: Bill")

                ' Cancellation is checked at the start of every bill, before any database work for
                ' it. Return leaves the whole method: rows already written stay in place, and no
                ' later bill is processed.
                If gCancel = True Then
                    ' Handlers of CancelEvent run to completion before the Return. A Return is not
                    ' an exception, so it leaves through this Try without reaching the Catch. No
                    ' RecordEvent, no total update and no child table work happens for the bill
                    ' being handled when the cancel is seen.
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Or evaluates all three flags without short-circuiting. The COUNT lookup runs
                ' when any of them is True, and when none is, no lookup is made for this bill.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then     'We will insert a record if the table has no records or if its Quickbooks company file does not support user defined fields
                    ' COUNT(*) returns exactly one row even when nothing matches, so ExecuteScalar
                    ' gives a number, 0 for a TxnID not yet stored, rather than Nothing. With a
                    ' single placeholder in the text, positional binding cannot put the value in
                    ' the wrong place here.
                    SQLcmdCount = "SELECT COUNT(*) FROM bill WHERE TxnID = :TxnID"
                    ' commandOracle is the one command object used for every statement in this
                    ' method. The command left over from the previous statement, whatever table it
                    ' was built for, is disposed before a new one replaces it, so at most one
                    ' command from this method is alive at a time. The same two-line pattern
                    ' appears before each statement below.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' This constructor sets the text and the connection together. Nothing in this
                    ' method opens oConnOracle, so the connection has to be open before the method
                    ' is called. Otherwise this call, and each later execute, throws into the
                    ' Catch that surrounds it.
                    commandOracle = New OracleCommand(SQLcmdCount, oConnOracle)
                    ' If(bill.TxnID, "") keeps a Nothing TxnID from being bound as a null
                    ' reference. The statements below test TxnID with <> "", and VB treats a
                    ' Nothing string as equal to "" in that test.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(bill.TxnID, "")))
                    ' ExecuteScalar returns the first column of the first row, which for this
                    ' query is the count. If it throws, for example because the connection was
                    ' lost, control goes straight to the Catch, and neither the UPDATE nor the
                    ' INSERT is attempted for this bill.
                    Exists = commandOracle.ExecuteScalar
                End If
                ' Exists holds the boxed value that ExecuteScalar returned, so "> 0" is a
                ' late-bound comparison. A count above zero means a bill with this TxnID is
                ' already stored, and it takes the UPDATE path. Any other count takes the INSERT
                ' path.
                If Exists > 0 Then
                    ' Update row into the database.
                    SQLcmd = "UPDATE bill Set "

                    ' The update command is created empty because its text is known only once the
                    ' optional SET fragments have been appended. CommandText is therefore assigned
                    ' at the end of the With block, after the last parameter.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    commandOracle = New OracleCommand()
                    ' The UPDATE uses the same positional binding: every SET placeholder is
                    ' preceded by its own Add. For a bill with only TimeCreated, TimeModified and
                    ' TxnID filled in, the text is "UPDATE bill Set TimeCreated
                    ' =:TimeCreated,TimeModified=:TimeModified WHERE TxnID=:TxnID", and the three
                    ' parameters are bound in that same order.
                    With commandOracle
                        ' A new command starts with no parameters, so after the clear the
                        ' collection holds exactly what the blocks below add. Positional binding
                        ' relies on that.
                        .Parameters.Clear()
                        ' A column is written only when its source string is not empty, and VB
                        ' compares a Nothing string as equal to "", so null fields are skipped as
                        ' well. On update, a skipped column keeps its stored value instead of
                        ' being cleared.
                        If bill.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses using the current culture. A string it
                            ' cannot read throws, which sends this bill to the Catch below with no
                            ' bill row written. If the string carries a UTC offset, the parse
                            ' converts it to local time before it is bound.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(bill.TimeCreated)))
                            ' TimeCreated is the one SET fragment with no leading comma, because
                            ' it is first in the list. Every fragment after it begins with a
                            ' comma, whether or not TimeCreated was present.
                            SQLcmd = SQLcmd & "TimeCreated =:TimeCreated"
                        End If
                        If bill.TimeModified <> "" Then
                            ' If TimeModified cannot be parsed, the exception comes after the
                            ' TimeCreated parameter was added but before anything has run. The
                            ' partly built command is simply dropped, and no column of the stored
                            ' row changes.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(bill.TimeModified)))
                            SQLcmd = SQLcmd & ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the text it arrived as, with no parsing, so
                        ' this block cannot raise a conversion error. If the column has another
                        ' type, that conversion is left to the database when the statement runs.
                        If bill.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", bill.EditSequence))
                            SQLcmd = SQLcmd & ",EditSequence=:EditSequence"
                        End If
                        ' TxnNumber is also bound as a string. If the column is numeric and the
                        ' text is not a number, the failure comes from ExecuteNonQuery rather than
                        ' from this line, and it is logged in the same way as a parse failure.
                        If bill.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", bill.TxnNumber))
                            SQLcmd = SQLcmd & ",TxnNumber=:TxnNumber"
                        End If
                        ' A reference's ListID and FullName are tested separately. An update that
                        ' carries only VendorRef_ListID rewrites that column and leaves the stored
                        ' VendorRef_FullName as it was. The account, currency, terms and sales tax
                        ' code pairs below follow the same rule.
                        If bill.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", bill.VendorRef_ListID))
                            SQLcmd = SQLcmd & ",VendorRef_ListID=:VendorRef_ListID"
                        End If
                        If bill.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", bill.VendorRef_FullName))
                            SQLcmd = SQLcmd & ",VendorRef_FullName=:VendorRef_FullName"
                        End If
                        ' For example, an update whose source has only VendorAddress_City filled
                        ' in writes that one address column. Addr1 through Addr5, State,
                        ' PostalCode, Country and Note keep the text already stored for this bill.
                        If bill.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", bill.VendorAddress_Addr1))
                            SQLcmd = SQLcmd & ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If
                        If bill.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", bill.VendorAddress_Addr2))
                            SQLcmd = SQLcmd & ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If
                        If bill.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", bill.VendorAddress_Addr3))
                            SQLcmd = SQLcmd & ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If
                        If bill.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", bill.VendorAddress_Addr4))
                            SQLcmd = SQLcmd & ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If
                        If bill.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", bill.VendorAddress_Addr5))
                            SQLcmd = SQLcmd & ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If
                        If bill.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", bill.VendorAddress_City))
                            SQLcmd = SQLcmd & ",VendorAddress_City=:VendorAddress_City"
                        End If
                        If bill.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", bill.VendorAddress_State))
                            SQLcmd = SQLcmd & ",VendorAddress_State=:VendorAddress_State"
                        End If
                        If bill.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", bill.VendorAddress_PostalCode))
                            SQLcmd = SQLcmd & ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If
                        If bill.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", bill.VendorAddress_Country))
                            SQLcmd = SQLcmd & ",VendorAddress_Country=:VendorAddress_Country"
                        End If
                        If bill.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", bill.VendorAddress_Note))
                            SQLcmd = SQLcmd & ",VendorAddress_Note=:VendorAddress_Note"
                        End If
                        If bill.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", bill.APAccountRef_ListID))
                            SQLcmd = SQLcmd & ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If
                        If bill.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", bill.APAccountRef_FullName))
                            SQLcmd = SQLcmd & ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If
                        ' TxnDate and DueDate use the same Convert.ToDateTime call as the time
                        ' stamps. A string with no time part parses to midnight, so the bound
                        ' value carries a time of 00:00:00.
                        If bill.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(bill.TxnDate)))
                            SQLcmd = SQLcmd & ",TxnDate=:TxnDate"
                        End If
                        ' DueDate is parsed on its own, and nothing here compares it with TxnDate.
                        ' A due date earlier than the transaction date is stored as given.
                        If bill.DueDate <> "" Then
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(bill.DueDate)))
                            SQLcmd = SQLcmd & ",DueDate=:DueDate"
                        End If
                        If bill.AmountDue <> "" Then
                            ' Convert.ToDecimal also parses using the current culture, so the
                            ' decimal and group separators in the source must match that culture.
                            ' An amount it cannot parse throws, and the bill row is skipped and
                            ' logged.
                            .Parameters.Add(New OracleParameter("AmountDue", Convert.ToDecimal(bill.AmountDue)))
                            SQLcmd = SQLcmd & ",AmountDue=:AmountDue"
                        End If
                        ' The currency reference is stored as two text columns. No amount is
                        ' converted by currency here, and ExchangeRate is stored beside them as
                        ' its own column.
                        If bill.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", bill.CurrencyRef_ListID))
                            SQLcmd = SQLcmd & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If bill.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", bill.CurrencyRef_FullName))
                            SQLcmd = SQLcmd & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        ' ExchangeRate goes through Convert.ToDecimal like the amounts. A decimal
                        ' keeps the digits the text gives, so a rate with several decimal places
                        ' is bound without the rounding that a floating-point type could add.
                        If bill.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(bill.ExchangeRate)))
                            SQLcmd = SQLcmd & ",ExchangeRate=:ExchangeRate"
                        End If
                        ' ClearExpenseLines and ClearItemLines are stored as text only. The child
                        ' sections further down do not read them: whether a child table is
                        ' rewritten for this bill depends only on whether its list has entries.
                        If bill.ClearExpenseLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearExpenseLines", bill.ClearExpenseLines))
                            SQLcmd = SQLcmd & ",ClearExpenseLines=:ClearExpenseLines"
                        End If
                        If bill.ClearItemLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearItemLines", bill.ClearItemLines))
                            SQLcmd = SQLcmd & ",ClearItemLines=:ClearItemLines"
                        End If
                        If bill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("AmountDueInHomeCurrency", Convert.ToDecimal(bill.AmountDueInHomeCurrency)))
                            SQLcmd = SQLcmd & ",AmountDueInHomeCurrency=:AmountDueInHomeCurrency"
                        End If
                        ' RefNumber is bound as the source text, so the value sent to the database
                        ' keeps leading zeros and letters exactly as given.
                        If bill.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", bill.RefNumber))
                            SQLcmd = SQLcmd & ",RefNumber=:RefNumber"
                        End If
                        ' The terms reference is stored as given. DueDate is not worked out from
                        ' the terms here; it comes from its own field.
                        If bill.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", bill.TermsRef_ListID))
                            SQLcmd = SQLcmd & ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If bill.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", bill.TermsRef_FullName))
                            SQLcmd = SQLcmd & ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        ' Memo is sent without a length check. The database rejects text longer
                        ' than the column allows when ExecuteNonQuery runs, and then no column of
                        ' this bill row is updated.
                        If bill.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", bill.Memo))
                            SQLcmd = SQLcmd & ",Memo=:Memo"
                        End If
                        ' IsTaxIncluded and IsPaid are bound as the strings they hold, with no
                        ' conversion to Boolean, so the column receives whatever spelling the
                        ' source used.
                        If bill.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", bill.IsTaxIncluded))
                            SQLcmd = SQLcmd & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        ' This is the bill's own sales tax code pair. The expense and item lines
                        ' carry their own pairs, which are written to their own tables in the
                        ' child section.
                        If bill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", bill.SalesTaxCodeRef_ListID))
                            SQLcmd = SQLcmd & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If bill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", bill.SalesTaxCodeRef_FullName))
                            SQLcmd = SQLcmd & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If bill.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", bill.IsPaid))
                            SQLcmd = SQLcmd & ",IsPaid=:IsPaid"
                        End If
                        ' OpenAmount is one of the last SET parameters. A parse failure here still
                        ' leaves the stored row unchanged, because the statement runs only after
                        ' the whole text is built.
                        If bill.OpenAmount <> "" Then
                            .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(bill.OpenAmount)))
                            SQLcmd = SQLcmd & ",OpenAmount=:OpenAmount"
                        End If
                        ' ExternalGUID is bound as text and is not parsed as a Guid, so its format
                        ' is not checked here.
                        If bill.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", bill.ExternalGUID))
                            SQLcmd = SQLcmd & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' UserData is the last SET column and is written whenever it is not empty.
                        ' In this method gSupportUserDataField appears only in the condition for
                        ' the COUNT lookup, so it has no effect on whether this column is written.
                        If bill.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", bill.UserData))
                            SQLcmd = SQLcmd & ",UserData=:UserData"
                        End If
                        ' The Replace changes the text only when the first fragment began with a
                        ' comma, which happens when TimeCreated is empty. For example, a bill with
                        ' only TimeModified and TxnID builds "UPDATE bill Set
                        ' ,TimeModified=:TimeModified", and the Replace turns it into "UPDATE bill
                        ' Set TimeModified=:TimeModified". With TimeCreated present the text is
                        ' left as it is. The parameters are not touched either way.
                        SQLcmd = SQLcmd.Replace("UPDATE bill Set ,", "UPDATE bill Set ")

                        ' TxnID is bound after all the SET parameters because its placeholder, in
                        ' the WHERE clause, is the last one in the text. TxnID is never part of
                        ' the SET list, so the key of an existing row is not rewritten.
                        If bill.TxnID <> "" Then
                            ' The value bound is bill.TxnID itself, while the lookup bound
                            ' If(bill.TxnID, ""). Both are the same text here, because this block
                            ' runs only when TxnID is neither Nothing nor empty.
                            .Parameters.Add(New OracleParameter("TxnID", bill.TxnID))
                            ' The WHERE clause is appended after the Replace, so the comma cleanup
                            ' cannot reach it.
                            SQLcmd = SQLcmd & " WHERE TxnID=:TxnID"
                        End If
                        ' Connection, CommandType and CommandText are set after the last parameter
                        ' has been added. Their order among themselves does not matter, because
                        ' values are tied to placeholders by the order of the Add calls above.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    ' The result of ExecuteNonQuery is not checked. gRowsUpdated goes up whenever
                    ' the statement does not throw, including when no row matched.
                    commandOracle.ExecuteNonQuery()
                    ' This method only ever adds to gRowsUpdated and gRowsAdded. Their sum grows
                    ' by one for each bill that gets through its UPDATE or INSERT, and that sum is
                    ' what RecordEvent reports as the current position.
                    gRowsUpdated += 1
                Else
                    ' Both halves are cleared before each insert, because the same variables also
                    ' hold text from the previous bill and from the child inserts.
                    LEFTSQLcmd = ""
                    RIGHTSQLcmd = ""
                    ' The prefix holds the opening parenthesis. The closing parenthesis and the
                    ' VALUES clause are added only when the two halves are joined, after the last
                    ' field.
                    SQLcmd = "INSERT INTO bill ( "

                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    commandOracle = New OracleCommand()
                    ' Each Parameters.Add is placed right next to the placeholder it fills, and
                    ' the adds run in the same order as the placeholders appear in the text.
                    ' OracleCommand binds by position unless BindByName is set, and this code
                    ' never sets it, so the names given to OracleParameter do not match values to
                    ' placeholders; only the order does. If an Add is moved away from its
                    ' placeholder, or the text is built in a different order, values will go into
                    ' the wrong columns without any error.
                    With commandOracle
                        .Parameters.Clear()
                        ' The column list and the placeholder list are built in two parallel
                        ' strings and joined at the end. TxnID comes first with no leading comma,
                        ' and every later field adds one. For example, a bill with TxnID, TxnDate
                        ' and Memo gives "INSERT INTO bill ( TxnID,TxnDate,Memo ) VALUES (
                        ' :TxnID,:TxnDate,:Memo )". Columns left out take the table's default.
                        If bill.TxnID <> "" Then
                            ' TxnID is the one bill column written without a leading comma, so it
                            ' has to stay first in both halves. Every later block adds its comma
                            ' before its column name and before its placeholder.
                            .Parameters.Add(New OracleParameter("TxnID", bill.TxnID))
                            LEFTSQLcmd = LEFTSQLcmd & "TxnID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ":TxnID"
                        End If
                        If bill.TimeCreated <> "" Then
                            ' The insert parses TimeCreated with the same Convert.ToDateTime call
                            ' as the update. Under the same culture, one bill therefore gives the
                            ' same stored value whether it is inserted now or updated on a later
                            ' run.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(bill.TimeCreated)))
                            LEFTSQLcmd = LEFTSQLcmd & ",TimeCreated"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TimeCreated"
                        End If
                        If bill.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(bill.TimeModified)))
                            LEFTSQLcmd = LEFTSQLcmd & ",TimeModified"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TimeModified"
                        End If
                        ' The insert writes the same bill columns as the update, plus TxnID. A
                        ' column added to one of the two statements needs a matching block in the
                        ' other, or inserted and updated rows will not hold the same fields.
                        If bill.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", bill.EditSequence))
                            LEFTSQLcmd = LEFTSQLcmd & ",EditSequence"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:EditSequence"
                        End If
                        If bill.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", bill.TxnNumber))
                            LEFTSQLcmd = LEFTSQLcmd & ",TxnNumber"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TxnNumber"
                        End If
                        If bill.VendorRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_ListID", bill.VendorRef_ListID))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorRef_ListID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorRef_ListID"
                        End If
                        If bill.VendorRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorRef_FullName", bill.VendorRef_FullName))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorRef_FullName"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorRef_FullName"
                        End If
                        If bill.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_ListID", bill.APAccountRef_ListID))
                            LEFTSQLcmd = LEFTSQLcmd & ",APAccountRef_ListID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:APAccountRef_ListID"
                        End If
                        If bill.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("APAccountRef_FullName", bill.APAccountRef_FullName))
                            LEFTSQLcmd = LEFTSQLcmd & ",APAccountRef_FullName"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:APAccountRef_FullName"
                        End If
                        If bill.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(bill.TxnDate)))
                            LEFTSQLcmd = LEFTSQLcmd & ",TxnDate"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TxnDate"
                        End If
                        If bill.DueDate <> "" Then
                            ' As on the update, DueDate is parsed separately from TxnDate. A due
                            ' date that fails to parse stops the whole insert even when TxnDate
                            ' parsed without trouble.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(bill.DueDate)))
                            LEFTSQLcmd = LEFTSQLcmd & ",DueDate"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:DueDate"
                        End If
                        If bill.AmountDue <> "" Then
                            ' For example, under a culture whose decimal separator is a period,
                            ' the text "125.50" is bound as the decimal 125.50. Under a culture
                            ' that uses a comma for decimals and a period for grouping, the same
                            ' text is read as 12550, and no error is raised.
                            .Parameters.Add(New OracleParameter("AmountDue", Convert.ToDecimal(bill.AmountDue)))
                            LEFTSQLcmd = LEFTSQLcmd & ",AmountDue"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:AmountDue"
                        End If
                        If bill.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", bill.CurrencyRef_ListID))
                            LEFTSQLcmd = LEFTSQLcmd & ",CurrencyRef_ListID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:CurrencyRef_ListID"
                        End If
                        If bill.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", bill.CurrencyRef_FullName))
                            LEFTSQLcmd = LEFTSQLcmd & ",CurrencyRef_FullName"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:CurrencyRef_FullName"
                        End If
                        If bill.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as a decimal on insert as well. A rate that
                            ' fails to parse stops the whole bill insert, not just this column.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(bill.ExchangeRate)))
                            LEFTSQLcmd = LEFTSQLcmd & ",ExchangeRate"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:ExchangeRate"
                        End If
                        If bill.ClearExpenseLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearExpenseLines", bill.ClearExpenseLines))
                            LEFTSQLcmd = LEFTSQLcmd & ",ClearExpenseLines"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:ClearExpenseLines"
                        End If
                        If bill.ClearItemLines <> "" Then
                            .Parameters.Add(New OracleParameter("ClearItemLines", bill.ClearItemLines))
                            LEFTSQLcmd = LEFTSQLcmd & ",ClearItemLines"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:ClearItemLines"
                        End If
                        If bill.AmountDueInHomeCurrency <> "" Then
                            ' AmountDueInHomeCurrency is parsed on its own and is not worked out
                            ' here from AmountDue and ExchangeRate. For example, with AmountDue
                            ' "100.00" and ExchangeRate "1.25", this column holds whatever the
                            ' source gave for it, not a value of 125.00 computed by this method.
                            .Parameters.Add(New OracleParameter("AmountDueInHomeCurrency", Convert.ToDecimal(bill.AmountDueInHomeCurrency)))
                            LEFTSQLcmd = LEFTSQLcmd & ",AmountDueInHomeCurrency"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:AmountDueInHomeCurrency"
                        End If
                        If bill.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", bill.RefNumber))
                            LEFTSQLcmd = LEFTSQLcmd & ",RefNumber"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:RefNumber"
                        End If
                        If bill.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", bill.TermsRef_ListID))
                            LEFTSQLcmd = LEFTSQLcmd & ",TermsRef_ListID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TermsRef_ListID"
                        End If
                        If bill.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", bill.TermsRef_FullName))
                            LEFTSQLcmd = LEFTSQLcmd & ",TermsRef_FullName"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:TermsRef_FullName"
                        End If
                        If bill.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", bill.Memo))
                            LEFTSQLcmd = LEFTSQLcmd & ",Memo"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:Memo"
                        End If
                        If bill.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", bill.IsTaxIncluded))
                            LEFTSQLcmd = LEFTSQLcmd & ",IsTaxIncluded"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:IsTaxIncluded"
                        End If
                        If bill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", bill.SalesTaxCodeRef_ListID))
                            LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_ListID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_ListID"
                        End If
                        If bill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", bill.SalesTaxCodeRef_FullName))
                            LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_FullName"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_FullName"
                        End If
                        If bill.IsPaid <> "" Then
                            .Parameters.Add(New OracleParameter("IsPaid", bill.IsPaid))
                            LEFTSQLcmd = LEFTSQLcmd & ",IsPaid"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:IsPaid"
                        End If
                        ' The vendor address columns come later here than in the UPDATE. Column
                        ' order within one statement is free, as long as each Add stays next to
                        ' its placeholder.
                        If bill.VendorAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", bill.VendorAddress_Addr1))
                            ' The ten address columns are added in the same order as in the
                            ' update: Addr1 to Addr5, then City, State, PostalCode, Country and
                            ' Note.
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Addr1"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Addr1"
                        End If
                        If bill.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", bill.VendorAddress_Addr2))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Addr2"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Addr2"
                        End If
                        If bill.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", bill.VendorAddress_Addr3))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Addr3"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Addr3"
                        End If
                        If bill.VendorAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", bill.VendorAddress_Addr4))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Addr4"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Addr4"
                        End If
                        If bill.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", bill.VendorAddress_Addr5))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Addr5"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Addr5"
                        End If
                        If bill.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", bill.VendorAddress_City))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_City"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_City"
                        End If
                        If bill.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", bill.VendorAddress_State))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_State"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_State"
                        End If
                        If bill.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", bill.VendorAddress_PostalCode))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_PostalCode"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_PostalCode"
                        End If
                        If bill.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", bill.VendorAddress_Country))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Country"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Country"
                        End If
                        If bill.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", bill.VendorAddress_Note))
                            LEFTSQLcmd = LEFTSQLcmd & ",VendorAddress_Note"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:VendorAddress_Note"
                        End If
                        If bill.OpenAmount <> "" Then
                            .Parameters.Add(New OracleParameter("OpenAmount", Convert.ToDecimal(bill.OpenAmount)))
                            LEFTSQLcmd = LEFTSQLcmd & ",OpenAmount"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:OpenAmount"
                        End If
                        If bill.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", bill.ExternalGUID))
                            LEFTSQLcmd = LEFTSQLcmd & ",ExternalGUID"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:ExternalGUID"
                        End If
                        If bill.UserData <> "" Then
                            ' UserData is the last column in both halves, so it is also the last
                            ' placeholder and the last parameter of the insert.
                            .Parameters.Add(New OracleParameter("UserData", bill.UserData))
                            LEFTSQLcmd = LEFTSQLcmd & ",UserData"
                            RIGHTSQLcmd = RIGHTSQLcmd & ",:UserData"
                        End If

                        ' The join adds the parentheses and the VALUES keyword. The two halves
                        ' always have the same number of entries, because each field appends to
                        ' both halves together.
                        SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                        ' The finished text is assigned once, after both halves are complete, so
                        ' the command is not run with a partial column list.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLcmd
                    End With
                    ' This insert runs whenever Exists is not above zero, including for a bill
                    ' whose COUNT lookup did not run. If the table rejects the row, for example
                    ' through a constraint, the error is caught and logged below like any other
                    ' failure.
                    commandOracle.ExecuteNonQuery()
                    ' gRowsAdded goes up only after the insert returns without throwing. A failed
                    ' insert leaves both counters unchanged.
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress is reported as rows added plus rows updated, against gtotalRecord.
                ' Bills that failed do not move it forward, so the final figure can end up below
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' The child totals are added here and set back to 0 after each child table is
                ' written, so the total passed to ChildRecordEvent is normally this bill's own
                ' count. For example, a bill with 3 expense lines sets totalExpenseLineRet to 3,
                ' the loop reports (1,3), (2,3) and (3,3), and the total then returns to 0. These
                ' additions sit inside the Try and only happen when the bill row was stored. When
                ' gSupportSubTablesPopulate is False, nothing resets the totals and they keep
                ' growing from bill to bill.
                totalLinkedTxn = totalLinkedTxn + bill.linkedTxnList.Count
                totalExpenseLineRet = totalExpenseLineRet + bill.expenseLineRetList.Count
                totalItemLineRet = totalItemLineRet + bill.itemLineRetList.Count
                totalItemGroupLineRet = totalItemGroupLineRet + bill.itemGroupLineRetList.Count

            Catch ex As Exception
                ' SQLcmd still holds the text that was being built or run when the failure
                ' happened, so the log shows the column list. Values are not in that text, only
                ' placeholder names. The error is recorded once under TableNameQB with the bill's
                ' TxnID, and processing continues with this bill's child tables and then the next
                ' bill.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & bill.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, bill.TxnID)
            End Try

            ' The child tables are handled outside the bill's Try, so they are written even when
            ' the bill row's insert or update threw. The four tables are processed independently,
            ' in this order: linked transactions, expense lines, item lines, item group lines.
            ' Nothing here runs unless gSupportSubTablesPopulate is True.
            If gSupportSubTablesPopulate = True Then
                ' An empty list causes no delete, no events and no cancel check for this table.
                If bill.linkedTxnList.Count > 0 Then               '  Cycle through all the data in the LinkedTxnList.

                    ' Child tables are announced only when their list has entries, so a listener
                    ' gets no status text for a table that this bill does not use.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' The cancel check for each child table comes before its delete. A cancel
                    ' therefore never leaves this table emptied for the bill without its new rows
                    ' being attempted.
                    If gCancel = True Then
                        ' Linked transactions are the first child table, so a cancel seen here
                        ' leaves this bill's row stored, if it succeeded, while none of its child
                        ' tables have been touched.
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' This bill's existing linked transaction rows are deleted, then rebuilt from
                    ' the list, so the table ends up holding what the latest read returned. The
                    ' delete runs only when the list has entries, so a bill whose list is now
                    ' empty keeps its earlier rows. After the delete there is no cancel check
                    ' until the next child table, so all inserts for this table are attempted.
                    DeleteChildRecordFromDB("linkedtxnret", bill.TxnID)
                    ' The delete above and the events around it sit outside any Try in this
                    ' method. An exception from DeleteChildRecordFromDB or from a handler of these
                    ' events is not caught here and ends the method. The label "LinkedTxn" is the
                    ' same one used in the status text and in NewError below, not the table name
                    ' "linkedtxnret".
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' The same status text is raised a second time, after ChildTableEvent, so it
                    ' also follows the table announcement.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' The counter starts again at 0 for each child table of each bill, so
                    ' ChildRecordEvent reports the position within this table only.
                    Dim childRecordNumber As Long = 0
                    ' Lines are inserted in list order. A line's SeqNum, when set, is copied from
                    ' the line object and is not taken from its position in this loop.
                    For Each linkedTxnItem As LinkedTxn In bill.linkedTxnList
                        ' Each line has its own Try, so a failing line does not stop the lines
                        ' after it.
                        Try
                            ' The counter is increased before anything that can fail, so a failing
                            ' line still uses up its position. With three lines where the second
                            ' fails, the events still report positions 1, 2 and 3.
                            childRecordNumber = childRecordNumber + 1
                            ' The first event for a table reports (1, n), where n is this bill's
                            ' line count taken from the running total.
                            RaiseEvent ChildRecordEvent(childRecordNumber, totalLinkedTxn)
                            ' Both halves are cleared for each line. Otherwise this line's column
                            ' names and placeholders would be appended to the previous line's.
                            LEFTSQLcmd = ""
                            RIGHTSQLcmd = ""
                            ' The table name is fixed text. Only the column names and placeholders
                            ' change from line to line.
                            SQLcmd = "INSERT INTO linkedtxnret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnID here is the linked transaction's own id, not the bill's.
                                ' Like the bill insert, it is the first column and has no leading
                                ' comma.
                                If linkedTxnItem.TxnID <> "" Then
                                    ' The parameter name TxnID repeats the bill's, but it belongs
                                    ' to a new command, so nothing from the bill's statement
                                    ' carries over.
                                    .Parameters.Add(New OracleParameter("TxnID", linkedTxnItem.TxnID))
                                    LEFTSQLcmd = LEFTSQLcmd & "TxnID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ":TxnID"
                                End If
                                If linkedTxnItem.TxnType <> "" Then
                                    ' TxnType, RefNumber and LinkType are bound as text without
                                    ' checks. This method does not use LinkType to choose a path,
                                    ' so every linked transaction is handled the same way.
                                    .Parameters.Add(New OracleParameter("TxnType", linkedTxnItem.TxnType))
                                    LEFTSQLcmd = LEFTSQLcmd & ",TxnType"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:TxnType"
                                End If
                                If linkedTxnItem.TxnDate <> "" Then
                                    ' The linked transaction date uses the same culture-dependent
                                    ' parse as the bill dates. A value it cannot read skips only
                                    ' this row.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(linkedTxnItem.TxnDate)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",TxnDate"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:TxnDate"
                                End If
                                If linkedTxnItem.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", linkedTxnItem.RefNumber))
                                    LEFTSQLcmd = LEFTSQLcmd & ",RefNumber"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:RefNumber"
                                End If
                                If linkedTxnItem.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", linkedTxnItem.LinkType))
                                    LEFTSQLcmd = LEFTSQLcmd & ",LinkType"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:LinkType"
                                End If
                                If linkedTxnItem.Amount <> "" Then
                                    ' Amount goes through Convert.ToDecimal. A negative value such
                                    ' as "-10" parses to -10 and is stored as it is, since no sign
                                    ' check is made here.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(linkedTxnItem.Amount)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Amount"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Amount"
                                End If
                                ' PARENT_IDKEY is copied from the line object as it is. This
                                ' method neither sets it nor checks it against bill.TxnID.
                                If linkedTxnItem.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", linkedTxnItem.PARENT_IDKEY))
                                    LEFTSQLcmd = LEFTSQLcmd & ",PARENT_IDKEY"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out. Any other value, including 0, is bound as its string form.
                                If linkedTxnItem.SeqNum <> -1 Then
                                    ' SeqNum is a number on the line object but is bound as text.
                                    ' For example, a SeqNum of 3 is sent as "3", and converting it
                                    ' to the column's type is left to the database.
                                    .Parameters.Add(New OracleParameter("SeqNum", linkedTxnItem.SeqNum.ToString))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SeqNum"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SeqNum"
                                End If

                                ' The join closes the column list and opens the VALUES list. For a
                                ' line with TxnID, TxnType and Amount the result is "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' :TxnID,:TxnType,:Amount )".
                                SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' The row count that ExecuteNonQuery returns is discarded, and no
                            ' counter in this method tracks how many child rows were stored.
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The failure is logged and recorded under the linked transaction's
                            ' own TxnID, and the loop goes on to the next linked transaction.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & linkedTxnItem.TxnID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                            ' NewError receives the label "LinkedTxn", the same name given to
                            ' ChildTableEvent, as the table under which this error is recorded.
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, linkedTxnItem.TxnID)
                        End Try
                    Next
                    ' An empty name closes the table that was announced by the named
                    ' ChildTableEvent before the loop.
                    RaiseEvent ChildTableEvent("")
                    ' The reset keeps this bill's count out of the total for the next bill's
                    ' linked transactions.
                    totalLinkedTxn = 0
                End If

                ' Expense lines are replaced the same way: the delete happens only when the list
                ' has entries, then each line is inserted in its own Try.
                If bill.expenseLineRetList.Count > 0 Then               '  Cycle through all the data in the ExpenseLineRetList.

                    ' Reaching this line means the linked transaction section, if it ran, is
                    ' finished, so a cancel requested during it is seen by the check below.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' A Return here keeps the linked transaction rows already written for this
                        ' bill. Its expense, item and item group tables are not touched in this
                        ' run.
                        Return
                    End If
                    ' The expense lines stored for this bill are removed before the inserts below,
                    ' so the stored lines match the current list.
                    DeleteChildRecordFromDB("expenselineret", bill.TxnID)
                    ' The label "ExpenseLineRet" is the same one passed to NewError in this
                    ' section's Catch, so the announcement and the error records name the table
                    ' the same way.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    Dim childRecordNumber As Long = 0
                    ' Expense lines are inserted in list order, one statement per line, with a new
                    ' command for each.
                    For Each expenseLine As ExpenseLineRet In bill.expenseLineRetList
                        Try
                            childRecordNumber = childRecordNumber + 1
                            RaiseEvent ChildRecordEvent(childRecordNumber, totalExpenseLineRet)
                            LEFTSQLcmd = ""
                            RIGHTSQLcmd = ""
                            SQLcmd = "INSERT INTO expenselineret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the first column and has no leading comma. Every
                                ' later expense field appends ", name" to both halves.
                                If expenseLine.TxnLineID <> "" Then
                                    ' TxnLineID is the expense line's own id. It is the first
                                    ' column of the statement and the id written to the log when
                                    ' this line fails.
                                    .Parameters.Add(New OracleParameter("TxnLineID", expenseLine.TxnLineID))
                                    LEFTSQLcmd = LEFTSQLcmd & "TxnLineID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ":TxnLineID"
                                End If
                                If expenseLine.AccountRef_ListID <> "" Then
                                    ' The account reference pair follows the same rule as the
                                    ' bill's references: ListID and FullName are written
                                    ' independently, so a line can carry one without the other.
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID", expenseLine.AccountRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",AccountRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:AccountRef_ListID"
                                End If
                                If expenseLine.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName", expenseLine.AccountRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",AccountRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:AccountRef_FullName"
                                End If
                                If expenseLine.Amount <> "" Then
                                    ' The amount is parsed with the current culture. If the text
                                    ' cannot be read, only this expense line is skipped.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(expenseLine.Amount)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Amount"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Amount"
                                End If
                                If expenseLine.Memo <> "" Then
                                    ' An expense line's Memo is separate from the bill's Memo and
                                    ' is stored in the expense line row only.
                                    .Parameters.Add(New OracleParameter("Memo", expenseLine.Memo))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Memo"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Memo"
                                End If
                                If expenseLine.CustomerRef_ListID <> "" Then
                                    ' The customer, class, sales tax code and sales rep references
                                    ' on an expense line are each optional pairs. A line with none
                                    ' of them set leaves all eight of those columns out of the
                                    ' statement, so they take the table defaults.
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", expenseLine.CustomerRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_ListID"
                                End If
                                If expenseLine.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", expenseLine.CustomerRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_FullName"
                                End If
                                If expenseLine.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", expenseLine.ClassRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_ListID"
                                End If
                                If expenseLine.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", expenseLine.ClassRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_FullName"
                                End If
                                If expenseLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", expenseLine.SalesTaxCodeRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_ListID"
                                End If
                                If expenseLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", expenseLine.SalesTaxCodeRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_FullName"
                                End If
                                If expenseLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as the text it holds, without being
                                    ' checked against a list of allowed values.
                                    .Parameters.Add(New OracleParameter("BillableStatus", expenseLine.BillableStatus))
                                    LEFTSQLcmd = LEFTSQLcmd & ",BillableStatus"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:BillableStatus"
                                End If
                                If expenseLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", expenseLine.SalesRepRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_ListID"
                                End If
                                If expenseLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", expenseLine.SalesRepRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_FullName"
                                End If
                                ' The fifteen custom fields are bound as plain strings without
                                ' parsing, and each one is written only when it is not empty.
                                If expenseLine.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", expenseLine.CustomField1))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField1"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField1"
                                End If
                                If expenseLine.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", expenseLine.CustomField2))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField2"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField2"
                                End If
                                If expenseLine.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", expenseLine.CustomField3))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField3"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField3"
                                End If
                                If expenseLine.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", expenseLine.CustomField4))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField4"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField4"
                                End If
                                If expenseLine.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", expenseLine.CustomField5))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField5"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField5"
                                End If
                                If expenseLine.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", expenseLine.CustomField6))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField6"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField6"
                                End If
                                If expenseLine.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", expenseLine.CustomField7))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField7"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField7"
                                End If
                                If expenseLine.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", expenseLine.CustomField8))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField8"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField8"
                                End If
                                If expenseLine.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", expenseLine.CustomField9))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField9"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField9"
                                End If
                                If expenseLine.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", expenseLine.CustomField10))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField10"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField10"
                                End If
                                If expenseLine.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", expenseLine.CustomField11))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField11"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField11"
                                End If
                                If expenseLine.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", expenseLine.CustomField12))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField12"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField12"
                                End If
                                If expenseLine.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", expenseLine.CustomField13))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField13"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField13"
                                End If
                                If expenseLine.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", expenseLine.CustomField14))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField14"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField14"
                                End If
                                If expenseLine.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", expenseLine.CustomField15))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField15"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField15"
                                End If
                                If expenseLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", expenseLine.PARENT_IDKEY))
                                    LEFTSQLcmd = LEFTSQLcmd & ",PARENT_IDKEY"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule as the linked transactions applies to the
                                ' sequence number of expense lines.
                                If expenseLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", expenseLine.SeqNum.ToString))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SeqNum"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SeqNum"
                                End If

                                ' For an expense line with TxnLineID, Amount and a SeqNum of 2,
                                ' the join gives "INSERT INTO expenselineret (
                                ' TxnLineID,Amount,SeqNum ) VALUES ( :TxnLineID,:Amount,:SeqNum
                                ' )", with "2" bound as the last parameter.
                                SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The error is recorded against the expense line's TxnLineID. The
                            ' bill's other expense lines are still attempted.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & expenseLine.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                            NewError("ExpenseLineRet", "Populating Oracle  db", ex.Message, expenseLine.TxnLineID)
                        End Try
                    Next
                    ' The empty-name event is raised after the loop even when every expense line
                    ' failed, because each line's failure is caught inside the loop.
                    RaiseEvent ChildTableEvent("")
                    ' The expense total is reset so the next bill's progress counts start from
                    ' that bill's own lines.
                    totalExpenseLineRet = 0
                End If

                ' Item lines that belong directly to the bill are handled here. Lines inside item
                ' groups are written in the group section further down.
                If bill.itemLineRetList.Count > 0 Then               '  Cycle through all the data in the ItemLineRetList.

                    ' Bill-level item lines come after expense lines and before item groups. A
                    ' cancel seen here leaves the linked transactions and expense lines of this
                    ' bill already written.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' This delete is keyed by bill.TxnID. Item lines inside groups are deleted
                    ' separately, by each group's TxnLineID, after the group row is inserted.
                    DeleteChildRecordFromDB("itemlineret", bill.TxnID)
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    Dim childRecordNumber As Long = 0
                    For Each itemLine As ItemLineRet In bill.itemLineRetList
                        Try
                            childRecordNumber = childRecordNumber + 1
                            RaiseEvent ChildRecordEvent(childRecordNumber, totalItemLineRet)
                            LEFTSQLcmd = ""
                            RIGHTSQLcmd = ""
                            SQLcmd = "INSERT INTO itemlineret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the first column and has no leading comma, as in
                                ' the other child inserts.
                                If itemLine.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemLine.TxnLineID))
                                    LEFTSQLcmd = LEFTSQLcmd & "TxnLineID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ":TxnLineID"
                                End If
                                If itemLine.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemLine.ItemRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_ListID"
                                End If
                                If itemLine.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemLine.ItemRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_FullName"
                                End If
                                If itemLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID", itemLine.SalesRepRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_ListID"
                                End If
                                If itemLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName", itemLine.SalesRepRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_FullName"
                                End If
                                If itemLine.InvSiteRef_ListID <> "" Then
                                    ' The site and site location references are four separate
                                    ' columns. A line can carry a site without a location, or the
                                    ' reverse, and each one present is stored.
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", itemLine.InvSiteRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",InvSiteRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteRef_ListID"
                                End If
                                If itemLine.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", itemLine.InvSiteRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",InvSiteRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteRef_FullName"
                                End If
                                If itemLine.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",InvSiteLocRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteLocRef_ListID"
                                End If
                                If itemLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",InvSiteLocRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteLocRef_FullName"
                                End If
                                If itemLine.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are independent optional columns,
                                    ' and nothing in this method stops a line from carrying both.
                                    .Parameters.Add(New OracleParameter("SerialNumber", itemLine.SerialNumber))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SerialNumber"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SerialNumber"
                                End If
                                If itemLine.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", itemLine.LotNumber))
                                    LEFTSQLcmd = LEFTSQLcmd & ",LotNumber"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:LotNumber"
                                End If
                                ' DESC is a reserved word in Oracle SQL, so the Desc property is
                                ' stored in a column named Description. The parameter is named to
                                ' match that column.
                                If itemLine.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemLine.Desc))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Description"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Description"
                                End If
                                If itemLine.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed as decimals using the
                                    ' current culture. A value it cannot read skips this item
                                    ' line.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemLine.Quantity)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Quantity"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Quantity"
                                End If
                                If itemLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text next to Quantity. Quantity
                                    ' is not converted between units here.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemLine.UnitOfMeasure))
                                    LEFTSQLcmd = LEFTSQLcmd & ",UnitOfMeasure"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:UnitOfMeasure"
                                End If
                                If itemLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemLine.OverrideUOMSetRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_ListID"
                                End If
                                If itemLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemLine.OverrideUOMSetRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_FullName"
                                End If
                                If itemLine.Cost <> "" Then
                                    ' Cost and Amount are parsed independently, and Amount is not
                                    ' worked out from Quantity and Cost. For example, under a
                                    ' culture with a period as decimal separator, Quantity "2",
                                    ' Cost "5.00" and Amount "9.00" are stored as 2, 5.00 and
                                    ' 9.00.
                                    .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(itemLine.Cost)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Cost"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Cost"
                                End If
                                If itemLine.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(itemLine.Amount)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Amount"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Amount"
                                End If
                                If itemLine.CustomerRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID", itemLine.CustomerRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_ListID"
                                End If
                                If itemLine.CustomerRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName", itemLine.CustomerRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_FullName"
                                End If
                                If itemLine.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", itemLine.ClassRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_ListID"
                                End If
                                If itemLine.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", itemLine.ClassRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_FullName"
                                End If
                                If itemLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_ListID"
                                End If
                                If itemLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_FullName"
                                End If
                                If itemLine.BillableStatus <> "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus", itemLine.BillableStatus))
                                    LEFTSQLcmd = LEFTSQLcmd & ",BillableStatus"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as given. This method
                                ' does not check them against any stored row.
                                If itemLine.LinkedTxnID <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID", itemLine.LinkedTxnID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",LinkedTxnID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:LinkedTxnID"
                                End If
                                If itemLine.LinkedTxnLineID <> "" Then
                                    ' LinkedTxnLineID is written independently of LinkedTxnID, so
                                    ' a line can carry one without the other.
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID", itemLine.LinkedTxnLineID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",LinkedTxnLineID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:LinkedTxnLineID"
                                End If
                                If itemLine.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemLine.CustomField1))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField1"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField1"
                                End If
                                If itemLine.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemLine.CustomField2))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField2"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField2"
                                End If
                                If itemLine.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemLine.CustomField3))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField3"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField3"
                                End If
                                If itemLine.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemLine.CustomField4))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField4"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField4"
                                End If
                                If itemLine.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemLine.CustomField5))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField5"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField5"
                                End If
                                If itemLine.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemLine.CustomField6))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField6"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField6"
                                End If
                                If itemLine.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemLine.CustomField7))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField7"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField7"
                                End If
                                If itemLine.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemLine.CustomField8))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField8"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField8"
                                End If
                                If itemLine.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemLine.CustomField9))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField9"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField9"
                                End If
                                If itemLine.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemLine.CustomField10))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField10"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField10"
                                End If
                                If itemLine.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemLine.CustomField11))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField11"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField11"
                                End If
                                If itemLine.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemLine.CustomField12))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField12"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField12"
                                End If
                                If itemLine.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemLine.CustomField13))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField13"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField13"
                                End If
                                If itemLine.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemLine.CustomField14))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField14"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField14"
                                End If
                                If itemLine.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemLine.CustomField15))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField15"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField15"
                                End If
                                If itemLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemLine.PARENT_IDKEY))
                                    LEFTSQLcmd = LEFTSQLcmd & ",PARENT_IDKEY"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is copied from the line as it is, and is left
                                ' out when empty.
                                If itemLine.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY))
                                    LEFTSQLcmd = LEFTSQLcmd & ",GroupPARENT_IDKEY"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:GroupPARENT_IDKEY"
                                End If
                                If itemLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemLine.SeqNum.ToString))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SeqNum"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SeqNum"
                                End If

                                ' For an item line with TxnLineID, ItemRef_ListID, Desc and
                                ' Quantity, the text becomes "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Description,Quantity ) VALUES (
                                ' :TxnLineID,:ItemRef_ListID,:Description,:Quantity )", with the
                                ' Desc text bound to the Description placeholder.
                                SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The error is recorded against the item line's TxnLineID, and the
                            ' next item line is still attempted.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemLine.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Oracle  db", ex.Message, itemLine.TxnLineID)
                        End Try
                    Next
                    ' This closes the ItemLineRet announcement before the group section announces
                    ' its own table.
                    RaiseEvent ChildTableEvent("")
                    ' The item line total is reset here, after the last bill-level item line has
                    ' been reported.
                    totalItemLineRet = 0
                End If

                ' Each group row is inserted first, followed by that group's item lines, all
                ' inside one Try per group.
                If bill.itemGroupLineRetList.Count > 0 Then               '  Cycle through all the data in the ItemGroupLineRetList.

                    ' Item groups are the last child table, so a cancel seen here leaves the other
                    ' three child tables of this bill already written.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' The group rows stored for this bill are deleted before the groups are
                    ' rebuilt from the list.
                    DeleteChildRecordFromDB("itemgrouplineret", bill.TxnID)
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    Dim childRecordNumber As Long = 0
                    ' Groups are handled in list order. For each group, its row goes in before its
                    ' item lines, and the next group starts only after the previous group's lines
                    ' are done or have failed.
                    For Each itemGroupLine As ItemGroupLineRet In bill.itemGroupLineRetList
                        Try
                            childRecordNumber = childRecordNumber + 1
                            ' The position counter counts groups. For example, if the bill row was
                            ' stored, a bill with 2 groups of 3 item lines each reports (1,2) and
                            ' (2,2), and no events are raised for the 6 item lines.
                            RaiseEvent ChildRecordEvent(childRecordNumber, totalItemGroupLineRet)
                            LEFTSQLcmd = ""
                            RIGHTSQLcmd = ""
                            ' The group row goes into itemgrouplineret and its item lines go into
                            ' itemlineret further down, so one group produces statements against
                            ' two tables inside a single Try.
                            SQLcmd = "INSERT INTO itemgrouplineret ( "

                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' The group insert follows the same pattern as the other child
                                ' inserts: TxnLineID is first and has no leading comma.
                                If itemGroupLine.TxnLineID <> "" Then
                                    ' The group's TxnLineID is used twice: it is the group row's
                                    ' id here, and after the insert it is the key passed to
                                    ' DeleteChildRecordFromDB for the group's item lines.
                                    .Parameters.Add(New OracleParameter("TxnLineID", itemGroupLine.TxnLineID))
                                    LEFTSQLcmd = LEFTSQLcmd & "TxnLineID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ":TxnLineID"
                                End If
                                If itemGroupLine.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemGroupLine.ItemRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_ListID"
                                End If
                                If itemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemGroupLine.ItemRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_FullName"
                                End If
                                ' A group line carries both an ItemRef pair and an ItemGroupRef
                                ' pair, and each of these four columns is written only when it is
                                ' present.
                                If itemGroupLine.ItemGroupRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", itemGroupLine.ItemGroupRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemGroupRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemGroupRef_ListID"
                                End If
                                If itemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", itemGroupLine.ItemGroupRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",ItemGroupRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemGroupRef_FullName"
                                End If
                                ' The group description goes into the Description column for the
                                ' same reserved-word reason as the item lines.
                                If itemGroupLine.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", itemGroupLine.Desc))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Description"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Description"
                                End If
                                If itemGroupLine.Quantity <> "" Then
                                    ' The group's Quantity is parsed like the item line
                                    ' quantities. A group with Quantity "3" stores 3, and its item
                                    ' lines store their own quantities; nothing here multiplies
                                    ' them by the group's.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(itemGroupLine.Quantity)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",Quantity"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:Quantity"
                                End If
                                If itemGroupLine.UnitOfMeasure <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", itemGroupLine.UnitOfMeasure))
                                    LEFTSQLcmd = LEFTSQLcmd & ",UnitOfMeasure"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:UnitOfMeasure"
                                End If
                                If itemGroupLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", itemGroupLine.OverrideUOMSetRef_ListID))
                                    LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_ListID"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_ListID"
                                End If
                                If itemGroupLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", itemGroupLine.OverrideUOMSetRef_FullName))
                                    LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_FullName"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_FullName"
                                End If
                                If itemGroupLine.TotalAmount <> "" Then
                                    ' TotalAmount is parsed as a decimal using the current
                                    ' culture. If it fails, the group row and all of its item
                                    ' lines are skipped.
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(itemGroupLine.TotalAmount)))
                                    LEFTSQLcmd = LEFTSQLcmd & ",TotalAmount"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:TotalAmount"
                                End If
                                If itemGroupLine.CustomField1 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1", itemGroupLine.CustomField1))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField1"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField1"
                                End If
                                If itemGroupLine.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", itemGroupLine.CustomField2))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField2"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField2"
                                End If
                                If itemGroupLine.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", itemGroupLine.CustomField3))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField3"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField3"
                                End If
                                If itemGroupLine.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", itemGroupLine.CustomField4))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField4"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField4"
                                End If
                                If itemGroupLine.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", itemGroupLine.CustomField5))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField5"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField5"
                                End If
                                If itemGroupLine.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", itemGroupLine.CustomField6))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField6"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField6"
                                End If
                                If itemGroupLine.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", itemGroupLine.CustomField7))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField7"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField7"
                                End If
                                If itemGroupLine.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", itemGroupLine.CustomField8))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField8"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField8"
                                End If
                                If itemGroupLine.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", itemGroupLine.CustomField9))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField9"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField9"
                                End If
                                If itemGroupLine.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", itemGroupLine.CustomField10))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField10"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField10"
                                End If
                                If itemGroupLine.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", itemGroupLine.CustomField11))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField11"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField11"
                                End If
                                If itemGroupLine.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", itemGroupLine.CustomField12))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField12"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField12"
                                End If
                                If itemGroupLine.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", itemGroupLine.CustomField13))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField13"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField13"
                                End If
                                If itemGroupLine.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", itemGroupLine.CustomField14))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField14"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField14"
                                End If
                                If itemGroupLine.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", itemGroupLine.CustomField15))
                                    LEFTSQLcmd = LEFTSQLcmd & ",CustomField15"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField15"
                                End If
                                If itemGroupLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemGroupLine.PARENT_IDKEY))
                                    LEFTSQLcmd = LEFTSQLcmd & ",PARENT_IDKEY"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the group row. Any other
                                ' value is bound as text.
                                If itemGroupLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", itemGroupLine.SeqNum.ToString))
                                    LEFTSQLcmd = LEFTSQLcmd & ",SeqNum"
                                    RIGHTSQLcmd = RIGHTSQLcmd & ",:SeqNum"
                                End If

                                ' For a group with TxnLineID, ItemGroupRef_ListID and TotalAmount,
                                ' the join gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                                SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLcmd
                            End With
                            ' If this insert throws, control goes to the Catch before the delete
                            ' below. The item lines stored under this group's TxnLineID are left
                            ' as they were, and none of the group's new item lines are attempted.
                            commandOracle.ExecuteNonQuery()
                            ' Once the group row is stored, item lines already filed under this
                            ' group's TxnLineID are deleted, and the group's own item lines below
                            ' are inserted in their place. This delete is keyed by the group's
                            ' TxnLineID, not by bill.TxnID, which keys the bill-level item line
                            ' delete.
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                            ' The group's item lines run inside the group's Try and have no Catch
                            ' of their own. If one of them throws, the rest of that group's lines
                            ' are skipped, and the error is recorded under the ItemGroupLine table
                            ' with the group's TxnLineID. These lines raise no ChildRecordEvent
                            ' and are not counted in totalItemGroupLineRet.
                            For Each groupItemLine As ItemLineRet In itemGroupLine.itemLineRetList
                                ' Unlike the bill-level item lines, the delete call above runs
                                ' even when this group's itemLineRetList is empty; in that case
                                ' the loop adds nothing.
                                LEFTSQLcmd = ""
                                RIGHTSQLcmd = ""
                                ' Both halves are cleared for each item line in the group, because
                                ' SQLcmd still holds the group insert.
                                SQLcmd = "INSERT INTO itemlineret ( "

                                ' A new command is created for every item line in the group, so
                                ' parameters from the group row do not carry over.
                                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    .Parameters.Clear()
                                    If groupItemLine.TxnLineID <> "" Then
                                        ' The group's item lines go into the same itemlineret
                                        ' table as the bill-level item lines, with the same
                                        ' columns built in the same order.
                                        .Parameters.Add(New OracleParameter("TxnLineID", groupItemLine.TxnLineID))
                                        LEFTSQLcmd = LEFTSQLcmd & "TxnLineID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ":TxnLineID"
                                    End If
                                    If groupItemLine.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", groupItemLine.ItemRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_ListID"
                                    End If
                                    If groupItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", groupItemLine.ItemRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",ItemRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:ItemRef_FullName"
                                    End If
                                    If groupItemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID", groupItemLine.SalesRepRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_ListID"
                                    End If
                                    If groupItemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName", groupItemLine.SalesRepRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SalesRepRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesRepRef_FullName"
                                    End If
                                    If groupItemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", groupItemLine.InvSiteRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",InvSiteRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteRef_ListID"
                                    End If
                                    If groupItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", groupItemLine.InvSiteRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",InvSiteRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteRef_FullName"
                                    End If
                                    If groupItemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", groupItemLine.InvSiteLocRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",InvSiteLocRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteLocRef_ListID"
                                    End If
                                    If groupItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", groupItemLine.InvSiteLocRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",InvSiteLocRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:InvSiteLocRef_FullName"
                                    End If
                                    If groupItemLine.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", groupItemLine.SerialNumber))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SerialNumber"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SerialNumber"
                                    End If
                                    If groupItemLine.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", groupItemLine.LotNumber))
                                        LEFTSQLcmd = LEFTSQLcmd & ",LotNumber"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:LotNumber"
                                    End If
                                    If groupItemLine.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", groupItemLine.Desc))
                                        LEFTSQLcmd = LEFTSQLcmd & ",Description"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:Description"
                                    End If
                                    If groupItemLine.Quantity <> "" Then
                                        ' The group's item lines parse Quantity, Cost and Amount
                                        ' in the same way as the bill-level item lines. If one
                                        ' fails, the rest of the group's lines are skipped.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(groupItemLine.Quantity)))
                                        LEFTSQLcmd = LEFTSQLcmd & ",Quantity"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:Quantity"
                                    End If
                                    If groupItemLine.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", groupItemLine.UnitOfMeasure))
                                        LEFTSQLcmd = LEFTSQLcmd & ",UnitOfMeasure"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:UnitOfMeasure"
                                    End If
                                    If groupItemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", groupItemLine.OverrideUOMSetRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If groupItemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", groupItemLine.OverrideUOMSetRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",OverrideUOMSetRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If groupItemLine.Cost <> "" Then
                                        .Parameters.Add(New OracleParameter("Cost", Convert.ToDecimal(groupItemLine.Cost)))
                                        LEFTSQLcmd = LEFTSQLcmd & ",Cost"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:Cost"
                                    End If
                                    If groupItemLine.Amount <> "" Then
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(groupItemLine.Amount)))
                                        LEFTSQLcmd = LEFTSQLcmd & ",Amount"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:Amount"
                                    End If
                                    If groupItemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", groupItemLine.CustomerRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_ListID"
                                    End If
                                    If groupItemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", groupItemLine.CustomerRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomerRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomerRef_FullName"
                                    End If
                                    If groupItemLine.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", groupItemLine.ClassRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_ListID"
                                    End If
                                    If groupItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", groupItemLine.ClassRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",ClassRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:ClassRef_FullName"
                                    End If
                                    If groupItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", groupItemLine.SalesTaxCodeRef_ListID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_ListID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If groupItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", groupItemLine.SalesTaxCodeRef_FullName))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SalesTaxCodeRef_FullName"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If groupItemLine.BillableStatus <> "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus", groupItemLine.BillableStatus))
                                        LEFTSQLcmd = LEFTSQLcmd & ",BillableStatus"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:BillableStatus"
                                    End If
                                    If groupItemLine.LinkedTxnID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID", groupItemLine.LinkedTxnID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",LinkedTxnID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:LinkedTxnID"
                                    End If
                                    If groupItemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID", groupItemLine.LinkedTxnLineID))
                                        LEFTSQLcmd = LEFTSQLcmd & ",LinkedTxnLineID"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:LinkedTxnLineID"
                                    End If
                                    If groupItemLine.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", groupItemLine.CustomField1))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField1"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField1"
                                    End If
                                    If groupItemLine.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", groupItemLine.CustomField2))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField2"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField2"
                                    End If
                                    If groupItemLine.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", groupItemLine.CustomField3))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField3"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField3"
                                    End If
                                    If groupItemLine.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", groupItemLine.CustomField4))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField4"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField4"
                                    End If
                                    If groupItemLine.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", groupItemLine.CustomField5))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField5"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField5"
                                    End If
                                    If groupItemLine.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", groupItemLine.CustomField6))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField6"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField6"
                                    End If
                                    If groupItemLine.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", groupItemLine.CustomField7))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField7"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField7"
                                    End If
                                    If groupItemLine.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", groupItemLine.CustomField8))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField8"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField8"
                                    End If
                                    If groupItemLine.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", groupItemLine.CustomField9))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField9"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField9"
                                    End If
                                    If groupItemLine.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", groupItemLine.CustomField10))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField10"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField10"
                                    End If
                                    If groupItemLine.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", groupItemLine.CustomField11))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField11"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField11"
                                    End If
                                    If groupItemLine.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", groupItemLine.CustomField12))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField12"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField12"
                                    End If
                                    If groupItemLine.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", groupItemLine.CustomField13))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField13"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField13"
                                    End If
                                    If groupItemLine.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", groupItemLine.CustomField14))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField14"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField14"
                                    End If
                                    If groupItemLine.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", groupItemLine.CustomField15))
                                        LEFTSQLcmd = LEFTSQLcmd & ",CustomField15"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:CustomField15"
                                    End If
                                    If groupItemLine.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", groupItemLine.PARENT_IDKEY))
                                        LEFTSQLcmd = LEFTSQLcmd & ",PARENT_IDKEY"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is copied from the line as it is. This
                                    ' loop does not set it from itemGroupLine.TxnLineID, the key
                                    ' the delete above used.
                                    If groupItemLine.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", groupItemLine.GroupPARENT_IDKEY))
                                        LEFTSQLcmd = LEFTSQLcmd & ",GroupPARENT_IDKEY"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:GroupPARENT_IDKEY"
                                    End If
                                    If groupItemLine.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", groupItemLine.SeqNum.ToString))
                                        LEFTSQLcmd = LEFTSQLcmd & ",SeqNum"
                                        RIGHTSQLcmd = RIGHTSQLcmd & ",:SeqNum"
                                    End If

                                    ' The join uses the same form as for the bill-level item
                                    ' lines. The result differs only in which optional columns
                                    ' this line has.
                                    SQLcmd = SQLcmd & LEFTSQLcmd & " ) VALUES ( " & RIGHTSQLcmd & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLcmd
                                End With
                                ' This call has no Catch of its own. Any exception goes to the
                                ' group's Catch, which ends the loop over the group's lines.
                                commandOracle.ExecuteNonQuery()
                            Next
                        Catch ex As Exception
                            ' SQLcmd holds the text of whichever statement failed, either the
                            ' group row or one of its item lines, while the id logged is always
                            ' the group's TxnLineID.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnLineID:" & itemGroupLine.TxnLineID & ". " & SQLcmd & " " & ex.Message, gMyName, False)
                            NewError("ItemGroupLine", "Populating Oracle  db", ex.Message, itemGroupLine.TxnLineID)
                        End Try
                    Next
                    ' The group section's announcement is closed here. No further events are
                    ' raised for this bill, and the loop moves on to the next bill.
                    RaiseEvent ChildTableEvent("")
                    ' The group total is reset after this bill's groups are written, so the next
                    ' bill reports only its own group count.
                    totalItemGroupLineRet = 0
                End If
            End If
        Next
    End Sub

    '**********************************************************************************************************
    '
    'END OF POPOULATE SECTION SECTION
    '
    '**********************************************************************************************************

End Class
