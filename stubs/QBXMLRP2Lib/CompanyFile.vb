' Stand-in for the QuickBooks company data file and the qbXML engine behind QuickBooks' request processor.
' The file is a qbXML document of ...Ret elements that the user prepares, for example
'   <QBXML><QBXMLMsgsRs><CustomerRet>...</CustomerRet><InvoiceRet>...<InvoiceLineRet>...</InvoiceLineRet></InvoiceRet>
'   <CompanyRet/><HostRet/><PreferencesRet/><DataExtDefRet/><ReportRet reportType="ProfitAndLossStandard">...</ReportRet>
'   </QBXMLMsgsRs></QBXML>
' Every ...Ret element that is not inside another ...Ret is a record; its type is its name without "Ret" (saved
' query responses can be pasted in as they are: records inside <XQueryRs> wrappers count too). Deleted records are
' kept as ListDeletedRet/TxnDeletedRet. A ReportRet names its report type in the attribute reportType (for
' example ProfitAndLossStandard, or CustomDetail) and may name its period in fromReportDate/toReportDate.
' One engine driven by element names answers every request; Add, Mod, Del, DataExtMod, DataExtDefDel and ListMerge
' change the file and save it.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace QBXMLRP2Lib

    ''' <summary>A status QuickBooks reports inside a ...Rs instead of the answer.</summary>
    Friend Class QBStatus
        Inherits Exception
        Public ReadOnly Code As Integer
        Public ReadOnly Ret As XElement
        Public Sub New(code As Integer, message As String, Optional ret As XElement = Nothing)
            MyBase.New(message)
            Me.Code = code
            Me.Ret = ret
        End Sub
    End Class

    Friend Class CompanyFile

        Private Const NoMatch As String = "A query request did not find a matching object in QuickBooks"
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly ItemTypes As String() = {"ItemService", "ItemInventory", "ItemInventoryAssembly", "ItemNonInventory", "ItemOtherCharge", "ItemFixedAsset", "ItemSubtotal", "ItemDiscount", "ItemPayment", "ItemSalesTax", "ItemSalesTaxGroup", "ItemGroup"}
        Private Shared ReadOnly EntityTypes As String() = {"Customer", "Vendor", "Employee", "OtherName"}
        Private Shared ReadOnly TermsTypes As String() = {"StandardTerms", "DateDrivenTerms"}
        Private Shared ReadOnly TxnTypes As String() = {"ARRefundCreditCard", "Bill", "BillPaymentCheck", "BillPaymentCreditCard", "BuildAssembly", "Charge", "Check", "CreditCardCharge", "CreditCardCredit", "CreditMemo", "Deposit", "Estimate", "InventoryAdjustment", "Invoice", "ItemReceipt", "JournalEntry", "PayrollLiabilityCheck", "PurchaseOrder", "ReceivePayment", "SalesOrder", "SalesReceipt", "SalesTaxPaymentCheck", "TimeTracking", "Transfer", "TransferInventory", "VehicleMileage", "VendorCredit"}
        ' List types whose Ret carries FullName (Parent:Name) and Sublevel.
        Private Shared ReadOnly FullNameTypes As String() = {"Customer", "Account", "Class", "ItemService", "ItemInventory", "ItemInventoryAssembly", "ItemNonInventory", "ItemOtherCharge", "ItemFixedAsset", "ItemDiscount"}
        ' Add/Mod aggregates whose Ret element has no "Ret" suffix.
        Private Shared ReadOnly BareAggregates As String() = {"SalesOrPurchase", "SalesAndPurchase", "EmployeePayrollInfo", "CreditCardTxnInfo", "CreditCardTxnInputInfo", "CreditCardTxnResultInfo"}
        ' Boolean fields the engine sends as 1/0; QuickBooks keeps and returns them as true/false.
        Private Shared ReadOnly BoolFields As String() = {"AllowOverride", "AssignEvenIfUsed", "ForceUOMChange", "IsActive", "IsAdjustment", "IsAmountsEnteredInHomeCurrency", "IsAutoApply", "IsBillable", "IsDone", "IsFinanceCharge", "IsHomeCurrencyAdjustment", "IsManuallyClosed", "IsPending", "IsPrintItemsInGroup", "IsSalesTaxAgency", "IsTaxIncluded", "IsTaxOnTax", "IsTaxTrackedOnPurchases", "IsTaxTrackedOnSales", "IsTaxable", "IsToBeEmailed", "IsToBePrinted", "Override", "SameShipAddrOk"}
        ' The header amount QuickBooks computes from the lines of a transaction.
        Private Shared ReadOnly TotalField As New Dictionary(Of String, String) From {
            {"Invoice", "Subtotal"}, {"SalesReceipt", "Subtotal"}, {"CreditMemo", "Subtotal"}, {"Estimate", "Subtotal"}, {"SalesOrder", "Subtotal"},
            {"Deposit", "DepositTotal"}, {"Bill", "AmountDue"}, {"Check", "Amount"}, {"CreditCardCharge", "Amount"}, {"CreditCardCredit", "Amount"},
            {"VendorCredit", "CreditAmount"}, {"ItemReceipt", "TotalAmount"}, {"PurchaseOrder", "TotalAmount"}}
        Private Shared ReadOnly DefaultVersions As String() = {"1.0", "1.1", "2.0", "2.1", "3.0", "4.0", "4.1", "5.0", "6.0", "7.0", "8.0", "9.0", "10.0", "11.0", "12.0", "13.0"}

        Private Class QueryIterator
            Public Items As List(Of XElement)
            Public Position As Integer
        End Class

        Public ReadOnly Path As String
        Private ReadOnly Doc As XDocument
        Private ReadOnly Iterators As New Dictionary(Of String, QueryIterator)
        Private NextListID As Long = &H80000000L
        Private NextTxnID As Long = 0
        Private Dirty As Boolean

        Public Sub New(path As String)
            Me.Path = path
            Try
                Doc = XDocument.Load(path)
            Catch ex As Exception
                Throw New COMException("QuickBooks could not open the company data file " & path & ": " & ex.Message, &H80040408)
            End Try
            For Each e As XElement In Doc.Descendants()
                Dim n As String = e.Name.LocalName
                Dim number As Long
                If (n = "ListID" OrElse n = "TxnID" OrElse n = "TxnLineID") AndAlso Long.TryParse(e.Value.Split("-"c)(0), NumberStyles.HexNumber, Inv, number) Then
                    If n = "ListID" Then NextListID = Math.Max(NextListID, number) Else NextTxnID = Math.Max(NextTxnID, number)
                End If
            Next
        End Sub

#Region "Session facts"
        ''' <summary>
        ''' Without a HostRet holding SupportedQBXMLVersion elements, the fixed DefaultVersions list
        ''' is reported. QuickBooks instead reports the versions of the product that is installed.
        ''' </summary>
        Public ReadOnly Property SupportedVersions As String()
            Get
                Dim host As XElement = Records().FirstOrDefault(Function(r) TypeName(r) = "Host")
                Dim versions As String() = If(host Is Nothing, New String() {}, host.Elements("SupportedQBXMLVersion").Select(Function(v) v.Value.Trim()).ToArray())
                Return If(versions.Length = 0, DefaultVersions, versions)
            End Get
        End Property

        Public ReadOnly Property MajorVersion As Short
            Get
                Dim host As XElement = Records().FirstOrDefault(Function(r) TypeName(r) = "Host")
                Dim major As Short
                If Short.TryParse(V(host, "MajorVersion"), major) Then Return major
                Return CShort(Math.Floor(Double.Parse(SupportedVersions.Last(), Inv)))
            End Get
        End Property
#End Region

#Region "Requests"
        ''' <summary>Answers every ...Rq of a QBXMLMsgsRq with its ...Rs, and saves the file if it changed.</summary>
        Public Function Answer(msgs As XElement) As XElement
            Dim answers As New XElement("QBXMLMsgsRs")
            ' Only stopOnError is acted on. rollbackOnError runs like continueOnError, so the
            ' changes made by requests before a failing one stay in the document and are saved,
            ' where QuickBooks rolls them back.
            Dim stopOnError As Boolean = msgs.Attribute("onError")?.Value = "stopOnError"
            For Each rq As XElement In msgs.Elements().ToList()
                Dim name As String = rq.Name.LocalName
                If Not name.EndsWith("Rq") Then Continue For
                Dim kind As String = name.Substring(0, name.Length - 2)
                Dim rs As New XElement(kind & "Rs")
                If rq.Attribute("requestID") IsNot Nothing Then rs.Add(New XAttribute("requestID", rq.Attribute("requestID").Value))
                Try
                    Handle(rq, rs, kind)
                Catch st As QBStatus
                    rs.RemoveNodes()
                    rs.Attributes().Where(Function(a) a.Name <> "requestID").Remove()
                    SetStatus(rs, st.Code, st.Message)
                    If st.Ret IsNot Nothing Then rs.Add(st.Ret)
                End Try
                answers.Add(rs)
                If stopOnError AndAlso rs.Attribute("statusSeverity").Value = "Error" Then Exit For
            Next
            If Dirty Then Save()
            Dirty = False
            Return answers
        End Function

        Private Sub Handle(rq As XElement, rs As XElement, kind As String)
            Select Case True
                Case kind.EndsWith("ReportQuery") : Report(rq, rs, kind.Substring(0, kind.Length - 5))
                Case kind.EndsWith("Query") : Query(rq, rs, kind.Substring(0, kind.Length - 5))
                Case kind = "ListDel", kind = "TxnDel" : Delete(rq, rs, kind = "ListDel")
                Case kind = "DataExtMod" : DataExtMod(rq.Element("DataExtMod"), rs)
                Case kind = "DataExtDefDel" : DataExtDefDel(rq, rs)
                Case kind = "ListMerge" : ListMerge(rq, rs)
                Case kind.EndsWith("Add") : Add(rq, rs, kind.Substring(0, kind.Length - 3))
                Case kind.EndsWith("Mod") : Modify(rq, rs, kind.Substring(0, kind.Length - 3))
                Case Else : Throw New QBStatus(3250, "This feature is not enabled or not available in this version of QuickBooks.")
            End Select
        End Sub

        Private Sub Query(rq As XElement, rs As XElement, type As String)
            Dim meta As String = rq.Attribute("metaData")?.Value
            Dim iterator As String = rq.Attribute("iterator")?.Value
            Dim max As Integer
            If Not Integer.TryParse(V(rq, "MaxReturned"), max) OrElse max <= 0 Then max = Integer.MaxValue
            Dim list As List(Of XElement)
            Dim start As Integer = 0
            Dim iteratorID As String = Nothing
            Dim missing As String = Nothing
            If iterator = "Continue" Then
                ' A continued iterator pages through the records its Start matched; repeated filters are ignored.
                iteratorID = rq.Attribute("iteratorID")?.Value
                Dim it As QueryIterator = Nothing
                If iteratorID Is Nothing OrElse Not Iterators.TryGetValue(iteratorID, it) Then Throw New QBStatus(3120, "Object """ & iteratorID & """ specified in the request cannot be found.")
                list = it.Items
                start = it.Position
            Else
                list = Select_(rq, type, missing)
                If iterator = "Start" Then
                    iteratorID = "{" & Guid.NewGuid().ToString() & "}"
                    Iterators(iteratorID) = New QueryIterator With {.Items = list}
                End If
            End If
            Dim page As List(Of XElement) = list.Skip(start).Take(max).ToList()
            Dim remaining As Integer = list.Count - start - page.Count
            If iteratorID IsNot Nothing Then
                If remaining > 0 Then Iterators(iteratorID).Position = start + page.Count Else Iterators.Remove(iteratorID)
            End If
            If list.Count = 0 Then
                SetStatus(rs, 1, NoMatch)
            ElseIf missing IsNot Nothing Then
                SetStatus(rs, 500, "The query request has not been fully completed. There was a required element (""" & missing & """) that could not be found in QuickBooks.")
            Else
                SetStatus(rs, 0)
            End If
            If meta = "MetaDataOnly" OrElse meta = "MetaDataAndResponseData" Then rs.Add(New XAttribute("retCount", page.Count))
            If iteratorID IsNot Nothing Then rs.Add(New XAttribute("iteratorRemainingCount", remaining), New XAttribute("iteratorID", iteratorID))
            If meta <> "MetaDataOnly" Then rs.Add(page.Select(Function(r) Shape(r, rq, False)))
        End Sub

        ''' <summary>The records a query asks for: by ID/name lists when given, otherwise by the filters.</summary>
        Private Function Select_(rq As XElement, type As String, ByRef missing As String) As List(Of XElement)
            Dim all As List(Of XElement) = Records()
            Dim pool As List(Of XElement)
            If type = "Transaction" AndAlso Not all.Any(Function(r) TypeName(r) = "Transaction") Then
                pool = all.Where(Function(r) TxnTypes.Contains(TypeName(r))).Select(AddressOf TransactionRet).ToList()
            Else
                Dim family As String() = FamilyOf(type)
                pool = all.Where(Function(r) family.Contains(TypeName(r))).ToList()
            End If
            Dim keys As XElement() = rq.Elements().Where(Function(e) {"ListID", "TxnID", "FullName", "RefNumber"}.Contains(e.Name.LocalName)).ToArray()
            If keys.Length = 0 Then Return pool.Where(Function(r) Matches(r, rq)).ToList()
            Dim found As New List(Of XElement)
            For Each key As XElement In keys
                Dim field As String = key.Name.LocalName
                Dim value As String = key.Value.Trim()
                Dim hits As List(Of XElement) = pool.Where(Function(r) If(field = "FullName", String.Equals(NameOf_(r), value, StringComparison.OrdinalIgnoreCase),
                                                                         If(field = "RefNumber", String.Equals(V(r, field), value, StringComparison.OrdinalIgnoreCase), V(r, field) = value))).ToList()
                If hits.Count = 0 AndAlso missing Is Nothing Then missing = value
                found.AddRange(hits.Where(Function(h) Not found.Contains(h)))
            Next
            Return found
        End Function

        ''' <summary>
        ''' Only ActiveStatus, the modified-date bounds, the ...DateRangeFilter elements,
        ''' ListDelType/TxnDelType and OwnerID are applied. Filters that QuickBooks honours, such as
        ''' NameFilter, EntityFilter, AccountFilter, RefNumberFilter or PaidStatus, leave the result
        ''' unfiltered here.
        ''' </summary>
        Private Function Matches(r As XElement, rq As XElement) As Boolean
            ' ActiveStatus: ActiveOnly when absent (or not a known value); a record without IsActive is active.
            Dim status As String = V(rq, "ActiveStatus")
            Dim active As Boolean = Not {"false", "0"}.Contains(If(V(r, "IsActive"), "").Trim().ToLowerInvariant())
            If status = "InactiveOnly" AndAlso active OrElse status <> "All" AndAlso status <> "InactiveOnly" AndAlso Not active Then Return False
            If Not InRange(V(r, "TimeModified"), V(rq, "FromModifiedDate"), V(rq, "ToModifiedDate"), Nothing) Then Return False
            For Each f As XElement In rq.Elements().Where(Function(e) e.Name.LocalName.EndsWith("DateRangeFilter"))
                Dim n As String = f.Name.LocalName
                Dim field As String = If(n.Contains("Modified"), "TimeModified", If(n.Contains("Deleted"), "TimeDeleted", "TxnDate"))
                Dim from As String = f.Elements().FirstOrDefault(Function(e) e.Name.LocalName.StartsWith("From"))?.Value
                Dim till As String = f.Elements().FirstOrDefault(Function(e) e.Name.LocalName.StartsWith("To"))?.Value
                If Not InRange(V(r, field), from, till, V(f, "DateMacro")) Then Return False
            Next
            For Each delType As String In {"ListDelType", "TxnDelType"}
                Dim types As String() = rq.Elements(delType).SelectMany(Function(e) FamilyOf(e.Value.Trim())).ToArray()
                If types.Length > 0 AndAlso Not types.Contains(V(r, delType)) Then Return False
            Next
            Dim owners As String() = rq.Elements("OwnerID").Select(Function(o) o.Value.Trim()).ToArray()
            If r.Element("OwnerID") IsNot Nothing AndAlso owners.Length > 0 AndAlso Not owners.Contains(V(r, "OwnerID")) Then Return False
            Return True
        End Function

        ''' <summary>A copy of a record as the request asks for it: line items, linked transactions, data extensions of the
        ''' requested owners, only the IncludeRetElement children.</summary>
        Private Function Shape(r As XElement, rq As XElement, full As Boolean) As XElement
            Dim c As New XElement(r)
            c.RemoveAttributes()
            If r.Element("TxnID") IsNot Nothing AndAlso Not full Then
                If Not Flag(rq, "IncludeLineItems") Then c.Elements().Where(Function(e) IsLine(e.Name.LocalName)).Remove()
                If Not Flag(rq, "IncludeLinkedTxns") Then c.Elements("LinkedTxn").Remove()
            End If
            Dim owners As String() = rq.Elements("OwnerID").Select(Function(o) o.Value.Trim()).ToArray()
            c.Descendants("DataExtRet").Where(Function(d) Not owners.Contains(If(V(d, "OwnerID"), "0"))).Remove()
            Dim keep As String() = rq.Elements("IncludeRetElement").Select(Function(e) e.Value.Trim()).ToArray()
            If keep.Length > 0 AndAlso Not full Then c.Elements().Where(Function(e) Not keep.Contains(e.Name.LocalName)).Remove()
            Return c
        End Function

        ''' <summary>The TransactionRet summary QuickBooks gives for a transaction.</summary>
        Private Function TransactionRet(r As XElement) As XElement
            Dim entity As XElement = {"CustomerRef", "VendorRef", "PayeeEntityRef", "EntityRef"}.Select(Function(n) r.Element(n)).FirstOrDefault(Function(e) e IsNot Nothing)
            Dim account As XElement = {"ARAccountRef", "APAccountRef", "AccountRef", "BankAccountRef", "DepositToAccountRef", "CreditCardAccountRef", "FromAccountRef"}.Select(Function(n) r.Element(n)).FirstOrDefault(Function(e) e IsNot Nothing)
            Dim amount As XElement = {"TotalAmount", "Amount", "AmountDue", "DepositTotal", "CreditAmount", "Subtotal", "TotalPayment"}.Select(Function(n) r.Element(n)).FirstOrDefault(Function(e) e IsNot Nothing)
            Return New XElement("TransactionRet", New XElement("TxnType", TypeName(r)), r.Element("TxnID"), r.Element("TimeCreated"), r.Element("TimeModified"),
                                If(entity Is Nothing, Nothing, New XElement("EntityRef", entity.Elements())), If(account Is Nothing, Nothing, New XElement("AccountRef", account.Elements())),
                                r.Element("TxnDate"), r.Element("RefNumber"), If(amount Is Nothing, Nothing, New XElement("Amount", amount.Value)), r.Element("Memo"))
        End Function

        ''' <summary>The report held in the file for the report type (and basis and period) asked for.</summary>
        Private Sub Report(rq As XElement, rs As XElement, root As String)
            ' The stored ReportRet is returned as it stands, picked by type, basis and period.
            ' QuickBooks builds reports from the company's transactions, so records added or
            ' changed through this engine never show up in a report.
            Dim reportType As String = If(V(rq, root & "Type"), root.Replace("Report", ""))
            Dim basis As String = V(rq, "ReportBasis")
            Dim from As String = Nothing, till As String = Nothing
            If rq.Element("ReportPeriod") IsNot Nothing Then
                from = DateText(V(rq.Element("ReportPeriod"), "FromReportDate"))
                till = DateText(V(rq.Element("ReportPeriod"), "ToReportDate"))
            ElseIf rq.Element("ReportDateMacro") IsNot Nothing Then
                Dim lo, hi As Date
                If MacroRange(V(rq, "ReportDateMacro"), lo, hi) Then from = lo.ToString("yyyy-MM-dd", Inv) : till = hi.ToString("yyyy-MM-dd", Inv)
            End If
            Dim report As XElement = Records().Where(Function(r) r.Name = "ReportRet" AndAlso r.Attribute("reportType")?.Value = reportType _
                    AndAlso (basis Is Nothing OrElse V(r, "ReportBasis") Is Nothing OrElse V(r, "ReportBasis") = basis) _
                    AndAlso (r.Attribute("fromReportDate") Is Nothing OrElse DateText(r.Attribute("fromReportDate").Value) = from) _
                    AndAlso (r.Attribute("toReportDate") Is Nothing OrElse DateText(r.Attribute("toReportDate").Value) = till)) _
                .OrderByDescending(Function(r) r.Attributes().Count()).FirstOrDefault()
            If report Is Nothing Then
                SetStatus(rs, 1, NoMatch)
            Else
                SetStatus(rs, 0)
                rs.Add(Shape(report, rq, True))
            End If
        End Sub

        ''' <summary>
        ''' Neither required elements nor field lengths are checked. An InvoiceAdd without
        ''' CustomerRef, or a Name longer than QuickBooks allows, is stored as sent, where
        ''' QuickBooks answers with an error status.
        ''' </summary>
        Private Sub Add(rq As XElement, rs As XElement, type As String)
            Dim src As XElement = If(rq.Element(type & "Add"), rq.Elements().FirstOrDefault())
            ' This COMException escapes Answer before Save is reached. Requests answered earlier
            ' in the same message have already changed the document and left Dirty set, so the
            ' next Answer writes their changes. QuickBooks checks the whole message against the
            ' qbXML schema before running any request.
            If src Is Nothing Then Throw New COMException(RequestProcessor2.ParseError, &H80040400)
            Dim isTxn As Boolean = TxnTypes.Contains(type) OrElse Records().Any(Function(r) TypeName(r) = type AndAlso r.Element("TxnID") IsNot Nothing)
            Dim stamp As String = Now_()
            Dim ret As New XElement(type & "Ret", New XElement(If(isTxn, "TxnID", "ListID"), If(isTxn, NewTxnID(), NewListID())),
                                    New XElement("TimeCreated", stamp), New XElement("TimeModified", stamp), New XElement("EditSequence", NewEditSequence(Nothing)))
            For Each c As XElement In src.Elements()
                ret.Add(Convert(c, type))
            Next
            If isTxn Then
                If ret.Element("TxnDate") Is Nothing Then ret.Add(New XElement("TxnDate", Date.Today.ToString("yyyy-MM-dd", Inv)))
                ' TotalField has no entry for JournalEntry, so a journal entry's debit and credit
                ' lines are stored without any check that they balance, which QuickBooks requires.
                ComputeTotal(ret, type)
            Else
                If ret.Element("IsActive") Is Nothing AndAlso ret.Element("Name") IsNot Nothing Then ret.Add(New XElement("IsActive", "true"))
                SetFullName(ret, type)
                CheckName(ret, type, Nothing)
            End If
            Insert(ret)
            SetStatus(rs, 0)
            rs.Add(Shape(ret, rq, True))
        End Sub

        Private Sub Modify(rq As XElement, rs As XElement, type As String)
            Dim src As XElement = If(rq.Element(type & "Mod"), rq.Elements().FirstOrDefault())
            If src Is Nothing Then Throw New COMException(RequestProcessor2.ParseError, &H80040400)
            Dim idName As String = If(src.Element("TxnID") IsNot Nothing, "TxnID", "ListID")
            Dim rec As XElement = Find(type, idName, V(src, idName))
            If V(src, "EditSequence") <> V(rec, "EditSequence") Then
                Throw New QBStatus(3200, "The provided edit sequence """ & V(src, "EditSequence") & """ is out-of-date. ", Shape(rec, rq, True))
            End If
            Dim work As New XElement(rec)
            ApplyMod(work, src, type)
            If idName = "TxnID" Then
                ComputeTotal(work, type)
            Else
                SetFullName(work, type)
                CheckName(work, type, rec)
            End If
            SetChild(work, New XElement("TimeModified", Now_()))
            SetChild(work, New XElement("EditSequence", NewEditSequence(V(rec, "EditSequence"))))
            rec.ReplaceWith(work)
            If idName = "ListID" Then RenameChildren(work)
            Dirty = True
            SetStatus(rs, 0)
            rs.Add(Shape(work, rq, True))
        End Sub

        ''' <summary>
        ''' The record is removed without any search for references to it, so Ref elements elsewhere
        ''' in the file still name its ListID. QuickBooks refuses to delete a list element that is
        ''' still used in transactions.
        ''' </summary>
        Private Sub Delete(rq As XElement, rs As XElement, isList As Boolean)
            Dim delType As String = If(isList, "ListDelType", "TxnDelType")
            Dim idName As String = If(isList, "ListID", "TxnID")
            Dim rec As XElement = Find(V(rq, delType), idName, V(rq, idName))
            Dim stamp As String = Now_()
            Dim last As XElement = If(isList, New XElement("FullName", NameOf_(rec)), rec.Element("RefNumber"))
            Insert(New XElement(If(isList, "ListDeletedRet", "TxnDeletedRet"), New XElement(delType, TypeName(rec)), rec.Element(idName), rec.Element("TimeCreated"), New XElement("TimeDeleted", stamp), last))
            rec.Remove()
            SetStatus(rs, 0)
            rs.Add(New XElement(delType, TypeName(rec)), rec.Element(idName), New XElement("TimeDeleted", stamp), last)
        End Sub

        Private Sub DataExtMod(m As XElement, rs As XElement)
            If m Is Nothing Then Throw New COMException(RequestProcessor2.ParseError, &H80040400)
            Dim owner As String = V(m, "OwnerID"), name As String = V(m, "DataExtName")
            Dim target As XElement
            If m.Element("ListObjRef") IsNot Nothing Then
                Dim ref As XElement = m.Element("ListObjRef")
                Dim family As String() = FamilyOf(V(m, "ListDataExtType"))
                target = Records().FirstOrDefault(Function(r) family.Contains(TypeName(r)) AndAlso
                    If(V(ref, "ListID") IsNot Nothing, V(r, "ListID") = V(ref, "ListID"), String.Equals(NameOf_(r), V(ref, "FullName"), StringComparison.OrdinalIgnoreCase)))
                If target Is Nothing Then Throw New QBStatus(3120, "Object """ & If(V(ref, "ListID"), V(ref, "FullName")) & """ specified in the request cannot be found.")
            Else
                target = Find(If(V(m, "TxnDataExtType"), "Transaction"), "TxnID", V(m, "TxnID"))
                If V(m, "TxnLineID") IsNot Nothing Then
                    target = target.Descendants().FirstOrDefault(Function(e) IsLine(e.Name.LocalName) AndAlso V(e, "TxnLineID") = V(m, "TxnLineID"))
                    If target Is Nothing Then Throw New QBStatus(3120, "Object """ & V(m, "TxnLineID") & """ specified in the request cannot be found.")
                End If
            End If
            Dim def As XElement = Records().FirstOrDefault(Function(r) TypeName(r) = "DataExtDef" AndAlso V(r, "OwnerID") = owner AndAlso V(r, "DataExtName") = name)
            If def Is Nothing AndAlso owner = "0" Then Throw New QBStatus(3120, "Object """ & name & """ specified in the request cannot be found.")
            Dim ext As XElement = target.Elements("DataExtRet").FirstOrDefault(Function(d) If(V(d, "OwnerID"), "0") = owner AndAlso V(d, "DataExtName") = name)
            If ext Is Nothing Then
                ext = New XElement("DataExtRet", New XElement("OwnerID", owner), New XElement("DataExtName", name), New XElement("DataExtType", If(V(def, "DataExtType"), "STR255TYPE")))
                target.Add(ext)
            End If
            SetChild(ext, New XElement("DataExtValue", If(V(m, "DataExtValue"), "")))
            Dirty = True
            SetStatus(rs, 0)
            rs.Add(New XElement(ext))
        End Sub

        Private Sub DataExtDefDel(rq As XElement, rs As XElement)
            Dim owner As String = V(rq, "OwnerID"), name As String = V(rq, "DataExtName")
            Dim def As XElement = Records().FirstOrDefault(Function(r) TypeName(r) = "DataExtDef" AndAlso V(r, "OwnerID") = owner AndAlso V(r, "DataExtName") = name)
            If def Is Nothing Then Throw New QBStatus(3120, "Object """ & name & """ specified in the request cannot be found.")
            def.Remove()
            Doc.Descendants("DataExtRet").Where(Function(d) If(V(d, "OwnerID"), "0") = owner AndAlso V(d, "DataExtName") = name).Remove()
            Dirty = True
            SetStatus(rs, 0)
            rs.Add(New XElement("OwnerID", owner), New XElement("DataExtName", name), New XElement("TimeDeleted", Now_()))
        End Sub

        Private Sub ListMerge(rq As XElement, rs As XElement)
            Dim type As String = V(rq, "ListMergeType")
            Dim mergeFrom As XElement = Find(type, "ListID", V(rq.Element("MergeFrom"), "ListID"))
            Dim mergeTo As XElement = Find(type, "ListID", V(rq.Element("MergeTo"), "ListID"))
            For Each side As XElement In {mergeFrom, mergeTo}
                Dim sent As String = V(rq.Element(If(side Is mergeFrom, "MergeFrom", "MergeTo")), "EditSequence")
                If sent IsNot Nothing AndAlso sent <> V(side, "EditSequence") Then Throw New QBStatus(3200, "The provided edit sequence """ & sent & """ is out-of-date. ")
            Next
            Dim fromID As String = V(mergeFrom, "ListID")
            For Each ref As XElement In Doc.Descendants().Where(Function(e) e.Name.LocalName.EndsWith("Ref") AndAlso V(e, "ListID") = fromID).ToList()
                ref.ReplaceNodes(New XElement("ListID", V(mergeTo, "ListID")), New XElement("FullName", NameOf_(mergeTo)))
            Next
            Dim stamp As String = Now_()
            Insert(New XElement("ListDeletedRet", New XElement("ListDelType", TypeName(mergeFrom)), mergeFrom.Element("ListID"), mergeFrom.Element("TimeCreated"), New XElement("TimeDeleted", stamp), New XElement("FullName", NameOf_(mergeFrom))))
            mergeFrom.Remove()
            SetChild(mergeTo, New XElement("TimeModified", stamp))
            SetChild(mergeTo, New XElement("EditSequence", NewEditSequence(V(mergeTo, "EditSequence"))))
            SetStatus(rs, 0)
            rs.Add(New XElement("ListMergeType", type),
                   New XElement("MergedFrom", mergeFrom.Element("ListID"), New XElement("TimeDeleted", stamp), New XElement("FullName", NameOf_(mergeFrom))),
                   New XElement("MergedTo", mergeTo.Element("ListID"), mergeTo.Element("TimeCreated"), mergeTo.Element("TimeModified"), mergeTo.Element("EditSequence"), New XElement("FullName", NameOf_(mergeTo))))
        End Sub
#End Region

#Region "Building records"
        ''' <summary>Turns an element of an Add (or a new line of a Mod) into its Ret form: ...Add/...Mod aggregates become
        ''' their ...Ret, references are resolved to ListID and FullName, new lines get a TxnLineID and an Amount.</summary>
        Private Function Convert(c As XElement, owner As String) As XElement
            Dim n As String = c.Name.LocalName
            If n.EndsWith("Ref") AndAlso c.HasElements Then Return ResolveRef(c, owner)
            If Not c.HasElements AndAlso BoolFields.Contains(n) AndAlso (c.Value = "1" OrElse c.Value = "0") Then Return New XElement(c.Name, If(c.Value = "1", "true", "false"))
            If Not c.HasElements Then Return New XElement(c.Name, c.Value)
            Dim name As String = RetName(c, owner)
            Dim e As New XElement(name, c.Elements().Where(Function(k) k.Name <> "TxnLineID").Select(Function(k) Convert(k, owner)))
            If IsLine(name) Then
                e.AddFirst(New XElement("TxnLineID", NewTxnID()))
                ComputeLine(e, False)
            End If
            Return e
        End Function

        Private Sub ApplyMod(target As XElement, src As XElement, owner As String)
            Dim lineSets As New Dictionary(Of String, List(Of XElement))
            For Each c As XElement In src.Elements()
                Dim n As String = c.Name.LocalName
                If n = "ListID" OrElse n = "TxnID" OrElse n = "EditSequence" OrElse n = "TxnLineID" Then Continue For
                If c.Element("TxnLineID") IsNot Nothing Then
                    ' Lines: those named keep their TxnLineID, "-1" adds one, and lines of that kind not named are deleted.
                    Dim name As String = RetName(c, owner)
                    ' A journal entry's debit and credit lines form one set, replaced together.
                    Dim setName As String = If(name.StartsWith("Journal"), "Journal", name)
                    If Not lineSets.ContainsKey(setName) Then lineSets(setName) = New List(Of XElement)
                    Dim old As XElement = target.Elements().FirstOrDefault(Function(e) IsLine(e.Name.LocalName) AndAlso V(e, "TxnLineID") = V(c, "TxnLineID"))
                    Dim line As XElement
                    If old Is Nothing Then
                        line = Convert(c, owner)
                    Else
                        line = New XElement(name, old.Elements())
                        ApplyMod(line, c, owner)
                        ComputeLine(line, c.Element("Amount") Is Nothing AndAlso (c.Element("Quantity") IsNot Nothing OrElse c.Element("Rate") IsNot Nothing))
                    End If
                    lineSets(setName).Add(line)
                ElseIf n.EndsWith("Ref") AndAlso c.HasElements Then
                    SetChild(target, ResolveRef(c, owner))
                ElseIf c.HasElements AndAlso target.Element(RetName(c, owner)) IsNot Nothing Then
                    ApplyMod(target.Element(RetName(c, owner)), c, owner)
                Else
                    SetChild(target, Convert(c, owner))
                End If
            Next
            For Each lines As KeyValuePair(Of String, List(Of XElement)) In lineSets
                Dim names As String() = If(lines.Key.StartsWith("Journal"), {"JournalDebitLine", "JournalCreditLine"}, {lines.Key})
                Dim old As List(Of XElement) = target.Elements().Where(Function(e) names.Contains(e.Name.LocalName)).ToList()
                If old.Count > 0 Then old(0).AddBeforeSelf(lines.Value) Else target.Add(lines.Value)
                old.ForEach(Sub(e) e.Remove())
            Next
        End Sub

        ''' <summary>The Ret name of an Add/Mod aggregate: the name the file's records of that type already use, else
        ''' ...Add/...Mod -> ...Ret.</summary>
        Private Function RetName(c As XElement, owner As String) As String
            Dim n As String = c.Name.LocalName
            If Not (n.EndsWith("Add") OrElse n.EndsWith("Mod")) Then Return n
            Dim b As String = n.Substring(0, n.Length - 3)
            If b = "JournalLine" Then Return If(V(c, "JournalLineType") = "Credit", "JournalCreditLine", "JournalDebitLine")
            If b = "ApplyCheckToTxn" Then b = "AppliedToTxn"
            For Each r As XElement In Records().Where(Function(x) TypeName(x) = owner)
                If r.Descendants(b & "Ret").Any() Then Return b & "Ret"
                If r.Descendants(b).Any() Then Return b
            Next
            Return If(BareAggregates.Contains(b), b, b & "Ret")
        End Function

        ''' <summary>Resolves a reference by ListID, or by FullName within the list its name points to (CustomerRef:
        ''' Customer, ARAccountRef: Account, ItemRef: every item type, PayeeEntityRef: every entity, ParentRef: the
        ''' record's own list). An unknown reference is the error QuickBooks gives.</summary>
        Private Function ResolveRef(c As XElement, owner As String) As XElement
            Dim n As String = c.Name.LocalName
            Dim b As String = n.Substring(0, n.Length - 3)
            Dim id As String = V(c, "ListID"), full As String = V(c, "FullName")
            If id Is Nothing AndAlso full Is Nothing Then Return New XElement(c)
            Dim all As List(Of XElement) = Records()
            Dim found As XElement = Nothing
            If id IsNot Nothing Then
                ' A ListID is looked up among the records of every type. A CustomerRef holding an
                ' item's ListID is therefore accepted and rewritten with the item's FullName,
                ' where QuickBooks gives the invalid-reference error for a ListID outside the
                ' referenced list.
                found = all.FirstOrDefault(Function(r) V(r, "ListID") = id)
            Else
                Dim words As String() = Regex.Split(b, "(?<=[a-z])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])")
                Dim candidates As IEnumerable(Of String) = If(b = "Parent", {If(ItemTypes.Contains(owner), "Item", owner)},
                                                             Enumerable.Range(0, words.Length).Select(Function(i) String.Concat(words.Skip(i))))
                For Each candidate As String In candidates
                    Dim family As String() = FamilyOf(candidate)
                    Dim pool As List(Of XElement) = all.Where(Function(r) family.Contains(TypeName(r))).ToList()
                    If pool.Count = 0 Then Continue For
                    found = pool.FirstOrDefault(Function(r) String.Equals(NameOf_(r), full.Trim(), StringComparison.OrdinalIgnoreCase))
                    Exit For
                Next
            End If
            If found Is Nothing Then Throw New QBStatus(3140, "There is an invalid reference to QuickBooks " & b & " """ & If(id, full) & """ in the " & owner & ". QuickBooks error message: Invalid argument. The specified record does not exist in the list.")
            Return New XElement(n, New XElement("ListID", V(found, "ListID")), New XElement("FullName", NameOf_(found)))
        End Function

        Private Sub SetFullName(ret As XElement, type As String)
            Dim name As String = V(ret, "Name")
            If name Is Nothing OrElse Not (FullNameTypes.Contains(type) OrElse ret.Element("ParentRef") IsNot Nothing) Then Return
            Dim full As String = name, level As Integer = 0
            Dim parent As XElement = If(ret.Element("ParentRef") Is Nothing, Nothing, Records().FirstOrDefault(Function(r) V(r, "ListID") = V(ret.Element("ParentRef"), "ListID")))
            If parent IsNot Nothing Then
                full = NameOf_(parent) & ":" & name
                level = CInt(Val(V(parent, "Sublevel"))) + 1
                ret.Element("ParentRef").SetElementValue("FullName", NameOf_(parent))
            End If
            If ret.Element("FullName") Is Nothing Then ret.Element("Name").AddAfterSelf(New XElement("FullName", full)) Else ret.Element("FullName").Value = full
            SetChild(ret, New XElement("Sublevel", level))
        End Sub

        ''' <summary>After a rename, the sub-list elements get their new FullName, as in QuickBooks.</summary>
        Private Sub RenameChildren(parent As XElement)
            For Each child As XElement In Records().Where(Function(r) V(r.Element("ParentRef"), "ListID") = V(parent, "ListID") AndAlso r IsNot parent)
                If V(child, "FullName") = NameOf_(parent) & ":" & V(child, "Name") Then Continue For
                SetFullName(child, TypeName(child))
                RenameChildren(child)
            Next
        End Sub

        Private Sub CheckName(ret As XElement, type As String, replaced As XElement)
            Dim name As String = NameOf_(ret)
            If name Is Nothing Then Return
            Dim space As String() = If(EntityTypes.Contains(type), EntityTypes, If(ItemTypes.Contains(type), ItemTypes, If(TermsTypes.Contains(type), TermsTypes, {type})))
            If Records().Any(Function(r) r IsNot replaced AndAlso space.Contains(TypeName(r)) AndAlso String.Equals(NameOf_(r), name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New QBStatus(3100, "The name """ & name & """ of the list element is already in use.")
            End If
        End Sub

        ''' <summary>
        ''' Amount is derived only from Quantity times Rate, e.g. 3 at 12.50 gives 37.50. A line
        ''' with an ItemRef and Quantity but no Rate gets no Amount here, where QuickBooks takes the
        ''' item's own price.
        ''' </summary>
        Private Shared Sub ComputeLine(line As XElement, force As Boolean)
            Dim quantity, rate As Decimal
            If (force OrElse line.Element("Amount") Is Nothing) AndAlso Decimal.TryParse(V(line, "Quantity"), NumberStyles.Number, Inv, quantity) AndAlso Decimal.TryParse(V(line, "Rate"), NumberStyles.Number, Inv, rate) Then
                SetChild(line, New XElement("Amount", Math.Round(quantity * rate, 2).ToString("0.00", Inv)))
            End If
        End Sub

        Private Shared Sub ComputeTotal(ret As XElement, type As String)
            Dim field As String = Nothing
            If Not TotalField.TryGetValue(type, field) Then Return
            Dim sum As Decimal = 0
            For Each line As XElement In ret.Elements().Where(Function(e) IsLine(e.Name.LocalName))
                If line.Name.LocalName.EndsWith("GroupRet") Then
                    Dim group As Decimal = line.Elements().Where(Function(e) IsLine(e.Name.LocalName)).Sum(Function(e) Amount(e))
                    SetChild(line, New XElement("TotalAmount", group.ToString("0.00", Inv)))
                    sum += group
                Else
                    sum += Amount(line)
                End If
            Next
            SetChild(ret, New XElement(field, sum.ToString("0.00", Inv)))
            ' SalesTaxTotal is read from the record as sent and never computed from the taxable
            ' lines as QuickBooks computes it. A sales form sent without one therefore adds
            ' nothing for tax to its total.
            If field = "Subtotal" Then
                ' Sales forms also carry the total with tax; an invoice carries what is left to pay.
                Dim total As Decimal = sum + Amount(ret, "SalesTaxTotal") + If(type = "Invoice", Amount(ret, "AppliedAmount"), 0D)
                SetChild(ret, New XElement(If(type = "Invoice", "BalanceRemaining", "TotalAmount"), total.ToString("0.00", Inv)))
            End If
        End Sub

        Private Shared Function Amount(e As XElement, Optional name As String = "Amount") As Decimal
            Dim value As Decimal
            Decimal.TryParse(V(e, name), NumberStyles.Number, Inv, value)
            Return value
        End Function
#End Region

#Region "The file"
        Private Function Records() As List(Of XElement)
            Return Doc.Root.Descendants().Where(Function(e) IsRet(e) AndAlso Not e.Ancestors().Any(AddressOf IsRet)).ToList()
        End Function

        Private Function Find(type As String, idName As String, id As String) As XElement
            Dim family As String() = FamilyOf(type)
            Dim rec As XElement = Records().FirstOrDefault(Function(r) family.Contains(TypeName(r)) AndAlso V(r, idName) = id)
            If rec Is Nothing Then Throw New QBStatus(3120, "Object """ & id & """ specified in the request cannot be found.")
            Return rec
        End Function

        ''' <summary>A new record goes after the last one of its kind, else at the end of the records' container.</summary>
        Private Sub Insert(ret As XElement)
            Dim last As XElement = Records().LastOrDefault(Function(r) r.Name = ret.Name)
            If last IsNot Nothing Then
                last.AddAfterSelf(ret)
            Else
                Dim container As XElement = If(Doc.Root.Element("QBXMLMsgsRs"), Doc.Root)
                container.Add(ret)
            End If
            Dirty = True
        End Sub

        Private Sub Save()
            Using w As XmlWriter = XmlWriter.Create(Path, New XmlWriterSettings With {.Indent = True})
                Doc.Save(w)
            End Using
        End Sub

        Private Function NewListID() As String
            NextListID += 1
            Return NextListID.ToString("X8", Inv) & "-" & DateTimeOffset.UtcNow.ToUnixTimeSeconds().ToString(Inv)
        End Function

        Private Function NewTxnID() As String
            NextTxnID += 1
            Return NextTxnID.ToString("X", Inv) & "-" & DateTimeOffset.UtcNow.ToUnixTimeSeconds().ToString(Inv)
        End Function

        Private Shared Function NewEditSequence(old As String) As String
            Dim previous As Long
            Long.TryParse(old, previous)
            Return Math.Max(DateTimeOffset.UtcNow.ToUnixTimeSeconds(), previous + 1).ToString(Inv)
        End Function
#End Region

#Region "Helpers"
        Private Shared Function V(e As XElement, name As String) As String
            Return e?.Element(name)?.Value
        End Function

        Private Shared Function Flag(rq As XElement, name As String) As Boolean
            Dim value As String = If(V(rq, name), "").Trim().ToLowerInvariant()
            Return value = "1" OrElse value = "true"
        End Function

        Private Shared Function IsRet(e As XElement) As Boolean
            Return e.Name.LocalName.EndsWith("Ret")
        End Function

        Private Shared Function TypeName(r As XElement) As String
            Return r.Name.LocalName.Substring(0, r.Name.LocalName.Length - 3)
        End Function

        Private Shared Function NameOf_(r As XElement) As String
            Return If(V(r, "FullName"), V(r, "Name"))
        End Function

        Private Shared Function IsLine(name As String) As Boolean
            ' Transaction lines (InvoiceLineRet, ItemLineGroupRet, JournalDebitLine...), not the ItemGroupLine or
            ' ItemInventoryAssemblyLine of an item list.
            Return name.EndsWith("LineRet") OrElse name.EndsWith("LineGroupRet") OrElse name.EndsWith("Line") AndAlso Not name.StartsWith("Item")
        End Function

        ''' <summary>The record types a request type covers: Item, Entity, Terms and Transaction stand for several.</summary>
        Private Shared Function FamilyOf(type As String) As String()
            Select Case type
                Case "Item", "Items" : Return ItemTypes
                Case "Entity" : Return EntityTypes
                Case "Terms" : Return TermsTypes
                Case "Transaction" : Return TxnTypes
                Case Else : Return {type}
            End Select
        End Function

        Private Shared Sub SetChild(target As XElement, child As XElement)
            Dim old As XElement = target.Element(child.Name)
            If old Is Nothing Then target.Add(child) Else old.ReplaceWith(child)
        End Sub

        Private Shared Sub SetStatus(rs As XElement, code As Integer, Optional message As String = Nothing)
            rs.Add(New XAttribute("statusCode", code), New XAttribute("statusSeverity", If(code <= 1, "Info", If(code < 1000, "Warn", "Error"))),
                   New XAttribute("statusMessage", If(message, "Status OK")))
        End Sub

        Private Shared Function Now_() As String
            Return DateTimeOffset.Now.ToString("yyyy-MM-dd'T'HH:mm:sszzz", Inv)
        End Function

        ''' <summary>qbXML dates and date-times (yyyy-MM-dd, yyyy-MM-ddTHH:mm:ss[zone]) as the clock time they name.</summary>
        Private Shared Function TryDate(text As String, ByRef value As Date, ByRef dateOnly As Boolean) As Boolean
            Dim m As Match = Regex.Match(If(text, "").Trim(), "^(\d{4}-\d{2}-\d{2})(T\d{2}:\d{2}:\d{2})?")
            If Not m.Success Then Return False
            dateOnly = Not m.Groups(2).Success
            Return Date.TryParseExact(m.Value, If(dateOnly, "yyyy-MM-dd", "yyyy-MM-dd'T'HH:mm:ss"), Inv, DateTimeStyles.None, value)
        End Function

        Private Shared Function DateText(text As String) As String
            Dim d As Date, dateOnly As Boolean
            Return If(TryDate(text, d, dateOnly), d.ToString("yyyy-MM-dd", Inv), Nothing)
        End Function

        ''' <summary>Whether a record's date lies in a From/To range or a DateMacro period. Bounds QuickBooks would
        ''' reject are left out; a date-only upper bound takes in its whole day.</summary>
        Private Function InRange(value As String, from As String, till As String, macro As String) As Boolean
            Dim d, lo, hi As Date, dateOnly As Boolean
            If Not TryDate(value, d, dateOnly) Then Return True
            If macro IsNot Nothing Then
                If MacroRange(macro.Trim(), lo, hi) Then Return d >= lo AndAlso d < hi.AddDays(1)
                Return True
            End If
            If TryDate(from, lo, dateOnly) AndAlso d < lo Then Return False
            If TryDate(till, hi, dateOnly) AndAlso (If(dateOnly, d >= hi.AddDays(1), d > hi)) Then Return False
            Return True
        End Function

        ''' <summary>The first and last day of a qbXML date macro (Today, Yesterday, This/Last/Next [Fiscal|Calendar]
        ''' Week/Month/Quarter/Year [ToDate], NextFourWeeks). Fiscal periods start at the preferences'
        ''' FirstMonthFiscalYear.</summary>
        Private Function MacroRange(macro As String, ByRef lo As Date, ByRef hi As Date) As Boolean
            Dim today As Date = Date.Today
            Select Case macro
                Case "Today" : lo = today : hi = today : Return True
                Case "Yesterday" : lo = today.AddDays(-1) : hi = lo : Return True
                Case "NextFourWeeks" : lo = today.AddDays(7 - today.DayOfWeek) : hi = lo.AddDays(27) : Return True
            End Select
            Dim m As Match = Regex.Match(macro, "^(This|Last|Next)(Fiscal|Calendar)?(Week|Month|Quarter|Year)(ToDate)?$")
            If Not m.Success Then Return False
            Dim firstMonth As Integer = 1
            If m.Groups(2).Value = "Fiscal" Then
                Dim pref As String = Records().Where(Function(r) TypeName(r) = "Preferences").Descendants("FirstMonthFiscalYear").FirstOrDefault()?.Value
                If pref IsNot Nothing Then firstMonth = Array.FindIndex(DateTimeFormatInfo.InvariantInfo.MonthNames, Function(x) x = pref.Trim()) + 1
                If firstMonth < 1 Then firstMonth = 1
            End If
            Dim unit As String = m.Groups(3).Value
            Dim months As Integer = If(unit = "Month", 1, If(unit = "Quarter", 3, 12))
            Dim start As Date
            If unit = "Week" Then
                start = today.AddDays(-today.DayOfWeek)
            Else
                Dim monthStart As New Date(today.Year, today.Month, 1)
                start = monthStart.AddMonths(-(((today.Month - firstMonth) Mod 12 + 12) Mod 12 Mod months))
            End If
            Dim shift As Integer = If(m.Groups(1).Value = "Last", -1, If(m.Groups(1).Value = "Next", 1, 0))
            lo = If(unit = "Week", start.AddDays(7 * shift), start.AddMonths(months * shift))
            hi = If(unit = "Week", lo.AddDays(6), lo.AddMonths(months).AddDays(-1))
            If m.Groups(4).Success Then hi = lo.Add(today - start)
            Return True
        End Function
#End Region

    End Class

End Namespace
