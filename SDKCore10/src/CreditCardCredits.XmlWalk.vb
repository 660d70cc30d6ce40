' Turns credit card credit XML responses into CreditCardCredit objects, each holding its expense
' lines, item lines and item group lines. WalkCreditCardCreditQueryRs loads the response text,
' chooses the query, add or modify response element, stores the first match in the shared
' gResponseNode, and passes each CreditCardCreditRet node to WalkCreditCardCreditRet. That method
' builds one object per node and appends it to the list the caller supplied. The shared gCancel
' flag is checked before each record, so a cancel stops work between records and keeps the records
' already parsed. Each line gets the transaction's TxnID as its parent key and a 1-based sequence
' number, and lines inside a group also get the group's TxnLineID. Exceptions in either method are
' logged through glog and NewError and are not rethrown, so a caller sees only a shorter list.
Imports System.Xml
Imports System.Data.OleDb

Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient

Partial Public Class CreditCardCredits

#Region "Call Backs"
    ''' <summary>
    ''' Callback signature that takes a count sent so far and a total count. RecordEventEventHandler
    ''' on the next line has the same two-integer shape. Nothing in this file invokes any of these
    ''' delegates.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' The status and child-table callbacks each take one string, and the cancel callback below
    ''' takes no arguments.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    Public Delegate Sub CancelEventEventHandler()

#End Region

    ''' <summary>
    ''' Parses one response and appends a CreditCardCredit to _creditCardCreditList for every
    ''' CreditCardCreditRet found. The list is never cleared here, so repeated calls with the same
    ''' list add to what is already there. _AddRs is tested before _ModRs, so passing True for both
    ''' reads add responses only. With both False it reads query responses.
    ''' </summary>
    Private Sub WalkCreditCardCreditQueryRs(_creditCardCreditList As List(Of CreditCardCredit),
                                Optional _Response As String = "",
                               Optional _AddRs As Boolean = False,
                               Optional _ModRs As Boolean = False)
        ' Every step of the parse runs inside this Try, including LoadXml and the status
        ' conversion. Any exception is logged and swallowed, so the caller never sees it.
        Try

            ' A cancel requested before parsing starts leaves the list and gResponseNode exactly
            ' as they were.
            If gCancel Then Exit Sub
            Dim gResponseDoc As New XmlDocument

            ' An explicit _Response takes priority. For example, a call with the add-response text
            ' parses that string, while a call that leaves the default "" falls back to the shared
            ' gResponse. If the chosen text is empty or not well-formed XML, LoadXml throws and
            ' control goes to the Catch block.
            If _Response <> "" Then
                gResponseDoc.LoadXml(_Response)
            Else
                gResponseDoc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            ' Example: _AddRs=True with _ModRs=True searches for CreditCardCreditAddRs, and
            ' _AddRs=False with _ModRs=True searches for CreditCardCreditModRs.
            If _AddRs Then
                nodelist = gResponseDoc.GetElementsByTagName("CreditCardCreditAddRs")
            ElseIf _ModRs Then
                nodelist = gResponseDoc.GetElementsByTagName("CreditCardCreditModRs")
            Else
                nodelist = gResponseDoc.GetElementsByTagName("CreditCardCreditQueryRs")
            End If
            ' When no matching response element exists, nothing is added and no error is logged.
            ' gResponseNode also keeps whatever value it held before.
            If nodelist.Count > 0 Then
                ' Only the first matching response element is used. It is stored in shared state
                ' before the status check, so it is set even when that check ends the method.
                gResponseNode = nodelist.Item(0)
                ' gStatusCode is read here but never set, so it must already hold the status of
                ' this response when the method is called. A negative value stops the method
                ' before any record is read. A value that Convert.ToInt32 cannot convert throws
                ' and ends up in the Catch block.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' Because the XPath starts with //, the search runs from the document root and not
                ' from gResponseNode. CreditCardCreditRet elements anywhere in the loaded document
                ' are therefore collected.
                Dim CreditCardCreditRetList As XmlNodeList = gResponseNode.SelectNodes("//CreditCardCreditRet")
                For n = 0 To CreditCardCreditRetList.Count - 1
                    ' Cancel is checked between records, so records walked before the cancel stay
                    ' in the list.
                    If gCancel Then Exit Sub 'check for Cancel pressed
                    Dim CreditCardCreditRet As XmlNode = CreditCardCreditRetList.Item(n)
                    ' WalkCreditCardCreditRet catches its own exceptions. A failure in one record
                    ' drops only that record, and this loop moves on to the next one.
                    WalkCreditCardCreditRet(CreditCardCreditRet, _creditCardCreditList)
                Next n

            End If
        Catch ex As Exception

            ' The log entry and the NewError call both carry the exception message, and NewError
            ' also records the method name.
            glog.LogEntry(gError, "Error Parsing CreditCardCredit Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditCardCreditQueryRs", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds one CreditCardCredit from a CreditCardCreditRet node, including all of its line
    ''' collections. It adds the object to _creditCardCreditList only after every part has been read
    ''' without an exception.
    ''' </summary>
    Private Sub WalkCreditCardCreditRet(CreditCardCreditRet As XmlNode, _creditCardCreditList As List(Of CreditCardCredit))
        Try
            If gCancel Then Exit Sub 'check for Cancel pressed
            ' A missing node returns quietly and adds nothing to the list.
            If CreditCardCreditRet Is Nothing Then Exit Sub
            ' A new object is created for every call, so each list entry is independent of the
            ' others.
            Dim _creditCardCredit As New CreditCardCredit

            With _creditCardCredit
                ' Each optional element is copied only when it exists, and an absent element
                ' leaves the property at its default value. TxnID is read first because the line
                ' loops further down copy it into each line's PARENT_IDKEY.
                If CreditCardCreditRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = CreditCardCreditRet.SelectSingleNode("./TxnID").InnerText
                ' Date and time text goes through DateTimeFromQBToDB rather than being stored as received.
                ' TimeModified and TxnDate below are handled the same way.
                If CreditCardCreditRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(CreditCardCreditRet.SelectSingleNode("./TimeCreated").InnerText)


                If CreditCardCreditRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(CreditCardCreditRet.SelectSingleNode("./TimeModified").InnerText)
                If CreditCardCreditRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CreditCardCreditRet.SelectSingleNode("./EditSequence").InnerText
                ' InnerText is assigned directly. If a target property is not a String, Visual
                ' Basic converts the text on assignment. Text that cannot be converted throws, and
                ' the Catch block then discards the whole record.
                If CreditCardCreditRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = CreditCardCreditRet.SelectSingleNode("./TxnNumber").InnerText


                ' A reference element is checked as a whole before its children. ListID and
                ' FullName are each copied only when present, so a reference carrying only
                ' FullName sets FullName and leaves ListID at its default.
                If CreditCardCreditRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                    If CreditCardCreditRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = CreditCardCreditRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    If CreditCardCreditRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = CreditCardCreditRet.SelectSingleNode("./AccountRef/FullName").InnerText
                End If

                If CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then .PayeeEntityRef_ListID = CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then .PayeeEntityRef_FullName = CreditCardCreditRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If CreditCardCreditRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(CreditCardCreditRet.SelectSingleNode("./TxnDate").InnerText)

                ' Amount, ExchangeRate and AmountInHomeCurrency are copied from the text
                ' separately. Nothing here computes one value from another or checks that they
                ' agree.
                If CreditCardCreditRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = CreditCardCreditRet.SelectSingleNode("./Amount").InnerText
                If CreditCardCreditRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If CreditCardCreditRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = CreditCardCreditRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If CreditCardCreditRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = CreditCardCreditRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If CreditCardCreditRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = CreditCardCreditRet.SelectSingleNode("./ExchangeRate").InnerText

                If CreditCardCreditRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then .AmountInHomeCurrency = CreditCardCreditRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If CreditCardCreditRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = CreditCardCreditRet.SelectSingleNode("./RefNumber").InnerText

                If CreditCardCreditRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = CreditCardCreditRet.SelectSingleNode("./Memo").InnerText
                If CreditCardCreditRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = CreditCardCreditRet.SelectSingleNode("./IsTaxIncluded").InnerText


                If CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = CreditCardCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If CreditCardCreditRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = CreditCardCreditRet.SelectSingleNode("./ExternalGUID").InnerText


                ' The ./ path matches only direct children, in document order. When the
                ' transaction has no expense lines, the list is empty and the loop below runs zero
                ' times.
                Dim ExpenseLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ExpenseLineRet")

                If ExpenseLineRetList IsNot Nothing Then
                    Dim j As Integer = 0
                    ' This first instance is replaced at the start of every pass. Each pass needs
                    ' a fresh object because the collection stores references, and reusing one
                    ' object would make every entry point to the last line read.
                    Dim ExpenseLineRet As ExpenseLineRet = New ExpenseLineRet
                    For j = 0 To ExpenseLineRetList.Count - 1
                        ExpenseLineRet = New ExpenseLineRet
                        Dim ExpenseLineRetNode As XmlNode = ExpenseLineRetList.Item(j)

                        With ExpenseLineRet
                            If ExpenseLineRetNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ExpenseLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            If ExpenseLineRetNode.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If ExpenseLineRetNode.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = ExpenseLineRetNode.SelectSingleNode("./AccountRef/ListID").InnerText
                                If ExpenseLineRetNode.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = ExpenseLineRetNode.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If

                            If ExpenseLineRetNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ExpenseLineRetNode.SelectSingleNode("./Amount").InnerText
                            If ExpenseLineRetNode.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ExpenseLineRetNode.SelectSingleNode("./Memo").InnerText
                            If ExpenseLineRetNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If ExpenseLineRetNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ExpenseLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If ExpenseLineRetNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ExpenseLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If ExpenseLineRetNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If ExpenseLineRetNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ExpenseLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If ExpenseLineRetNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ExpenseLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If ExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If ExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If ExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If ExpenseLineRetNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ExpenseLineRetNode.SelectSingleNode("./BillableStatus").InnerText
                            If ExpenseLineRetNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If ExpenseLineRetNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ExpenseLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If ExpenseLineRetNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ExpenseLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If

                            Dim DataExtRetList As XmlNodeList = ExpenseLineRetNode.SelectNodes("./DataExtRet")

                            ' The DataExtRet nodes and the fifteen CustomField properties are
                            ' passed to SetCustomFieldByTableNameQB with the table name "Item".
                            ' The same name is used for expense, item and group lines alike.
                            If DataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item",
                                                                                             DataExtRetList,
                                                                                             .CustomField1,
                                                                                             .CustomField2,
                                                                                             .CustomField3,
                                                                                             .CustomField4,
                                                                                             .CustomField5,
                                                                                             .CustomField6,
                                                                                             .CustomField7,
                                                                                             .CustomField8,
                                                                                             .CustomField9,
                                                                                             .CustomField10,
                                                                                             .CustomField11,
                                                                                             .CustomField12,
                                                                                             .CustomField13,
                                                                                             .CustomField14,
                                                                                             .CustomField15)

                        End With
                        ' The inner With has ended, so .TxnID here means the transaction's TxnID.
                        ' If the transaction had no TxnID element, every line receives the default
                        ' value of that property.
                        ExpenseLineRet.PARENT_IDKEY = .TxnID
                        ' Sequence numbers count from 1 in document order. Example: three
                        ' ExpenseLineRet children get SeqNum 1, 2 and 3.
                        ExpenseLineRet.SeqNum = j + 1
                        .expenseLineRetList.Add(ExpenseLineRet)
                    Next
                End If

                ' Only direct children are matched, so an ItemLineRet nested inside an
                ' ItemGroupLineRet is not collected here. Those nested lines are read only by the
                ' group loop below, so no line is stored twice.
                Dim ItemLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ItemLineRet")

                If ItemLineRetList IsNot Nothing Then
                    ' This counter is separate from the expense loop's counter, so item line
                    ' numbering starts again at 1.
                    Dim j As Integer = 0
                    Dim ItemLineRet As ItemLineRet = New ItemLineRet
                    For j = 0 To ItemLineRetList.Count - 1
                        ItemLineRet = New ItemLineRet
                        Dim ItemLineRetNode As XmlNode = ItemLineRetList.Item(j)

                        With ItemLineRet
                            If ItemLineRetNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            If ItemLineRetNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = ItemLineRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = ItemLineRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If

                            If ItemLineRetNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If

                            If ItemLineRetNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                ' The XML InventorySiteRef values are stored in the InvSiteRef
                                ' properties, and InventorySiteLocationRef values in the
                                ' InvSiteLocRef properties.
                                If ItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = ItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = ItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = ItemLineRetNode.SelectSingleNode("./SerialNumber").InnerText
                            If ItemLineRetNode.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = ItemLineRetNode.SelectSingleNode("./LotNumber").InnerText
                            If ItemLineRetNode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemLineRetNode.SelectSingleNode("./Desc").InnerText
                            If ItemLineRetNode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemLineRetNode.SelectSingleNode("./Quantity").InnerText
                            If ItemLineRetNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = ItemLineRetNode.SelectSingleNode("./Cost").InnerText
                            If ItemLineRetNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ItemLineRetNode.SelectSingleNode("./Amount").InnerText
                            If ItemLineRetNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ItemLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ItemLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If ItemLineRetNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ItemLineRetNode.SelectSingleNode("./BillableStatus").InnerText

                            ' LinkToTxnTxnID and LinkToTxnTxnLineID are read as direct children of
                            ' the line. They are stored in LinkedTxnID and LinkedTxnLineID.
                            If ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                            Dim DataExtRetList As XmlNodeList = ItemLineRetNode.SelectNodes("./DataExtRet")

                            If DataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item",
                                                                                             DataExtRetList,
                                                                                             .CustomField1,
                                                                                             .CustomField2,
                                                                                             .CustomField3,
                                                                                             .CustomField4,
                                                                                             .CustomField5,
                                                                                             .CustomField6,
                                                                                             .CustomField7,
                                                                                             .CustomField8,
                                                                                             .CustomField9,
                                                                                             .CustomField10,
                                                                                             .CustomField11,
                                                                                             .CustomField12,
                                                                                             .CustomField13,
                                                                                             .CustomField14,
                                                                                             .CustomField15)

                        End With
                        ItemLineRet.PARENT_IDKEY = .TxnID
                        ' Example: a credit with two expense lines and three item lines ends up
                        ' with expense SeqNum values 1 and 2 and item SeqNum values 1, 2 and 3.
                        ItemLineRet.SeqNum = j + 1
                        .itemLineRetList.Add(ItemLineRet)
                    Next
                End If
                ' Each group becomes one ItemGroupLineRet. The group holds its own item lines in
                ' its own list rather than in the transaction's item line list.
                Dim ItemGroupLineRetList As XmlNodeList = CreditCardCreditRet.SelectNodes("./ItemGroupLineRet")

                If ItemGroupLineRetList IsNot Nothing Then
                    Dim j As Integer = 0
                    Dim ItemGroupLineRet As ItemGroupLineRet = New ItemGroupLineRet
                    For j = 0 To ItemGroupLineRetList.Count - 1
                        ItemGroupLineRet = New ItemGroupLineRet
                        Dim ItemGroupLineRetNode As XmlNode = ItemGroupLineRetList.Item(j)

                        With ItemGroupLineRet
                            ' The group's TxnLineID is read before its child lines are walked
                            ' because each child copies it into GroupPARENT_IDKEY.
                            If ItemGroupLineRetNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemGroupLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            If ItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If ItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = ItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If ItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = ItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If ItemGroupLineRetNode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemGroupLineRetNode.SelectSingleNode("./Desc").InnerText
                            If ItemGroupLineRetNode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemGroupLineRetNode.SelectSingleNode("./Quantity").InnerText
                            If ItemGroupLineRetNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemGroupLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If ItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If ItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If ItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' TotalAmount is copied as given and is not checked against the
                            ' amounts of the group's child lines.
                            If ItemGroupLineRetNode.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ItemGroupLineRetNode.SelectSingleNode("./TotalAmount").InnerText


                            Dim DataExtRetList As XmlNodeList = ItemGroupLineRetNode.SelectNodes("./DataExtRet")

                            If DataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item",
                                                                                             DataExtRetList,
                                                                                             .CustomField1,
                                                                                             .CustomField2,
                                                                                             .CustomField3,
                                                                                             .CustomField4,
                                                                                             .CustomField5,
                                                                                             .CustomField6,
                                                                                             .CustomField7,
                                                                                             .CustomField8,
                                                                                             .CustomField9,
                                                                                             .CustomField10,
                                                                                             .CustomField11,
                                                                                             .CustomField12,
                                                                                             .CustomField13,
                                                                                             .CustomField14,
                                                                                             .CustomField15)

                        End With
                        ' A group carries the transaction's TxnID and its own 1-based position
                        ' among the transaction's groups.
                        ItemGroupLineRet.PARENT_IDKEY = .TxnID
                        ItemGroupLineRet.SeqNum = j + 1

                        ' This query is relative to the group node, so it returns only the item
                        ' lines belonging to this group.
                        Dim GroupItemLineRetList As XmlNodeList = ItemGroupLineRetNode.SelectNodes("./ItemLineRet")

                        If GroupItemLineRetList IsNot Nothing Then
                            Dim ItemLineRet As New ItemLineRet
                            Dim k As Integer = 0
                            ' k starts at 0 again for every group, so each group numbers its own
                            ' lines from 1.
                            For k = 0 To GroupItemLineRetList.Count - 1
                                Dim ItemLineRetNode As XmlNode = GroupItemLineRetList.Item(k)
                                ItemLineRet = New ItemLineRet

                                With ItemLineRet
                                    If ItemLineRetNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = ItemLineRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = ItemLineRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = ItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = ItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = ItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = ItemLineRetNode.SelectSingleNode("./SerialNumber").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = ItemLineRetNode.SelectSingleNode("./LotNumber").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemLineRetNode.SelectSingleNode("./Desc").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemLineRetNode.SelectSingleNode("./Quantity").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = ItemLineRetNode.SelectSingleNode("./Cost").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ItemLineRetNode.SelectSingleNode("./Amount").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ItemLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ItemLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                        If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        If ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    If ItemLineRetNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ItemLineRetNode.SelectSingleNode("./BillableStatus").InnerText

                                    If ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    If ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = ItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                                    Dim DataExtRetList As XmlNodeList = ItemLineRetNode.SelectNodes("./DataExtRet")

                                    If DataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item",
                                                                                                     DataExtRetList,
                                                                                                     .CustomField1,
                                                                                                     .CustomField2,
                                                                                                     .CustomField3,
                                                                                                     .CustomField4,
                                                                                                     .CustomField5,
                                                                                                     .CustomField6,
                                                                                                     .CustomField7,
                                                                                                     .CustomField8,
                                                                                                     .CustomField9,
                                                                                                     .CustomField10,
                                                                                                     .CustomField11,
                                                                                                     .CustomField12,
                                                                                                     .CustomField13,
                                                                                                     .CustomField14,
                                                                                                     .CustomField15)

                                End With
                                ItemLineRet.PARENT_IDKEY = .TxnID
                                ' Every nested line has two keys: the transaction TxnID and the
                                ' group's TxnLineID. Example: in a group whose TxnLineID is G1,
                                ' the second child line gets GroupPARENT_IDKEY G1 and SeqNum 2.
                                ItemLineRet.GroupPARENT_IDKEY = ItemGroupLineRet.TxnLineID
                                ItemLineRet.SeqNum = k + 1
                                ' Nested lines go into the group's list and never into the
                                ' transaction's top-level item line list.
                                ItemGroupLineRet.itemLineRetList.Add(ItemLineRet)
                            Next
                        End If
                        ' The group is added after its child lines are filled, and groups keep the
                        ' order they have in the document.
                        .itemGroupLineRetList.Add(ItemGroupLineRet)
                    Next
                End If
            End With

            ' The record is added only when every step above has succeeded. A failure anywhere in
            ' the record, including in any of its lines, leaves nothing partial in the list.
            _creditCardCreditList.Add(_creditCardCredit)
        Catch ex As Exception
            ' The exception stops here, so the calling loop continues with the next
            ' CreditCardCreditRet while the failed record is dropped.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditCardCreditRet", ex.Message, "")
        End Try
    End Sub

End Class
