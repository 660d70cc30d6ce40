Imports System.IO
Imports Xunit
Imports Enumerations

' UpdateQuickBooks and UpdateAddToQuickBooks runs, each also with ForceUpdateToQuickBooks, on MariaDB
' through the QuickBooks stand-in: a Populate first, then rows marked in the tables as the engine reads
' them (Operation 'add' / 'update', child lines by PARENT_IDKEY). Databases start with t_e2e_upd_.
<Collection("AppDataFiles")>
Public Class EngineUpdateTests

    ''' <summary>
    ''' ListID of an item in the copied company file. Prepared marks this row for update, and the
    ''' tests find it both in the database and in the company file by this key.
    ''' </summary>
    Private Const Hinge As String = "8000000D-1760000000"
    ''' <summary>
    ''' TxnID of the deposit that Prepared marks for update. AssertPushed expects its two existing
    ''' lines, 195.00 and 125.00, to still be there after the memo change.
    ''' </summary>
    Private Const CashSales As String = "4-1764600000"

    ''' <summary>Populates Item Inventory and Deposit, then marks a new item and a new deposit (one line) for
    ''' add, and the item Hinge and the deposit Cash sales for update.</summary>
    Private Shared Function Prepared(db As String) As EngineRun
        ' Each test passes its own database name, so Prepared always starts from empty tables and
        ' no two tests share rows.
        FreshDatabase(db)
        ' The Populate must come first: it fills iteminventory and deposit with the company's own
        ' keys and EditSequences, which the UPDATE statements below and the later Mod requests
        ' depend on.
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Item Inventory", "Deposit").Run()
        ' A failed Populate would make every later assertion fail for an unrelated reason, so it
        ' is checked here.
        Assert.Empty(run.Raised("TaskError"))
        ' The new item has the database-side key 'NEW-1' and names its accounts by FullName. Later
        ' tests check whether the row keeps this key or is replaced by the one QuickBooks assigns.
        Exec(db, "INSERT INTO iteminventory (ListID, Name, IncomeAccountRef_FullName, COGSAccountRef_FullName, AssetAccountRef_FullName, SalesPrice, Operation) " &
                 "VALUES ('NEW-1', 'Bracket', 'Sales', 'Cost of Goods Sold', 'Inventory Asset', 3.5, 'add')")
        ' @p0 takes Hinge; only SalesDesc changes, so AssertPushed can recognise the Mod by the
        ' text 'Steel hinge'.
        Exec(db, "UPDATE iteminventory SET SalesDesc = 'Steel hinge', Operation = 'update' WHERE ListID = @p0", Hinge)
        ' The new deposit header gets the key 'NEW-D1'; its child line below links to it through
        ' PARENT_IDKEY.
        Exec(db, "INSERT INTO deposit (TxnID, TxnDate, DepositToAccountRef_FullName, Memo, Operation) VALUES ('NEW-D1', '2026-12-10', 'Checking', 'Walk-in', 'add')")
        ' With this single line of 50, AssertPushed expects QuickBooks to report a DepositTotal of
        ' 50.00 for the Walk-in deposit.
        Exec(db, "INSERT INTO depositlineret (PARENT_IDKEY, SeqNum, AccountRef_FullName, Amount, Memo) VALUES ('NEW-D1', 1, 'Sales', 50, 'Till')")
        Exec(db, "UPDATE deposit SET Memo = 'Cash and card sales', Operation = 'update' WHERE TxnID = @p0", CashSales)
        ' The same run object is switched from Populate to UpdateQuickBooks, so callers can set
        ' Config flags or another operation and simply call Run again.
        run.Task.Operation = TaskOperation.UpdateQuickBooks
        Return run
    End Function

    ''' <summary>
    ''' Reloads the company file from disk, so it sees what QuickBooks saved during the run. The
    ''' type gets "Ret" appended, so "Deposit" matches DepositRet. It returns Nothing when no record
    ''' matches and throws when more than one does.
    ''' </summary>
    Private Shared Function QBRecord(run As EngineRun, type As String, field As String, value As String) As XElement
        Return XDocument.Load(run.CompanyPath).Descendants(type & "Ret").SingleOrDefault(Function(r) CStr(r.Element(field)) = value)
    End Function

    ''' <summary>
    ''' Null and DBNull both become Nothing, so a missing row and an empty column read the same.
    ''' That lets tests use Assert.Null after a row has been replaced.
    ''' </summary>
    Private Shared Function Cell(run As EngineRun, sql As String, ParamArray values() As Object) As String
        Dim v = Scalar(run.DbName, sql, values)
        Return If(v Is Nothing OrElse IsDBNull(v), Nothing, CStr(v))
    End Function

    ''' <summary>The marked rows reach QuickBooks as Add/Mod requests and in the file it keeps.</summary>
    Private Shared Sub AssertPushed(run As EngineRun)
        ' No table may have raised a task error, including tables that only the calling test
        ' added.
        Assert.Empty(run.Raised("TaskError"))
        ' "Completed at" is only a prefix, so the time that follows is not checked; it does rule
        ' out "Completed with errors".
        Assert.StartsWith("Completed at", Assert.Single(run.Raised("TaskCompleted")))
        Dim bracket = QBRecord(run, "ItemInventory", "Name", "Bracket")
        ' The account sent by FullName is stored by QuickBooks as a reference element, so the
        ' check goes one level down.
        Assert.Equal("Sales", CStr(bracket.Element("IncomeAccountRef").Element("FullName")))
        Assert.Equal("Steel hinge", CStr(QBRecord(run, "ItemInventory", "ListID", Hinge).Element("SalesDesc")))
        Dim walkIn = QBRecord(run, "Deposit", "Memo", "Walk-in")
        ' The total is computed from the one line and written with two decimals: 50 becomes
        ' "50.00".
        Assert.Equal("50.00", CStr(walkIn.Element("DepositTotal")))
        Assert.Equal("Till", CStr(walkIn.Element("DepositLineRet").Element("Memo")))
        Dim cash = QBRecord(run, "Deposit", "TxnID", CashSales)
        Assert.Equal("Cash and card sales", CStr(cash.Element("Memo")))
        ' The Cash sales deposit must keep its two lines, in this order, after the update that
        ' changed only its memo.
        Assert.Equal({"195.00", "125.00"}, cash.Elements("DepositLineRet").Select(Function(l) CStr(l.Element("Amount"))))
    End Sub

    ''' <summary>
    ''' The two cases build different database names, so the runs with and without force never share
    ''' tables.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UpdateQuickBooksSendsTheMarkedRowsAndWritesTheResultIntoThem(force As Boolean)
        Dim run = Prepared("t_e2e_upd_push" & If(force, "_force", ""))
        run.Config.ForceUpdateToQuickBooks = force

        ' Prepared has already set the operation to UpdateQuickBooks, so this run only pushes and
        ' does not refresh.
        run.Run()

        AssertPushed(run)
        ' Each table reports what it sent: one add and one update.
        Assert.Equal({"deposit|Update to QuickBooks|1|1|0", "iteminventory|Update to QuickBooks|1|1|0"}, run.Raised("TableCompleted").OrderBy(Function(e) e))
        ' Without a refresh the rows keep their own keys and take the operation result.
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = 'NEW-1'"))
        ' The updated row keeps its ListID and its mark changes from 'update' to 'Updated'.
        Assert.Equal("Updated", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = @p0", Hinge))
        ' The new deposit is still found under 'NEW-D1', because nothing refreshes the table in
        ' this operation.
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM deposit WHERE TxnID = 'NEW-D1'"))
        Assert.Equal("Updated", Cell(run, "SELECT Operation FROM deposit WHERE TxnID = @p0", CashSales))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UpdateAddToQuickBooksBringsBackTheNewIdsAndRefreshesTheTables(force As Boolean)
        ' Prepared sets UpdateQuickBooks; the line below replaces it with the refresh-and-update
        ' operation for this test.
        Dim run = Prepared("t_e2e_upd_refresh" & If(force, "_force", ""))
        run.Config.ForceUpdateToQuickBooks = force
        run.Task.Operation = TaskOperation.RefreshDatabaseAndUpdateQuickBooks
        ' An item added in QuickBooks since the Populate.
        EditCompany(run.CompanyPath, Sub(doc) doc.Descendants("ItemInventoryRet").First().AddAfterSelf(
            New XElement("ItemInventoryRet", New XElement("ListID", "80000020-1760000000"),
                         New XElement("TimeCreated", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")), New XElement("TimeModified", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
                         New XElement("EditSequence", "1760000001"), New XElement("Name", "Latch"), New XElement("FullName", "Latch"), New XElement("IsActive", "true"))))

        ' The ListID and EditSequence of the Latch item are new to the database, so the refresh
        ' must bring it in as a new row.
        run.Run()

        AssertPushed(run)
        Dim bracket = QBRecord(run, "ItemInventory", "Name", "Bracket")
        ' After the refresh, no row is left under 'NEW-1', so Cell returns Nothing. The item now
        ' lives under the ListID that QuickBooks assigned.
        Assert.Null(Cell(run, "SELECT Name FROM iteminventory WHERE ListID = 'NEW-1'"))
        ' The refreshed row's EditSequence equals the one QuickBooks holds, so a later Mod of this
        ' row would carry the current value.
        Assert.Equal(CStr(bracket.Element("EditSequence")), Cell(run, "SELECT EditSequence FROM iteminventory WHERE ListID = @p0", CStr(bracket.Element("ListID"))))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = @p0", CStr(bracket.Element("ListID"))))
        ' The Mod gave Hinge a new EditSequence in QuickBooks, and the refresh copies it into the
        ' database row.
        Assert.Equal(CStr(QBRecord(run, "ItemInventory", "ListID", Hinge).Element("EditSequence")), Cell(run, "SELECT EditSequence FROM iteminventory WHERE ListID = @p0", Hinge))
        Assert.Equal("Updated", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = @p0", Hinge))
        ' The deposit's new key is read from the company file by its memo, because the database no
        ' longer holds 'NEW-D1'.
        Dim walkIn = CStr(QBRecord(run, "Deposit", "Memo", "Walk-in").Element("TxnID"))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM deposit WHERE TxnID = @p0", walkIn))
        Assert.Equal("Till", Cell(run, "SELECT Memo FROM depositlineret WHERE PARENT_IDKEY = @p0", walkIn))
        ' A count of zero shows that the child line was re-keyed to the new TxnID or replaced, not
        ' left behind under the old parent key.
        Assert.Equal(0L, CLng(Scalar(run.DbName, "SELECT COUNT(*) FROM depositlineret WHERE PARENT_IDKEY = 'NEW-D1'")))
        Assert.Equal(CStr(QBRecord(run, "Deposit", "TxnID", CashSales).Element("EditSequence")), Cell(run, "SELECT EditSequence FROM deposit WHERE TxnID = @p0", CashSales))
        Assert.Equal("Updated", Cell(run, "SELECT Operation FROM deposit WHERE TxnID = @p0", CashSales))
        ' The table is refreshed from QuickBooks too.
        Assert.Equal("Latch", Cell(run, "SELECT Name FROM iteminventory WHERE ListID = '80000020-1760000000'"))
    End Sub

    <Fact>
    Public Sub RowsRefusedByQuickBooksOrByTheChecksAreMarkedErrorAndTheOthersStillGo()
        ' Prepared's rows are still present, so the test also proves that the valid item 'NEW-1'
        ' is added despite the failures.
        Dim run = Prepared("t_e2e_upd_errors")
        ' A name QuickBooks already holds, and an item with no name (refused before sending).
        Exec(run.DbName, "INSERT INTO iteminventory (ListID, Name, Operation) VALUES ('NEW-2', 'Hinge', 'add'), ('NEW-3', NULL, 'add')")
        ' Two new bills, one for a vendor QuickBooks lacks.
        run.Task.Tables.Add("Bill")
        ' BILL-1 names a vendor the company lacks; BILL-2 names one the test expects QuickBooks to
        ' accept.
        Exec(run.DbName, "INSERT INTO bill (TxnID, VendorRef_FullName, TxnDate, Operation) VALUES ('BILL-1', 'Nobody', '2026-12-10', 'add'), ('BILL-2', 'Coastal Fasteners', '2026-12-10', 'add')")
        ' Each bill gets one expense line, linked by PARENT_IDKEY to its TxnID.
        Exec(run.DbName, "INSERT INTO expenselineret (PARENT_IDKEY, SeqNum, AccountRef_FullName, Amount) VALUES ('BILL-1', 1, 'Sales', 10), ('BILL-2', 1, 'Sales', 12)")
        ' An invoice with no customer, refused by the checks: its request log holds no request.
        run.Task.Tables.Add("Invoice")
        Exec(run.DbName, "INSERT INTO invoice (TxnID, TxnDate, Operation) VALUES ('INV-1', '2026-12-10', 'add')")
        ' This setting makes the engine write the request log read below. The log file is deleted
        ' first, so only this run's entries are checked.
        run.Config.SaveXmlRsUpdateTask = True
        Dim requestLog As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IxlaTra", "IxlaTraDesktop", "Log Files", "Invoice_UpdateRqRs.txt")
        File.Delete(requestLog)

        run.Run()

        ' "INV-1->" followed at once by a line break means the entry for INV-1 holds no request
        ' text, because the checks stopped it before sending.
        Assert.Contains("INV-1->" & Environment.NewLine, File.ReadAllText(requestLog))

        Assert.StartsWith("Completed with errors", Assert.Single(run.Raised("TaskCompleted")))
        ' 'NEW-2' repeats the name Hinge, which QuickBooks already holds, and is marked Error.
        Assert.Equal("Error", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = 'NEW-2'"))
        ' 'NEW-3' has a null Name, is refused before sending, and gets the same Error mark.
        Assert.Equal("Error", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = 'NEW-3'"))
        ' Only the rows with 'NEW-' keys are selected, sorted so the expected order is fixed.
        Dim errors = EngineSetup.Rows(run.DbName, "SELECT IDKEY, FunctionFail, ErrorMessage FROM error_table WHERE IDKEY LIKE 'NEW-%' ORDER BY IDKEY").Rows
        ' Both failures are logged under AddRecords; the messages show one refusal came from
        ' QuickBooks and one from the checks.
        Assert.Equal({"NEW-2|AddRecords|The name ""Hinge"" of the list element is already in use.",
                      "NEW-3|AddRecords|To add an ItemInventory record, you need to enter a name."},
                     errors.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
        ' The company file ends with exactly Hinge and Bracket, so neither refused item was saved.
        Assert.Equal({"Hinge", "Bracket"}, XDocument.Load(run.CompanyPath).Descendants("ItemInventoryRet").Select(Function(r) CStr(r.Element("Name"))))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = 'NEW-1'"))
        ' Only the bill QuickBooks took is counted as added.
        Assert.Equal("Error", Cell(run, "SELECT Operation FROM bill WHERE TxnID = 'BILL-1'"))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM bill WHERE TxnID = 'BILL-2'"))
        ' For bills, the counts read 1, 0, 0: only BILL-2 counts as added.
        Assert.Contains("bill|Update to QuickBooks|1|0|0", run.Raised("TableCompleted"))
    End Sub

    <Fact>
    Public Sub NewCustomersVendorsAndJournalEntriesReachQuickBooksWithTheirOpeningBalancesDatesAndFlags()
        Dim db As String = "t_e2e_upd_openbalance"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.UpdateQuickBooks, 100, "Customer", "Vendor", "Journal Entry")
        ' The customer's name contains "!", and Balance and OpenBalanceDate are set so that the
        ' new record carries an opening balance.
        Exec(db, "INSERT INTO customer (ListID, Name, Balance, OpenBalanceDate, Operation) VALUES ('NEW-C1', 'Delta Diner!', 50, '2026-01-15', 'add')")
        Exec(db, "INSERT INTO vendor (ListID, Name, Balance, OpenBalanceDate, Operation) VALUES ('NEW-V1', 'Harbor Supply', 30, '2026-02-01', 'add')")
        ' A new adjusting journal entry.
        Exec(db, "INSERT INTO journalentry (TxnID, TxnDate, RefNumber, IsAdjustment, Operation) VALUES ('NEW-J1', '2026-12-10', 'ADJ-1', 1, 'add')")
        ' The debit and credit lines are both 15, so the journal entry balances.
        Exec(db, "INSERT INTO journaldebitlineret (PARENT_IDKEY, AccountRef_FullName, Amount) VALUES ('NEW-J1', 'Sales', 15)")
        Exec(db, "INSERT INTO journalcreditlineret (PARENT_IDKEY, AccountRef_FullName, Amount) VALUES ('NEW-J1', 'Checking', 15)")

        run.Run()

        ' The "!" reaches QuickBooks as itself, not as the text of its escape.
        Dim delta = QBRecord(run, "Customer", "Name", "Delta Diner!")
        Assert.NotNull(delta)
        ' The Balance column reaches QuickBooks as OpenBalance with two decimals: 50 becomes
        ' "50.00".
        Assert.Equal("50.00", CStr(delta.Element("OpenBalance")))
        Assert.Equal("2026-01-15", CStr(delta.Element("OpenBalanceDate")))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM customer WHERE ListID = 'NEW-C1'"))
        Dim harbor = QBRecord(run, "Vendor", "Name", "Harbor Supply")
        Assert.Equal("30.00", CStr(harbor.Element("OpenBalance")))
        Assert.Equal("2026-02-01", CStr(harbor.Element("OpenBalanceDate")))
        ' IsAdjustment stored as 1 arrives in QuickBooks as "true".
        Assert.Equal("true", CStr(QBRecord(run, "JournalEntry", "RefNumber", "ADJ-1").Element("IsAdjustment")))
    End Sub

    ' Two custom fields of an invoice line that hold the same value each go to QuickBooks under their own name.
    <Fact>
    Public Sub LineCustomFieldsWithTheSameValueKeepTheirOwnNames()
        Dim db As String = "t_e2e_upd_linefields"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.UpdateQuickBooks, 100, "Invoice")
        ' Two string custom-field definitions, Color and Trim, are added after the first existing
        ' DataExtDefRet, so QuickBooks knows both names.
        EditCompany(run.CompanyPath, Sub(doc) doc.Descendants("DataExtDefRet").First().AddAfterSelf(
            From n In {"Color", "Trim"} Select New XElement("DataExtDefRet", New XElement("OwnerID", "0"), New XElement("DataExtName", n),
                                                           New XElement("DataExtType", "STR255TYPE"), New XElement("AssignToObject", "Item"))))
        Exec(db, "INSERT INTO invoice (TxnID, CustomerRef_FullName, TxnDate, Operation) VALUES ('NEW-I1', 'Abbot Hardware', '2026-12-10', 'add')")
        ' CustomField1 and CustomField2 hold the same value 'Red'; only their names tell them
        ' apart.
        Exec(db, "INSERT INTO invoicelineret (PARENT_IDKEY, SeqNum, ItemRef_FullName, Quantity, Rate, CustomField1, CustomField2) VALUES ('NEW-I1', 1, 'Hinge', 2, 5, 'Red', 'Red')")

        run.Run()

        ' The test takes the last InvoiceRet in the file as the one this run added.
        Dim line = XDocument.Load(run.CompanyPath).Descendants("InvoiceRet").Last().Element("InvoiceLineRet")
        ' The expected order Color then Trim follows CustomField1 then CustomField2.
        Assert.Equal({"Color:Red", "Trim:Red"}, line.Elements("DataExt").Select(Function(d) CStr(d.Element("DataExtName")) & ":" & CStr(d.Element("DataExtValue"))))
    End Sub

    ' Terms rows marked refresh are read back from QuickBooks by their ListID; an added term takes its result,
    ' and an added unit set sends its base unit's abbreviation inside BaseUnit.
    <Fact>
    Public Sub TermsAndUnitSetRowsReachQuickBooksAndAreReadBack()
        Dim db As String = "t_e2e_upd_terms"
        FreshDatabase(db)
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.UpdateQuickBooks, 100, "Date Driven Terms", "Unit Of Measure Set")
        ' Both terms records are added with known ListIDs and EditSequences, so the refreshed rows
        ' can be compared with them exactly.
        EditCompany(run.CompanyPath, Sub(doc) doc.Root.Element("QBXMLMsgsRs").Add(
            <DateDrivenTermsRet><ListID>80000030-1760000000</ListID><EditSequence>1760000005</EditSequence><Name>10th Net</Name><DayOfMonthDue>10</DayOfMonthDue></DateDrivenTermsRet>,
            <StandardTermsRet><ListID>80000031-1760000000</ListID><EditSequence>1760000006</EditSequence><Name>Net 30</Name><StdDueDays>30</StdDueDays></StandardTermsRet>))
        ' The database name 'Tenth' differs from the company's '10th Net', so the refresh must
        ' overwrite it.
        Exec(db, "INSERT INTO datedriventerms (ListID, Name, Operation) VALUES ('80000030-1760000000', 'Tenth', 'refresh')")
        Exec(db, "INSERT INTO standardterms (ListID, Name, Operation) VALUES ('80000031-1760000000', 'Thirty', 'refresh')")
        Exec(db, "INSERT INTO datedriventerms (ListID, Name, DayOfMonthDue, Operation) VALUES ('NEW-T1', '15th Net', 15, 'add')")
        ' The unit set gives both the name and the abbreviation of its base unit.
        Exec(db, "INSERT INTO unitofmeasureset (ListID, Name, UnitOfMeasureType, BaseUnitName, BaseUnitAbbreviation, Operation) VALUES ('NEW-U1', 'Each', 'Count', 'Each', 'ea', 'add')")

        run.Run()

        ' Name and EditSequence come from QuickBooks, and the mark changes from 'refresh' to
        ' 'Refreshed'.
        Assert.Equal("10th Net|1760000005|Refreshed", String.Join("|", EngineSetup.Rows(db, "SELECT Name, EditSequence, Operation FROM datedriventerms WHERE ListID = '80000030-1760000000'").Rows(0).ItemArray))
        ' standardterms holds only the one row, so Rows(0) needs no WHERE clause.
        Assert.Equal("Net 30|1760000006|Refreshed", String.Join("|", EngineSetup.Rows(db, "SELECT Name, EditSequence, Operation FROM standardterms").Rows(0).ItemArray))
        Assert.Equal("Added", Cell(run, "SELECT Operation FROM datedriventerms WHERE ListID = 'NEW-T1'"))
        ' The abbreviation sits inside the BaseUnit element of the saved unit set.
        Assert.Equal("ea", CStr(QBRecord(run, "UnitOfMeasureSet", "Name", "Each").Element("BaseUnit").Element("Abbreviation")))
    End Sub

    <Fact>
    Public Sub AModWithAnOutOfDateEditSequenceIsSentAgainWithTheCurrentOne()
        Dim run = Prepared("t_e2e_upd_editsequence")
        ' An EditSequence of '1' differs from the one QuickBooks holds for Hinge, so the first Mod
        ' is sent with an out-of-date value.
        Exec(run.DbName, "UPDATE iteminventory SET EditSequence = '1' WHERE ListID = @p0", Hinge)

        run.Run()

        ' AssertPushed passing means the resent Mod still delivered 'Steel hinge'.
        AssertPushed(run)
        Assert.Equal("Updated", Cell(run, "SELECT Operation FROM iteminventory WHERE ListID = @p0", Hinge))
    End Sub

    <Fact>
    Public Sub WithoutSetOperationFieldToResultThePushedRowsGetAnEmptyOperation()
        Dim run = Prepared("t_e2e_upd_nullresult")
        run.Task.Operation = TaskOperation.RefreshDatabaseAndUpdateQuickBooks
        ' With this flag off, no result is written back, even for rows the refresh brings in.
        run.Config.SetOperationFieldToResult = False

        run.Run()

        AssertPushed(run)
        ' A count of zero covers every row in the table, both the pushed rows and the refreshed
        ' ones.
        Assert.Equal(0L, CLng(Scalar(run.DbName, "SELECT COUNT(*) FROM iteminventory WHERE Operation IS NOT NULL")))
        Assert.Equal(0L, CLng(Scalar(run.DbName, "SELECT COUNT(*) FROM deposit WHERE Operation IS NOT NULL")))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ATableWithNoPopulateHistoryIsPushedButNotReportedAsRefreshed(force As Boolean)
        Dim db = "t_e2e_upd_nohistory" & If(force, "_force", "")
        FreshDatabase(db)
        ' The sample company file holds no vendor credit, so the Populate leaves no history row for it.
        Dim run = NewRun(db, CompanyCopy(db), TaskOperation.Populate, 100, "Deposit", "Vendor Credit").Run()
        ' The new vendor credit has one expense line of 20, which sets the expected CreditAmount.
        Exec(db, "INSERT INTO vendorcredit (TxnID, VendorRef_FullName, TxnDate, RefNumber, Operation) VALUES ('NEW-V1', 'Coastal Fasteners', '2026-12-12', 'VC-1', 'add')")
        Exec(db, "INSERT INTO expenselineret (PARENT_IDKEY, SeqNum, AccountRef_FullName, Amount, Memo) VALUES ('NEW-V1', 1, 'Cost of Goods Sold', 20, 'Broken')")
        ' The deposit changes in QuickBooks, so its refresh has a row to bring.
        EditCompany(run.CompanyPath, Sub(doc)
                                         Dim cash = doc.Descendants("DepositRet").First()
                                         cash.Element("Memo").Value = "Cash sales, counted"
                                         ' TimeModified is set to now, dating the memo change
                                         ' after the Populate.
                                         cash.Element("TimeModified").Value = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")
                                     End Sub)
        run.Task.Operation = TaskOperation.RefreshDatabaseAndUpdateQuickBooks
        run.Config.ForceUpdateToQuickBooks = force

        run.Run()

        ' The refreshed deposit row takes the memo that was edited in the company file.
        Assert.Equal("Cash sales, counted", Cell(run, "SELECT Memo FROM deposit WHERE TxnID = @p0", CashSales))
        Dim credit = QBRecord(run, "VendorCredit", "RefNumber", "VC-1")
        Assert.Equal("20.00", CStr(credit.Element("CreditAmount")))
        ' The credit's expense line is found under the TxnID that QuickBooks assigned, not under
        ' 'NEW-V1'.
        Assert.Equal("Broken", Cell(run, "SELECT Memo FROM expenselineret WHERE PARENT_IDKEY = @p0", CStr(credit.Element("TxnID"))))
        ' Only the push is reported for the vendor credit table: it was neither refreshed nor populated.
        Assert.Equal({"vendorcredit|Update and Refresh"}, run.Raised("TableCompleted").Where(Function(e) e.StartsWith("vendorcredit|")).Select(Function(e) String.Join("|", e.Split("|"c).Take(2))))
    End Sub

End Class
