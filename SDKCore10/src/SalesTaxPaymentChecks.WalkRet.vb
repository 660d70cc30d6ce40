' Turns one SalesTaxPaymentCheckRet XML node into a SalesTaxPaymentCheck object, together with its
' SalesTaxPaymentCheckLineRet children, and appends it to a list the caller passes in. A field is
' copied only when its child element exists, so a missing element leaves that property as the new
' object holds it. Each line gets the check's TxnID as PARENT_IDKEY and a SeqNum from 1 in
' document order. The gCancel flag is tested once, on entry. Any exception is logged and passed to
' NewError, not rethrown, so a failing node is left out and the caller's loop can go on.
Imports Enumerations
Imports SDKDB10
Imports System.Xml
Partial Public Class SalesTaxPaymentChecks
    ''' <summary>
    ''' Delegate signatures for callbacks: a status text, two counters (sent and total) for records
    ''' and for child records, a table name, and a call with no arguments.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(_Status As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Only appends to the list and never clears or reorders it, so calling this once per node in
    ''' order builds the list in document order.
    ''' </summary>
    Private Sub WalkSalesTaxPaymentCheckRet(
        ByVal SalesTaxPaymentCheckRet As XmlNode,
        ByVal _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Try
            ' Cancel is checked only before parsing starts; once past this point the whole check
            ' and all its lines are read.
            If gCancel = True Then
                Exit Sub
            End If
            ' A Nothing node returns at once and adds nothing to the list.
            If SalesTaxPaymentCheckRet Is Nothing Then Exit Sub

            ' A new object for each call, so entries already in the list are never changed.
            Dim _salesTaxPaymentCheck As New SalesTaxPaymentCheck
            With _salesTaxPaymentCheck
                ' The "./" paths match direct children only, and each lookup runs twice: once to
                ' test for Nothing and once to read InnerText.
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./TxnID") Is Nothing Then _
                    .TxnID = SalesTaxPaymentCheckRet.SelectSingleNode("./TxnID").InnerText
                ' The two timestamps and TxnDate are passed through DateTimeFromQBToDB. Every other field is
                ' assigned the element's InnerText.
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./TimeCreated") Is Nothing Then _
                    .TimeCreated = DateTimeFromQBToDB(SalesTaxPaymentCheckRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./TimeModified") Is Nothing Then _
                    .TimeModified = DateTimeFromQBToDB(SalesTaxPaymentCheckRet.SelectSingleNode("./TimeModified").InnerText)
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./EditSequence") Is Nothing Then _
                    .EditSequence = SalesTaxPaymentCheckRet.SelectSingleNode("./EditSequence").InnerText
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./TxnNumber") Is Nothing Then _
                    .TxnNumber = SalesTaxPaymentCheckRet.SelectSingleNode("./TxnNumber").InnerText
                ' The parent element is tested first; if PayeeEntityRef is absent, neither ListID
                ' nor FullName is touched.
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef") Is Nothing Then
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID") Is Nothing Then _
                        .PayeeEntityRef_ListID = SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName") Is Nothing Then _
                        .PayeeEntityRef_FullName = SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./TxnDate") Is Nothing Then _
                    .TxnDate = DateTimeFromQBToDB(SalesTaxPaymentCheckRet.SelectSingleNode("./TxnDate").InnerText)
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef") Is Nothing Then
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID") Is Nothing Then _
                        .BankAccountRef_ListID = SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName") Is Nothing Then _
                        .BankAccountRef_FullName = SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName").InnerText
                End If
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Amount") Is Nothing Then _
                    .Amount = SalesTaxPaymentCheckRet.SelectSingleNode("./Amount").InnerText
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./RefNumber") Is Nothing Then _
                    .RefNumber = SalesTaxPaymentCheckRet.SelectSingleNode("./RefNumber").InnerText
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Memo") Is Nothing Then _
                    .Memo = SalesTaxPaymentCheckRet.SelectSingleNode("./Memo").InnerText
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address") Is Nothing Then
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr1") Is Nothing Then _
                        .Address_Addr1 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr2") Is Nothing Then _
                        .Address_Addr2 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr3") Is Nothing Then _
                        .Address_Addr3 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr4") Is Nothing Then _
                        .Address_Addr4 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr5") Is Nothing Then _
                        .Address_Addr5 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/City") Is Nothing Then _
                        .Address_City = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/City").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/State") Is Nothing Then _
                        .Address_State = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/State").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/PostalCode") Is Nothing Then _
                        .Address_PostalCode = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Country") Is Nothing Then _
                        .Address_Country = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Country").InnerText
                    If Not SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Note") Is Nothing Then _
                        .Address_Note = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Note").InnerText
                End If
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then _
                    .IsToBePrinted = SalesTaxPaymentCheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                If Not SalesTaxPaymentCheckRet.SelectSingleNode("./ExternalGUID") Is Nothing Then _
                    .ExternalGUID = SalesTaxPaymentCheckRet.SelectSingleNode("./ExternalGUID").InnerText

                ' SelectNodes gives an empty list, not Nothing, when no line elements exist, so
                ' the loop then runs zero times and the check is added with no lines.
                Dim nlSalesTaxPaymentCheckLineRet As XmlNodeList = SalesTaxPaymentCheckRet.SelectNodes("./SalesTaxPaymentCheckLineRet")
                If Not nlSalesTaxPaymentCheckLineRet Is Nothing Then
                    Dim i1 As Integer = 0
                    Dim lineRet As SalesTaxPaymentCheckLineRet
                    ' Lines are taken in document order; for example, the third
                    ' SalesTaxPaymentCheckLineRet gets index 2 and so SeqNum 3.
                    For i1 = 0 To nlSalesTaxPaymentCheckLineRet.Count - 1
                        ' A new line object on each pass, so each list entry is distinct.
                        lineRet = New SalesTaxPaymentCheckLineRet
                        Dim oSalesTaxPaymentCheckLineRet As XmlNode = nlSalesTaxPaymentCheckLineRet.Item(i1)
                        With lineRet
                            ' These lookups are relative to the line node, so the line's own
                            ' Amount is read here, not the check's Amount.
                            If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./TxnLineID") Is Nothing Then _
                                .TxnLineID = oSalesTaxPaymentCheckLineRet.SelectSingleNode("./TxnLineID").InnerText
                            If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
                                If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then _
                                    .ItemSalesTaxRef_ListID = oSalesTaxPaymentCheckLineRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                                If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then _
                                    .ItemSalesTaxRef_FullName = oSalesTaxPaymentCheckLineRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                            End If
                            If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./Amount") Is Nothing Then _
                                .Amount = oSalesTaxPaymentCheckLineRet.SelectSingleNode("./Amount").InnerText
                            If Not oSalesTaxPaymentCheckLineRet.SelectSingleNode("./TaxAmount") Is Nothing Then _
                                .TaxAmount = oSalesTaxPaymentCheckLineRet.SelectSingleNode("./TaxAmount").InnerText
                        End With
                        ' After "End With" for lineRet, ".TxnID" belongs to the check again. This links
                        ' the line to its parent check, so it must stay after TxnID has been read.
                        lineRet.PARENT_IDKEY = .TxnID
                        lineRet.SeqNum = i1 + 1
                        ' If salesTaxPaymentCheckLineRetList is Nothing, this Add throws and the
                        ' Catch below drops the whole check.
                        .salesTaxPaymentCheckLineRetList.Add(lineRet)
                    Next
                End If
            End With
            ' Reached only when nothing above threw, so a partly parsed check is never added;
            ' checks added by earlier calls stay in the list.
            _salesTaxPaymentCheckList.Add(_salesTaxPaymentCheck)
        Catch ex As Exception
            ' The exception is logged with the fixed source name and recorded under TableNameQB;
            ' it goes no further, so the caller cannot see it.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop")
            NewError(TableNameQB, "WalkSalesTaxPaymentCheckRet", ex.Message)
        End Try
    End Sub
End Class
