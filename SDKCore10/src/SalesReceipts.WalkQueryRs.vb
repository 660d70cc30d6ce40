' Parses a SalesReceipt XML response, taken from _Response or else the shared gResponse, and hands
' each SalesReceiptRet node to WalkSalesReceiptRet to fill the given list. The first Add, Mod or
' Query response element becomes gResponseNode, and its receipts are walked only when gStatusCode
' is not negative. gCancel is checked before parsing and before each node; any exception is logged
' and recorded through NewError, not rethrown.
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Xml
Imports SDKCore10.Module_SDKCore

Partial Public Class SalesReceipts

    Private Sub WalkSalesReceiptQueryRs(ByVal _salesReceiptList As List(Of SalesReceipt), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            Dim SalesReceiptRet As XmlNode
            If gCancel Then
                Exit Sub
            End If
            Dim docRet As New XmlDocument
            If _Response <> "" Then
                docRet.LoadXml(_Response)
            Else
                docRet.LoadXml(gResponse)
            End If
            Dim rl As XmlNodeList
            ' _AddRs wins when both flags are true; with neither set, the query response element
            ' is used.
            If _AddRs Then
                rl = docRet.GetElementsByTagName("SalesReceiptAddRs")
            ElseIf _ModRs Then
                rl = docRet.GetElementsByTagName("SalesReceiptModRs")
            Else
                rl = docRet.GetElementsByTagName("SalesReceiptQueryRs")
            End If
            If rl.Count > 0 Then
                gResponseNode = rl.Item(0)
                ' A non-numeric gStatusCode makes Convert.ToInt32 throw, which lands in the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading "//" searches the whole document, so receipts outside
                    ' gResponseNode are walked too.
                    Dim rList As XmlNodeList = gResponseNode.SelectNodes("//SalesReceiptRet")

                    Dim rCtr As Integer
                    'iterate through the nodes
                    For rCtr = 0 To rList.Count - 1
                        If gCancel Then
                            Exit Sub
                        End If
                        SalesReceiptRet = rList.Item(rCtr)
                        WalkSalesReceiptRet(SalesReceiptRet, _salesReceiptList)
                    Next
                End If
            End If
        Catch excpt As Exception
            glog.LogEntry(gError, "Error Parsing SalesReceipt Table." & excpt.Message, gMyName, False)
            NewError(TableNameQB, "WalkSalesReceiptQueryRs", excpt.Message, "")
        End Try
    End Sub

End Class
