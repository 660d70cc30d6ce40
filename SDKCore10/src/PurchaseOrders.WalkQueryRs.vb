' Reads a purchase order Query, Add or Mod response and hands each PurchaseOrderRet node to
' WalkPurchaseOrderRet, which fills the caller's list.
Option Strict Off
Imports System.Xml

Partial Public Class PurchaseOrders

#Region "Parsing Response"

    ''' <summary>
    ''' Parses the Query, Add or Mod Response for Purchase Orders and adds each PurchaseOrderRet to the list.
    ''' </summary>
    Private Sub WalkPurchaseOrderQueryRs(ByVal _purchaseOrderList As List(Of PurchaseOrder), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            If gCancel = True Then Exit Sub
            Dim XMLDocument As New XmlDocument
            ' An empty _Response falls back to the shared gResponse.
            If _Response <> "" Then
                XMLDocument.LoadXml(_Response)
            Else
                XMLDocument.LoadXml(gResponse)
            End If
            Dim nodeList As XmlNodeList
            ' _AddRs wins if both flags are set; with neither, query responses are read.
            If _AddRs = True Then
                nodeList = XMLDocument.GetElementsByTagName("PurchaseOrderAddRs")
            ElseIf _ModRs = True Then
                nodeList = XMLDocument.GetElementsByTagName("PurchaseOrderModRs")
            Else
                nodeList = XMLDocument.GetElementsByTagName("PurchaseOrderQueryRs")
            End If
            If nodeList.Count > 0 Then
                ' Only the first matching element is kept, in the shared gResponseNode.
                gResponseNode = nodeList.Item(0)
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' The leading // makes XPath search the whole document, not only under
                    ' gResponseNode.
                    Dim poQueryNodes As XmlNodeList = gResponseNode.SelectNodes("//PurchaseOrderRet")
                    For iX As Integer = 0 To poQueryNodes.Count - 1
                        ' Cancelling mid-loop keeps the orders already added.
                        If (gCancel) Then Exit Sub
                        Dim poRetNode As XmlNode = poQueryNodes.Item(iX)
                        WalkPurchaseOrderRet(poRetNode, _purchaseOrderList)
                    Next

                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so the list may be partly filled.
            glog.LogEntry(gError, "Error Parsing PurchaseOrder Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPurchaseOrderQueryRs", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
