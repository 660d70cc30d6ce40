Imports System.IO
Imports Xunit
Imports Enumerations

' PopulateDatabase and RefreshDatabase runs (RunTask as the console starts it) on MariaDB through the QuickBooks
' stand-in, over a paged list (Customer), ItemInventory, Deposit, a card refund, a check and an item receipt;
' databases start with t_e2e_pop_.
<Collection("AppDataFiles")>
Public Class EnginePopulateRefreshTests

    ''' <summary>
    ''' Folder where runs write their XML response traces; the populate test reads
    ''' Customer_Populate_Response.txt from here to count the page requests.
    ''' </summary>
    Private Shared ReadOnly LogFolder As String =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IxlaTra", "IxlaTraDesktop", "Log Files")

    ' A QuickBooks time stamp of now, as the stand-in compares them (the clock time named).
    Private Shared Function Stamp() As String
        ' The invariant culture keeps the separators fixed whatever the machine locale is. No zone
        ' offset is written, unlike the fixed TimeCreated values in the records, and precision
        ' stops at whole seconds.
        Return DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Matches the first &lt;type&gt;Ret element at any depth whose TxnID, or ListID when it has no
    ''' TxnID, equals id. First throws when nothing matches, so a mistyped id fails the test during
    ''' setup rather than in an assertion.
    ''' </summary>
    Private Shared Function Record(doc As XDocument, type As String, id As String) As XElement
        Return doc.Descendants(type & "Ret").First(Function(r) CStr(If(r.Element("TxnID"), r.Element("ListID"))) = id)
    End Function

    ' A copy of a record under new IDs (its lines too), placed after it; changed now when stamped.
    Private Shared Function Copy(doc As XDocument, type As String, id As String, newId As String) As XElement
        Dim rec As XElement = Record(doc, type, id)
        ' New XElement(rec) is a deep copy, so renaming IDs on the twin leaves the original record
        ' untouched.
        Dim twin As New XElement(rec)
        ' Same key rule as Record: TxnID for transactions, ListID for list records.
        Dim key As XElement = If(twin.Element("TxnID"), twin.Element("ListID"))
        key.Value = newId
        ' Only the key and the TxnLineIDs change. TimeModified and EditSequence keep the
        ' original's values, so callers stamp TimeModified themselves when a refresh has to see
        ' the copy.
        Dim n As Integer = 0
        For Each line In twin.Descendants("TxnLineID")
            n += 1
            line.Value = newId & "-" & n
        Next
        ' The twin goes directly after its original, so it sits in the same parent as the records
        ' of its type.
        rec.AddAfterSelf(twin)
        Return twin
    End Function

    ' Moves a record to the deleted records, as QuickBooks keeps them.
    Private Shared Sub Delete(doc As XDocument, type As String, id As String)
        Dim rec As XElement = Record(doc, type, id)
        ' A record counts as a list record only if it has its own ListID child. Transactions carry
        ' ListIDs only inside nested refs, so they fall to the Txn branch.
        Dim isList As Boolean = rec.Element("ListID") IsNot Nothing
        ' Lists become ListDeletedRet with ListDelType, ListID, TimeCreated, TimeDeleted and
        ' FullName. Transactions become TxnDeletedRet with TxnDelType, TxnID, TimeCreated,
        ' TimeDeleted and RefNumber. A transaction with no RefNumber gets none, because a Nothing
        ' content item adds nothing.
        rec.ReplaceWith(New XElement(If(isList, "ListDeletedRet", "TxnDeletedRet"),
            New XElement(If(isList, "ListDelType", "TxnDelType"), type), rec.Element(If(isList, "ListID", "TxnID")), rec.Element("TimeCreated"),
            New XElement("TimeDeleted", Stamp()), If(isList, New XElement("FullName", CStr(rec.Element("FullName"))), rec.Element("RefNumber"))))
    End Sub

    Private Shared Function Column(db As String, sql As String) As List(Of String)
        ' Each row is flattened to one string with its values joined by "|" and DBNull shown as
        ' empty. For example, "Abbot Hardware:Shop Refit|" means CustomField1 is null for that
        ' customer.
        Return Rows(db, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "", CStr(v))))).ToList()
    End Function

    ' A populated database over the company file of the same name, for the refresh tests.
    Private Shared Function Populated(db As String, ParamArray tables() As String) As String
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' Populates the listed tables at 100 records per query. The returned company path lets the
        ' caller edit the same file before a refresh.
        NewRun(db, company, TaskOperation.Populate, 100, tables).Run()
        Return company
    End Function

    <Fact>
    Public Sub PopulateBringsEveryRecordAndChildLinePagingPastAmountPerQuery()
        Dim db As String = "t_e2e_pop_populate"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' A second deposit with both of its lines, differing only by its IDs and memo.
        EditCompany(company, Sub(doc) Copy(doc, "Deposit", "4-1764600000", "40-1764600000").Element("Memo").Value = "Second deposit")
        ' A page size of 3 against four customers forces one Start request and one Continue
        ' request. Standard Terms is listed only to check its history row at the end.
        Dim run = NewRun(db, company, TaskOperation.Populate, 3, "Customer", "Item Inventory", "Deposit", "Standard Terms")
        ' SaveXmlRsPopulateTask writes the trace file. With AppendXmlResponseOnFile off the file
        ' holds only this run, so the regex counts below see only these requests.
        ' DontUpdateHistoryTable off lets the history table be checked.
        run.Config.SaveXmlRsPopulateTask = True
        run.Config.AppendXmlResponseOnFile = False
        run.Config.DontUpdateHistoryTable = False
        run.Run()

        ' Four customers over pages of three: the count, a Start page and one Continue page.
        Assert.Equal({"Abbot Hardware|North", "Abbot Hardware:Shop Refit|", "Birch Cafe|", "Corner Bakery|"},
                     Column(db, "SELECT FullName, CustomField1 FROM customer ORDER BY FullName"))
        ' The record event carries sent|total, so this is the fourth of four customers.
        Assert.Contains("Record:4|4", run.Events)
        Dim trace As String = File.ReadAllText(Path.Combine(LogFolder, "Customer_Populate_Response.txt"))
        ' Four records at three per page: the Start request brings 3 and the single Continue
        ' request, with the iterator ID from the first answer, brings the last 1.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(trace, "iterator=""Start"" ><MaxReturned>3<").Count)
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(trace, "iterator=""Continue"" iteratorID=""[^""]+"" ><MaxReturned>3<").Count)
        ' Ref elements are flattened into columns named after the ref and its field, such as
        ' PrefVendorRef_FullName.
        Assert.Equal({"Hinge|40.00000|Coastal Fasteners|Inventory Asset"},
                     Column(db, "SELECT Name, QuantityOnHand, PrefVendorRef_FullName, AssetAccountRef_FullName FROM iteminventory"))
        Assert.Equal({"4-1764600000|Cash sales|320.00000", "40-1764600000|Second deposit|320.00000"},
                     Column(db, "SELECT TxnID, Memo, DepositTotal FROM deposit ORDER BY TxnID"))
        ' Child lines are stored apart and tied to their deposit by PARENT_IDKEY. The copy's lines
        ' keep the renumbered IDs that Copy gave them.
        Assert.Equal({"4-1764600000|5-1764600000|195.00000|Birch Cafe", "4-1764600000|6-1764600000|125.00000|",
                      "40-1764600000|40-1764600000-1|195.00000|Birch Cafe", "40-1764600000|40-1764600000-2|125.00000|"},
                     Column(db, "SELECT PARENT_IDKEY, TxnLineID, Amount, EntityRef_FullName FROM depositlineret ORDER BY PARENT_IDKEY, TxnLineID"))

        ' Sorted before comparing because the order in which tables complete is not fixed. The
        ' first number after the operation is the rows added: 4 customers, 2 deposits, 1 item.
        Assert.Equal({"customer|Populate from QuickBooks|4|0|0", "deposit|Populate from QuickBooks|2|0|0", "iteminventory|Populate from QuickBooks|1|0|0"},
                     run.Raised("TableCompleted").OrderBy(Function(e) e))
        Assert.StartsWith("Completed at: ", run.Raised("TaskCompleted").Single())
        ' Standard Terms has no case in Populate: it is not run, so its history row shows nothing added.
        Assert.Equal({"customer|4", "deposit|2", "iteminventory|1", "standardterms|", db & " task|7"},
                     Column(db, "SELECT TableName, RowsAdded FROM history ORDER BY TableName"))
    End Sub

    <Fact>
    Public Sub RefreshBringsChangedAddedAndDeletedListsAndTransactions()
        Dim db As String = "t_e2e_pop_refresh"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' Gives Birch Cafe a ship-to address, so the populate stores a child row that the refresh
        ' must later clear.
        EditCompany(company, Sub(doc) Record(doc, "Customer", "80000008-1760000000").Element("JobStatus").AddBeforeSelf(
                                 <ShipToAddress><Name>Back door</Name><Addr1>3 Elm Lane</Addr1><City>Bath</City><DefaultShipTo>true</DefaultShipTo></ShipToAddress>))
        NewRun(db, company, TaskOperation.Populate, 100, "Customer", "Item Inventory", "Deposit").Run()
        ' The ship-to row is keyed by Birch Cafe's ListID.
        Assert.Equal({"80000008-1760000000|Back door"}, Column(db, "SELECT PARENT_IDKEY, Name FROM shiptoaddressret"))
        ' Birch Cafe changes and has no ship-to address any more.
        EditCompany(company, Sub(doc)
                                 Dim birch = Record(doc, "Customer", "80000008-1760000000")
                                 birch.Element("Phone").Value = "207-555-0199"
                                 birch.Element("ShipToAddress").Remove()
                                 ' Stamping TimeModified is what makes the refresh treat Birch
                                 ' Cafe as changed.
                                 birch.Element("TimeModified").Value = Stamp()
                                 ' Removes Shop Refit (80000007-1760000000) the way QuickBooks
                                 ' lists deleted records.
                                 Delete(doc, "Customer", "80000007-1760000000")
                                 ' A new item, Latch, under a new ListID, stamped so the refresh
                                 ' picks it up as added.
                                 Dim latch = Copy(doc, "ItemInventory", "8000000D-1760000000", "80000020-1760000000")
                                 latch.Element("Name").Value = "Latch" : latch.Element("FullName").Value = "Latch"
                                 latch.Element("TimeModified").Value = Stamp()
                                 ' A new deposit keeping only the first of the copied lines. The
                                 ' original deposit is then deleted.
                                 Dim second = Copy(doc, "Deposit", "4-1764600000", "30-1764600000")
                                 second.Elements("DepositLineRet").Last.Remove()
                                 second.Element("TimeModified").Value = Stamp()
                                 Delete(doc, "Deposit", "4-1764600000")
                             End Sub)
        Dim run = NewRun(db, company, TaskOperation.Refresh, 100, "Customer", "Item Inventory", "Deposit").Run()

        ' Shop Refit is gone and Birch Cafe has its new phone.
        Assert.Equal({"Abbot Hardware|207-555-0141", "Birch Cafe|207-555-0199"}, Column(db, "SELECT Name, Phone FROM customer ORDER BY Name"))
        ' The stored ship-to row is removed even though Birch Cafe's record just lacks the
        ' element, with no deletion entry.
        Assert.Empty(Column(db, "SELECT Name FROM shiptoaddressret"))
        Assert.Equal({"Hinge", "Latch"}, Column(db, "SELECT Name FROM iteminventory ORDER BY Name"))
        Assert.Equal({"30-1764600000"}, Column(db, "SELECT TxnID FROM deposit"))
        ' Only the line kept on the new deposit remains, 30-1764600000-1 for 195.
        Assert.Equal({"30-1764600000|30-1764600000-1|195.00000"}, Column(db, "SELECT PARENT_IDKEY, TxnLineID, Amount FROM depositlineret"))

        ' One Table event per table, compared sorted because their order is not fixed.
        Assert.Equal({"Customer", "Item Inventory", "Deposit"}.OrderBy(Function(t) t), run.Raised("Table").OrderBy(Function(t) t))
        ' Customer shows 0 added and 1 updated (Birch Cafe). Deposit and item each show 1 added.
        Assert.Equal({"customer|Refresh from QuickBooks|0|1|0", "deposit|Refresh from QuickBooks|1|0|0", "iteminventory|Refresh from QuickBooks|1|0|0"},
                     run.Raised("TableCompleted").OrderBy(Function(t) t))
        Assert.StartsWith("Completed at: ", run.Raised("TaskCompleted").Single())
        ' The task row holds 2 added (the deposit and Latch) and 1 updated (Birch Cafe). The table
        ' rows leave the unused count null.
        Assert.Equal({"customer|Refresh from QuickBooks||1", "deposit|Refresh from QuickBooks|1|", "iteminventory|Refresh from QuickBooks|1|", db & " task|Refresh from QuickBooks|2|1"},
                     Column(db, "SELECT TableName, LSOperation, RowsAdded, RowsUpdated FROM history ORDER BY TableName"))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub PopulatePagesItemInventoryAndDepositOneRecordAtATime(multiThreading As Boolean)
        Dim db As String = "t_e2e_pop_pages"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        EditCompany(company, Sub(doc)
                                 Copy(doc, "Deposit", "4-1764600000", "40-1764600000")
                                 Copy(doc, "ItemInventory", "8000000D-1760000000", "80000020-1760000000").Element("Name").Value = "Latch"
                             End Sub)
        ' One record per query, so every item and every deposit comes in its own page. Each
        ' deposit's lines must still arrive whole.
        Dim run = NewRun(db, company, TaskOperation.Populate, 1, "Item Inventory", "Deposit")
        ' The theory runs with and without multi-threading, and both must store the same rows.
        run.Config.PopulateMultiThreading = multiThreading
        run.Run()
        Assert.Equal({"Hinge", "Latch"}, Column(db, "SELECT Name FROM iteminventory ORDER BY Name"))
        ' Both deposits keep their two lines, whether original or copied.
        Assert.Equal({"4-1764600000|2", "40-1764600000|2"}, Column(db, "SELECT PARENT_IDKEY, COUNT(*) FROM depositlineret GROUP BY PARENT_IDKEY ORDER BY PARENT_IDKEY"))
        Assert.Equal({"deposit|Populate from QuickBooks|2|0|0", "iteminventory|Populate from QuickBooks|2|0|0"}, run.Raised("TableCompleted").OrderBy(Function(e) e))
    End Sub

    ' In date chunks, the last chunk's query stops at the task's end date.
    <Fact>
    Public Sub PopulateInDateChunksBringsOnlyTheTasksDates()
        Dim db As String = "t_e2e_pop_chunks"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' Dates the copy inside the task's range. The assertion shows that the original deposit's
        ' date falls outside it.
        EditCompany(company, Sub(doc) Copy(doc, "Deposit", "4-1764600000", "40-1764600000").Element("TxnDate").Value = "2026-11-20")
        Dim run = NewRun(db, company, TaskOperation.Populate, 100, "Deposit")
        run.Task.DateMacro = qbDateMacro.Custom
        run.Task.FromDate = "2026-11-15"
        run.Task.ToDate = "2026-11-25"
        ' A 30-day chunk is wider than the 10-day range, so the single chunk would run past ToDate
        ' unless the query is cut at the task's end date.
        run.Task.NumberOfDayInChunk = 30
        run.Run()
        Assert.Equal({"40-1764600000"}, Column(db, "SELECT TxnID FROM deposit"))
    End Sub

    ' A refund's card details sit in CreditCardTxnInfo; a line of an item group names the group line; a sales receipt
    ' carries Other and ExternalGUID; a vendor's contacts are numbered in their order.
    <Fact>
    Public Sub PopulateBringsTheCardDetailsOfRefundsTheGroupOfGroupedCheckLinesTheExtrasOfSalesReceiptsAndTheOrderOfVendorContacts()
        Dim db As String = "t_e2e_pop_refundcheck"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' The deposit is looked up only as a place to insert the three new transactions.
        EditCompany(company, Sub(doc) Record(doc, "Deposit", "4-1764600000").AddAfterSelf(
            <ARRefundCreditCardRet>
                <TxnID>50-1764600000</TxnID>
                <TimeCreated>2026-12-02T10:00:00-05:00</TimeCreated>
                <TimeModified>2026-12-02T10:00:00-05:00</TimeModified>
                <EditSequence>1764687600</EditSequence>
                <CustomerRef><ListID>80000008-1760000000</ListID><FullName>Birch Cafe</FullName></CustomerRef>
                <RefundFromAccountRef><ListID>80000001-1760000000</ListID><FullName>Checking</FullName></RefundFromAccountRef>
                <TxnDate>2026-12-02</TxnDate>
                <TotalAmount>25.00</TotalAmount>
                <CreditCardTxnInfo>
                    <CreditCardTxnInputInfo><CreditCardNumber>xxxxxxxxxxxx1111</CreditCardNumber><NameOnCard>Ann Lee</NameOnCard></CreditCardTxnInputInfo>
                    <CreditCardTxnResultInfo><ResultCode>0</ResultCode><ResultMessage>APPROVED</ResultMessage></CreditCardTxnResultInfo>
                </CreditCardTxnInfo>
            </ARRefundCreditCardRet>,
            <CheckRet>
                <TxnID>51-1764600000</TxnID>
                <TimeCreated>2026-12-03T10:00:00-05:00</TimeCreated>
                <TimeModified>2026-12-03T10:00:00-05:00</TimeModified>
                <EditSequence>1764774000</EditSequence>
                <AccountRef><ListID>80000001-1760000000</ListID><FullName>Checking</FullName></AccountRef>
                <PayeeEntityRef><ListID>8000000A-1760000000</ListID><FullName>Coastal Fasteners</FullName></PayeeEntityRef>
                <TxnDate>2026-12-03</TxnDate>
                <Amount>60.00</Amount>
                <ItemGroupLineRet>
                    <TxnLineID>52-1764600000</TxnLineID>
                    <ItemGroupRef><FullName>Door kit</FullName></ItemGroupRef>
                    <TotalAmount>60.00</TotalAmount>
                    <ItemLineRet>
                        <TxnLineID>53-1764600000</TxnLineID>
                        <ItemRef><ListID>8000000D-1760000000</ListID><FullName>Hinge</FullName></ItemRef>
                        <Quantity>10</Quantity>
                        <Amount>60.00</Amount>
                    </ItemLineRet>
                </ItemGroupLineRet>
            </CheckRet>,
            <SalesReceiptRet>
                <TxnID>54-1764600000</TxnID>
                <TimeCreated>2026-12-04T10:00:00-05:00</TimeCreated>
                <TimeModified>2026-12-04T10:00:00-05:00</TimeModified>
                <EditSequence>1764860400</EditSequence>
                <CustomerRef><ListID>80000008-1760000000</ListID><FullName>Birch Cafe</FullName></CustomerRef>
                <TxnDate>2026-12-04</TxnDate>
                <Other>Till 2</Other>
                <ExternalGUID>{6B29FC40-CA47-1067-B31D-00DD010662DA}</ExternalGUID>
            </SalesReceiptRet>))
        ' Two contacts are appended to Coastal Fasteners in the order Ann, Bo.
        EditCompany(company, Sub(doc) Record(doc, "Vendor", "8000000A-1760000000").Add(
            <ContactsRet><ListID>60-1764600000</ListID><FirstName>Ann</FirstName></ContactsRet>,
            <ContactsRet><ListID>61-1764600000</ListID><FirstName>Bo</FirstName></ContactsRet>))
        NewRun(db, company, TaskOperation.Populate, 100, "AR Refund Credit Card", "Check", "Sales Receipt", "Vendor").Run()

        ' The input and result sections of CreditCardTxnInfo are flattened into columns with the
        ' prefixes CCTII_ and CCTRI_.
        Assert.Equal({"50-1764600000|xxxxxxxxxxxx1111|Ann Lee|0|APPROVED"},
                     Column(db, "SELECT TxnID, CCTII_CreditCardNumber, CCTII_NameOnCard, CCTRI_ResultCode, CCTRI_ResultMessage FROM arrefundcreditcard"))
        ' The grouped line is keyed to the check through PARENT_IDKEY and to its group line
        ' through GroupPARENT_IDKEY.
        Assert.Equal({"53-1764600000|51-1764600000|52-1764600000|Hinge"},
                     Column(db, "SELECT TxnLineID, PARENT_IDKEY, GroupPARENT_IDKEY, ItemRef_FullName FROM itemlineret"))
        ' A new sales receipt keeps its Other and ExternalGUID.
        Assert.Equal({"54-1764600000|Till 2|{6B29FC40-CA47-1067-B31D-00DD010662DA}"}, Column(db, "SELECT TxnID, Other, ExternalGUID FROM salesreceipt"))
        ' SeqNum follows document order: Ann was appended first and gets 1.
        Assert.Equal({"Ann|1", "Bo|2"}, Column(db, "SELECT FirstName, SeqNum FROM contactsret ORDER BY FirstName"))
    End Sub

    ' Append keeps rows QuickBooks does not hold and updates the rest; otherwise the table is written anew.
    <Fact>
    Public Sub PopulateReplacesTheTableUnlessTheTaskAppends()
        Dim db As String = "t_e2e_pop_append"
        Dim company As String = Populated(db, "Customer")
        ' A row QuickBooks does not hold, which append must keep.
        Exec(db, "INSERT INTO customer (ListID, Name) VALUES (@p0, @p1)", "X-1", "Stray")
        ' A stale value that the appending populate must overwrite with QuickBooks's own.
        Exec(db, "UPDATE customer SET Phone = 'old' WHERE Name = 'Birch Cafe'")
        Dim run = NewRun(db, company, TaskOperation.Populate, 100, "Customer")
        run.Task.AppendData = True
        run.Run()
        ' Stray survives and Birch Cafe's phone returns to the QuickBooks value.
        Assert.Equal({"Abbot Hardware|207-555-0141", "Birch Cafe|207-555-0177", "Shop Refit|", "Stray|"}, Column(db, "SELECT Name, Phone FROM customer ORDER BY Name"))
        ' All three QuickBooks customers already had rows, so the counts are 0 added and 3
        ' updated.
        Assert.Equal({"customer|Populate from QuickBooks|0|3|0"}, run.Raised("TableCompleted"))

        run.Task.AppendData = False
        ' Without append the table is rewritten from QuickBooks: Stray is gone and all 3 customers
        ' count as added.
        run.Run()
        Assert.Equal({"Abbot Hardware", "Birch Cafe", "Shop Refit"}, Column(db, "SELECT Name FROM customer ORDER BY Name"))
        Assert.Equal({"customer|Populate from QuickBooks|3|0|0"}, run.Raised("TableCompleted"))
    End Sub

    ' QuickBooks changes an item's quantity without touching the item: the refresh follows the items of the
    ' changed invoice's lines into ItemInventory.
    <Fact>
    Public Sub RefreshFollowsTheItemsOfChangedInvoicesIntoItemInventory()
        Dim db As String = "t_e2e_pop_inventory"
        Dim company As String = Populated(db, "Invoice", "Item Inventory")
        EditCompany(company, Sub(doc)
                                 ' Only the invoice is stamped. The item's quantity changes while
                                 ' its TimeModified stays the same, so a refresh can see the item
                                 ' only through the invoice's lines.
                                 Record(doc, "Invoice", "1-1763900000").Element("TimeModified").Value = Stamp()
                                 Record(doc, "ItemInventory", "8000000D-1760000000").Element("QuantityOnHand").Value = "10"
                             End Sub)
        Dim run = NewRun(db, company, TaskOperation.Refresh, 100, "Invoice", "Item Inventory").Run()
        ' 10 shows the item was refreshed by way of the invoice.
        Assert.Equal(10D, CDec(Scalar(db, "SELECT QuantityOnHand FROM iteminventory WHERE ListID = @p0", "8000000D-1760000000")))
        ' Only the invoice reports completion. The item update reached through it raises no
        ' TableCompleted of its own.
        Assert.Equal({"invoice|Refresh from QuickBooks|0|1|0"}, run.Raised("TableCompleted"))
    End Sub

    ' A receipt that no longer has an expense line loses the stored one on refresh.
    <Fact>
    Public Sub RefreshClearsTheStoredLinesOfAReceiptThatHasNoneLeft()
        Dim db As String = "t_e2e_pop_receipt"
        FreshDatabase(db)
        Dim company As String = CompanyCopy(db)
        ' A receipt with one expense line and one item line, so clearing one kind of line can be
        ' checked against the other.
        EditCompany(company, Sub(doc) Record(doc, "Deposit", "4-1764600000").AddAfterSelf(
            <ItemReceiptRet>
                <TxnID>60-1764600000</TxnID>
                <TimeCreated>2026-12-04T10:00:00-05:00</TimeCreated>
                <TimeModified>2026-12-04T10:00:00-05:00</TimeModified>
                <EditSequence>1764860400</EditSequence>
                <VendorRef><ListID>8000000A-1760000000</ListID><FullName>Coastal Fasteners</FullName></VendorRef>
                <TxnDate>2026-12-04</TxnDate>
                <TotalAmount>60.00</TotalAmount>
                <ExpenseLineRet><TxnLineID>61-1764600000</TxnLineID><AccountRef><FullName>Sales</FullName></AccountRef><Amount>20.00</Amount></ExpenseLineRet>
                <ItemLineRet><TxnLineID>62-1764600000</TxnLineID><ItemRef><ListID>8000000D-1760000000</ListID><FullName>Hinge</FullName></ItemRef><Quantity>10</Quantity><Amount>40.00</Amount></ItemLineRet>
            </ItemReceiptRet>))
        NewRun(db, company, TaskOperation.Populate, 100, "Item Receipt").Run()
        Assert.Equal({"60-1764600000|61-1764600000"}, Column(db, "SELECT PARENT_IDKEY, TxnLineID FROM expenselineret"))
        EditCompany(company, Sub(doc)
                                 Dim receipt = Record(doc, "ItemReceipt", "60-1764600000")
                                 receipt.Element("ExpenseLineRet").Remove()
                                 ' Stamped so the refresh fetches the receipt without its expense
                                 ' line.
                                 receipt.Element("TimeModified").Value = Stamp()
                             End Sub)

        NewRun(db, company, TaskOperation.Refresh, 100, "Item Receipt").Run()

        ' The receipt's stored expense line is removed although the refreshed record simply has
        ' none left.
        Assert.Empty(Column(db, "SELECT TxnLineID FROM expenselineret"))
        ' The item line is untouched by the clearing of the expense lines.
        Assert.Equal({"60-1764600000|62-1764600000"}, Column(db, "SELECT PARENT_IDKEY, TxnLineID FROM itemlineret"))
    End Sub

    ' Deleted records kept in the tables and listed in listdeleted/txndeleted when the settings say so; a table
    ' never populated is not refreshed.
    <Fact>
    Public Sub RefreshKeepsAndListsDeletedRecordsWhenSetAndSkipsTablesNeverPopulated()
        Dim db As String = "t_e2e_pop_deleted"
        ' Only Customer and Deposit are populated here, so ItemInventory has no rows.
        Dim company As String = Populated(db, "Customer", "Deposit")
        EditCompany(company, Sub(doc)
                                 Delete(doc, "Customer", "80000007-1760000000")
                                 Delete(doc, "Deposit", "4-1764600000")
                                 ' The item is stamped so the refresh would find it changed if it
                                 ' refreshed the table at all.
                                 Record(doc, "ItemInventory", "8000000D-1760000000").Element("TimeModified").Value = Stamp()
                             End Sub)
        Dim run = NewRun(db, company, TaskOperation.Refresh, 100, "Customer", "Deposit", "Item Inventory")
        ' Deleted records stay in their tables and are also written into listdeleted and
        ' txndeleted.
        run.Config.DeleteDeletedRecordsFromDatabase = False
        run.Config.SendDeletedRecordsToDatabase = True
        run.Run()

        ' The deleted customer is still one of the three rows.
        Assert.Equal(3L, CLng(Scalar(db, "SELECT COUNT(*) FROM customer")))
        ' The deleted deposit keeps its two stored lines.
        Assert.Equal(2L, CLng(Scalar(db, "SELECT COUNT(*) FROM depositlineret")))
        Assert.Equal({"Customer|80000007-1760000000|Abbot Hardware:Shop Refit"}, Column(db, "SELECT ListDelType, ListID, FullName FROM listdeleted"))
        Assert.Equal({"Deposit|4-1764600000"}, Column(db, "SELECT TxnDelType, TxnID FROM txndeleted"))
        ' Still empty: the never-populated table was skipped despite the changed item.
        Assert.Equal(0L, CLng(Scalar(db, "SELECT COUNT(*) FROM iteminventory")))
        ' No table raises TableCompleted, yet the task still completes.
        Assert.Empty(run.Raised("TableCompleted"))
        Assert.StartsWith("Completed at: ", run.Raised("TaskCompleted").Single())
    End Sub

End Class
