' Parses a credit memo response into the caller's list, reading either the given string or the
' shared gResponse. It picks the add, modify or query response element, stores the first match in
' gResponseNode, checks gStatusCode, then hands each CreditMemoRet node to WalkCreditMemoRet.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Imports System.Xml
Imports Enumerations
Imports LSSchedulerServerController
Imports SDKDB10.CreditMemos

Partial Public Class CreditMemos

#Region "Parse Query Response Methods"
    ' *********************************************************************************
    ' Walk the returned XML node when query successfully returns 1 or more CreditMemos
    ' *********************************************************************************
    Private Sub WalkCreditMemoQueryRs(_creditMemoList As List(Of CreditMemo), Optional _Response As String = "", Optional _AddRs As Boolean = False,
                                  Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then Exit Sub

            Dim xmlDoc As New XmlDocument

            ' An empty _Response falls back to the shared gResponse.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim xNodes As XmlNodeList

            ' _AddRs wins if both flags are set.
            If _AddRs Then
                xNodes = xmlDoc.GetElementsByTagName("CreditMemoAddRs")
            ElseIf _ModRs Then
                xNodes = xmlDoc.GetElementsByTagName("CreditMemoModRs")
            Else
                xNodes = xmlDoc.GetElementsByTagName("CreditMemoQueryRs")
            End If

            If xNodes.Count > 0 Then
                gResponseNode = xNodes.Item(0)
                ' A negative status stops here, after gResponseNode is already set.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' The leading "//" makes this search the whole document, not just gResponseNode's
                ' subtree.
                Dim xntemp As XmlNodeList = gResponseNode.SelectNodes("//CreditMemoRet")

                For i As Integer = 0 To xntemp.Count - 1
                    ' Cancelling mid-loop leaves the list holding the memos walked so far.
                    If gCancel = True Then Exit Sub
                    Dim xnodChild As XmlNode = xntemp.Item(i)
                    WalkCreditMemoRet(xnodChild, _creditMemoList)
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and recorded, not rethrown.
            glog.LogEntry(gError, "Error Parsing CreditMemo Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditMemoQueryRs", ex.Message, "")
            Return
        End Try
    End Sub

#End Region

End Class
