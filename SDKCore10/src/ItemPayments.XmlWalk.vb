' Turns an XML response into ItemPayment objects that are appended to a list supplied by the
' caller. WalkItemPaymentQueryRs loads either the given string or the shared gResponse. It picks
' the response element by the add/mod flags, stores it in gResponseNode, and stops early on
' cancel, a missing element or a negative gStatusCode. Each ItemPaymentRet node then goes to
' WalkItemPaymentRet, which copies the child elements that are present into a new ItemPayment.
' Both methods check gCancel, and they log and record errors instead of rethrowing them.
Option Strict Off
Option Explicit On
Imports System.Xml
Partial Public Class ItemPayments

#Region "Events"

    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()

#End Region

    ''' <summary>
    ''' If both flags are True, _AddRs wins and only ItemPaymentAddRs is searched; if neither is
    ''' set, ItemPaymentQueryRs is used.
    ''' </summary>
    Private Sub WalkItemPaymentQueryRs(ByVal _itemPaymentList As List(Of ItemPayment), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel = True Then Exit Sub

            Dim startxmlDoc As New System.Xml.XmlDocument
            ' An empty _Response means the shared gResponse is parsed instead.
            If _Response <> "" Then
                startxmlDoc.LoadXml(_Response)
            Else
                startxmlDoc.LoadXml(gResponse)
            End If

            'check to make sure this is the right response
            Dim nodeList As System.Xml.XmlNodeList
            If _AddRs Then
                nodeList = startxmlDoc.GetElementsByTagName("ItemPaymentAddRs")
            ElseIf _ModRs Then
                nodeList = startxmlDoc.GetElementsByTagName("ItemPaymentModRs")
            Else
                nodeList = startxmlDoc.GetElementsByTagName("ItemPaymentQueryRs")
            End If

            ' Only the first matching element is kept.
            If nodeList.Count > 0 Then
                gResponseNode = nodeList.Item(0)
            Else
                Exit Sub
            End If

            ' gResponseNode is already assigned before this check, so it stays set even when
            ' parsing stops here. A value that cannot be converted to an integer throws and is
            ' handled by the Catch below.
            If Convert.ToInt32(gStatusCode) < 0 Then
                Exit Sub
            End If

            ' The path starts with //, so it is evaluated from the document root and matches every
            ' ItemPaymentRet in the whole document, not only those under gResponseNode.
            Dim nodeListItem As System.Xml.XmlNodeList = gResponseNode.SelectNodes("//ItemPaymentRet")

            For counter As Integer = 0 To nodeListItem.Count - 1
                ' Cancelling mid-loop leaves the payments already added in the list.
                If gCancel = True Then Exit Sub
                Dim ItemRetNode As System.Xml.XmlNode = nodeListItem.Item(counter)
                ' WalkItemPaymentRet catches its own errors, so one bad record does not stop the
                ' loop.
                WalkItemPaymentRet(ItemRetNode, _itemPaymentList)
            Next
        Catch ex As Exception
            ' The exception is not rethrown, so the caller gets whatever was added to the list
            ' before the failure.
            glog.LogEntry(gError, "Error Parsing ItemPayment Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemPaymentQueryRs", ex.Message, "")
        End Try
    End Sub

    Private Sub WalkItemPaymentRet(ByVal ItemPaymentRet As System.Xml.XmlNode, ByVal _itemPaymentList As List(Of ItemPayment))
        Try
            If gCancel = True Then Exit Sub
            If ItemPaymentRet Is Nothing Then Exit Sub

            Dim itemPayment As New ItemPayment

            With itemPayment
                ' Each optional element is copied only when present; missing ones leave the
                ' property at its default.
                If Not ItemPaymentRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = ItemPaymentRet.SelectSingleNode("./ListID").InnerText

                ' Timestamps are converted by DateTimeFromQBToDB rather than stored as raw text.
                If Not ItemPaymentRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(ItemPaymentRet.SelectSingleNode("./TimeCreated").InnerText)

                If Not ItemPaymentRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(ItemPaymentRet.SelectSingleNode("./TimeModified").InnerText)

                If Not ItemPaymentRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ItemPaymentRet.SelectSingleNode("./EditSequence").InnerText

                If Not ItemPaymentRet.SelectSingleNode("./Name") Is Nothing Then .Name = ItemPaymentRet.SelectSingleNode("./Name").InnerText

                If Not ItemPaymentRet.SelectSingleNode("./BarCodeValue") Is Nothing Then .BarCodeValue = ItemPaymentRet.SelectSingleNode("./BarCodeValue").InnerText

                If Not ItemPaymentRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = ItemPaymentRet.SelectSingleNode("./IsActive").InnerText

                ' Reference blocks are entered only if the parent element exists, and ListID and
                ' FullName are each optional inside it.
                If Not ItemPaymentRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not ItemPaymentRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = ItemPaymentRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not ItemPaymentRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = ItemPaymentRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If

                If Not ItemPaymentRet.SelectSingleNode("./ItemDesc") Is Nothing Then .ItemDesc = ItemPaymentRet.SelectSingleNode("./ItemDesc").InnerText

                If Not ItemPaymentRet.SelectSingleNode("./DepositToAccountRef") Is Nothing Then
                    If Not ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/ListID") Is Nothing Then .DepositToAccountRef_ListID = ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    If Not ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/FullName") Is Nothing Then .DepositToAccountRef_FullName = ItemPaymentRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                End If

                If Not ItemPaymentRet.SelectSingleNode("./PaymentMethodRef") Is Nothing Then
                    If Not ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/ListID") Is Nothing Then .PaymentMethodRef_ListID = ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If Not ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/FullName") Is Nothing Then .PaymentMethodRef_FullName = ItemPaymentRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If

                If Not ItemPaymentRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ItemPaymentRet.SelectSingleNode("./ExternalGUID").InnerText

                ' SelectNodes gives an empty list rather than Nothing when there are no DataExtRet
                ' children, so the custom-field call still runs with zero nodes.
                Dim nodeList As System.Xml.XmlNodeList = ItemPaymentRet.SelectNodes("./DataExtRet")
                If Not nodeList Is Nothing Then
                    ' The table name passed here is "Item", and the fifteen custom-field
                    ' properties are handed over together.
                    SetCustomFieldByTableNameQB("Item", nodeList,
                                                .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5,
                                                .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10,
                                                .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

            End With
            ' The object is added only after every field has been read, so an exception part-way
            ' through drops that record entirely.
            _itemPaymentList.Add(itemPayment)

        Catch ex As Exception
            ' The log source here is the fixed text "IxlaTraDesktop", not gMyName as in
            ' WalkItemPaymentQueryRs.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkItemPaymentRet", ex.Message, "")
        End Try
    End Sub

End Class
