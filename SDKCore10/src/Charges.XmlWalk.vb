' Turns a charge response XML string into Charge objects added to a list the caller passes in.
' WalkChargeQueryRs loads either the passed response or the shared gResponse. It then picks the
' add, modify or query response element, stores the first match in gResponseNode and stops if
' gStatusCode is negative. Otherwise it hands each ChargeRet node to WalkChargeRet, which copies
' the child elements that are present into a new Charge, builds its numbered LinkedTxn children
' and adds the charge to the list. Both methods check the shared gCancel flag, and both log errors
' and record them through NewError instead of throwing.
Imports System.Xml
Imports Enumerations
Imports SDKDB10

Partial Public Class Charges

#Region "Events"
    ''' <summary>
    ''' Handler signatures for status text, progress counts (items sent so far against a total),
    ''' child table names and cancellation.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(_Status As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub CancelEventEventHandler()
#End Region

#Region "Methods"

    ''' <summary>
    ''' The flags are tested in order, so if both _AddRs and _ModRs are True the add response
    ''' element is used. _chargeList is filled in place and nothing is returned; after an error the
    ''' list keeps whatever charges were added before it.
    ''' </summary>
    Private Sub WalkChargeQueryRs(_chargeList As List(Of Charge), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then Exit Sub
            Dim myXML As New XmlDocument
            ' An empty _Response means the shared gResponse is parsed instead, so in that case
            ' gResponse must already hold the response text.
            If _Response <> "" Then
                myXML.LoadXml(_Response)
            Else
                myXML.LoadXml(gResponse)
            End If
            Dim XMLList As XmlNodeList
            If _AddRs = True Then
                XMLList = myXML.GetElementsByTagName("ChargeAddRs")
            ElseIf _ModRs = True Then
                XMLList = myXML.GetElementsByTagName("ChargeModRs")
            Else
                XMLList = myXML.GetElementsByTagName("ChargeQueryRs")
            End If
            ' If the chosen response element is absent, no charges are added and gResponseNode
            ' keeps its earlier value.
            If XMLList.Count > 0 Then
                gResponseNode = XMLList.Item(0)
                'Confirm that you are ok to continue
                If Convert.ToInt32(gStatusCode) < 0 Then
                    ' A negative status code ends parsing with no charges added; a value that
                    ' Convert.ToInt32 cannot convert throws and is handled by the Catch below.
                    Exit Sub
                End If
                ' The path begins with //, so it is evaluated from the document root and matches
                ' every ChargeRet element in the document, not only those inside gResponseNode.
                Dim myChargeRetList As XmlNodeList = gResponseNode.SelectNodes("//ChargeRet")
                For x As Integer = 0 To myChargeRetList.Count - 1
                    ' Cancel is checked before each record, so charges already walked stay in the
                    ' list when a cancel arrives midway.
                    If gCancel = True Then Exit Sub
                    Dim myChargeRet As XmlNode = myChargeRetList.Item(x)
                    WalkChargeRet(myChargeRet, _chargeList)
                Next x
            End If
        Catch ex As Exception
            ' Errors here, such as malformed XML rejected by LoadXml, are logged and recorded
            ' rather than rethrown, so the caller only sees a partly filled or empty list.
            glog.LogEntry(gError, "Error Parsing Charge Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkChargeQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Each field is set only when its element exists, so a missing element leaves that Charge
    ''' property at its default. Reference elements are read as a ListID and FullName pair, and only
    ''' when the parent reference element exists.
    ''' </summary>
    Private Sub WalkChargeRet(ChargeRet As XmlNode, _chargeList As List(Of Charge))
        Try
            If gCancel = True Then Exit Sub
            If ChargeRet Is Nothing Then Exit Sub

            Dim myCharge = New Charge
            With myCharge
                If Not ChargeRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = ChargeRet.SelectSingleNode("./TxnID").InnerText
                ' Timestamps and dates go through DateTimeFromQBToDB; the other values are copied
                ' as element InnerText.
                If Not ChargeRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(ChargeRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not ChargeRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(ChargeRet.SelectSingleNode("./TimeModified").InnerText)
                If Not ChargeRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ChargeRet.SelectSingleNode("./EditSequence").InnerText
                If Not ChargeRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = ChargeRet.SelectSingleNode("./TxnNumber").InnerText
                If Not ChargeRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = ChargeRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = ChargeRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = DateTimeFromQBToDB(ChargeRet.SelectSingleNode("./TxnDate").InnerText)
                If Not ChargeRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = ChargeRet.SelectSingleNode("./RefNumber").InnerText
                If Not ChargeRet.SelectSingleNode("./ItemRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = ChargeRet.SelectSingleNode("./ItemRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = ChargeRet.SelectSingleNode("./ItemRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = ChargeRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = ChargeRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = ChargeRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = ChargeRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = ChargeRet.SelectSingleNode("./Quantity").InnerText
                If Not ChargeRet.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = ChargeRet.SelectSingleNode("./UnitOfMeasure").InnerText
                If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = ChargeRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = ChargeRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./Rate") Is Nothing Then .Rate = ChargeRet.SelectSingleNode("./Rate").InnerText
                If Not ChargeRet.SelectSingleNode("./Amount") Is Nothing Then .Amount = ChargeRet.SelectSingleNode("./Amount").InnerText
                If Not ChargeRet.SelectSingleNode("./BalanceRemaining") Is Nothing Then .BalanceRemaining = ChargeRet.SelectSingleNode("./BalanceRemaining").InnerText
                If Not ChargeRet.SelectSingleNode("./Desc") Is Nothing Then .Desc = ChargeRet.SelectSingleNode("./Desc").InnerText
                If Not ChargeRet.SelectSingleNode("./ARAccountRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ARAccountRef/ListID") Is Nothing Then .ARAccountRef_ListID = ChargeRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ARAccountRef/FullName") Is Nothing Then .ARAccountRef_FullName = ChargeRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = ChargeRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = ChargeRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./BilledDate") Is Nothing Then .BilledDate = DateTimeFromQBToDB(ChargeRet.SelectSingleNode("./BilledDate").InnerText)
                If Not ChargeRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = DateTimeFromQBToDB(ChargeRet.SelectSingleNode("./DueDate").InnerText)
                If Not ChargeRet.SelectSingleNode("./IsPaid") Is Nothing Then .IsPaid = ChargeRet.SelectSingleNode("./IsPaid").InnerText
                If Not ChargeRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ChargeRet.SelectSingleNode("./ExternalGUID").InnerText
                ' SelectNodes returns an empty list when the charge has no LinkedTxn elements, so
                ' the loop then runs zero times and linkedTxnList stays as the new Charge created
                ' it.
                Dim myLinkedTxnList As XmlNodeList = ChargeRet.SelectNodes("./LinkedTxn")
                If Not myLinkedTxnList Is Nothing Then
                    Dim myLinkedTxn As New LinkedTxn
                    Dim i As Integer = 0
                    For i = 0 To (myLinkedTxnList.Count - 1)
                        myLinkedTxn = New LinkedTxn
                        Dim lineData As XmlNode = myLinkedTxnList.Item(i)
                        With myLinkedTxn
                            If Not lineData.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = lineData.SelectSingleNode("./TxnID").InnerText
                            If Not lineData.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = lineData.SelectSingleNode("./TxnType").InnerText
                            ' Linked TxnDate is stored as raw text, while the charge's own dates
                            ' go through DateTimeFromQBToDB.
                            If Not lineData.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = lineData.SelectSingleNode("./TxnDate").InnerText
                            If Not lineData.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = lineData.SelectSingleNode("./RefNumber").InnerText
                            If Not lineData.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = lineData.SelectSingleNode("./LinkType").InnerText
                            If Not lineData.SelectSingleNode("./Amount") Is Nothing Then .Amount = lineData.SelectSingleNode("./Amount").InnerText
                        End With
                        ' The inner With has ended at this point, so .TxnID is the charge's TxnID,
                        ' which ties each LinkedTxn to its parent charge.
                        myLinkedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is the 1-based position in document order; for example, the third
                        ' LinkedTxn element (i = 2) gets SeqNum 3.
                        myLinkedTxn.SeqNum = (i + 1)
                        ' This relies on linkedTxnList already existing on a new Charge; if the
                        ' Add throws, the Catch below runs and the whole charge is skipped.
                        .linkedTxnList.Add(myLinkedTxn)
                    Next
                End If
            End With

            ' The charge is added only after all of its fields and linked transactions have been
            ' read. An exception anywhere above skips this Add, so that one charge is dropped
            ' while WalkChargeQueryRs goes on with the next record.
            _chargeList.Add(myCharge)


        Catch ex As Exception
            ' The exception is handled here rather than passed up, so one bad record does not end
            ' the caller's loop over ChargeRet nodes.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkChargeRet", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
