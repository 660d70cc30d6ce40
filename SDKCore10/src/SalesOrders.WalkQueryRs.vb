' Reads sales order records out of an XML response: the XML is loaded from the passed response or
' the shared gResponse, the first Add, Mod or Query response element is kept in gResponseNode, and
' each SalesOrderRet is handed to WalkSalesOrderRet along with the caller's list.
Imports System.Xml
Imports Enumerations
Imports LSEmailNotification.SDKCore10
Imports LSSchedulerServerController.SDKCore10

Partial Public Class SalesOrders
#Region "Response Methods"
    Public Sub WalkSalesOrderQueryRs(ByVal _salesOrderList As List(Of SalesOrder), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            ' gCancel is checked before parsing and again before each record, so a cancel ends the
            ' walk between records.
            If gCancel Then Exit Sub
            Dim xmlDoc As New XmlDocument
            ' An empty _Response falls back to the shared gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            Dim xNodeList As XmlNodeList
            ' _AddRs wins when both flags are set; with neither flag set, the query response tag
            ' is used.
            If _AddRs Then
                xNodeList = xmlDoc.GetElementsByTagName("SalesOrderAddRs")
            Else
                If _ModRs Then
                    xNodeList = xmlDoc.GetElementsByTagName("SalesOrderModRs")
                Else
                    xNodeList = xmlDoc.GetElementsByTagName("SalesOrderQueryRs")
                End If
            End If
            If xNodeList.Count > 0 Then
                gResponseNode = xNodeList.Item(0)
                'check the status of this response
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    Dim xNode As XmlNode
                    ' The leading // makes this search the whole document rather than only
                    ' gResponseNode, so every SalesOrderRet in the response is walked.
                    Dim xNodes As XmlNodeList = gResponseNode.SelectNodes("//SalesOrderRet")
                    For x As Integer = 0 To xNodes.Count - 1
                        If gCancel Then Exit Sub

                        xNode = xNodes.Item(x)
                        WalkSalesOrderRet(xNode, _salesOrderList)

                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and recorded with NewError but not rethrown, so the caller gets no
            ' exception.
            glog.LogEntry(gError, "Error Parsing SalesOrder Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesOrderQueryRs", ex.Message, "")
        End Try
    End Sub


#End Region
End Class
