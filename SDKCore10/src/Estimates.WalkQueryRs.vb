' Parses an estimate response, taken from _Response or, when that is empty, from the shared
' gResponse, and locates the first add, modify or query response element, storing it in
' gResponseNode. When the shared gStatusCode is not negative, each EstimateRet node is passed to
' WalkEstimateRet, which fills the supplied list. Failures are logged and recorded rather than
' thrown.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Estimates

    Private Sub WalkEstimateQueryRs(_estimateList As List(Of Estimate), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)

        Try
            If gCancel Then Exit Sub

            Dim myXMLDoc As New XmlDocument
            Dim myResponseNodeList As XmlNodeList

            'Load the response XML.
            If _Response = "" Then
                myXMLDoc.LoadXml(gResponse)
            Else
                myXMLDoc.LoadXml(_Response)
            End If

            'Get the response node
            'Check the modification response or add response or query
            If _AddRs = True Then 'Add
                ' _AddRs is tested before _ModRs, so if both are True the add response is read.
                myResponseNodeList = myXMLDoc.GetElementsByTagName("EstimateAddRs")
            ElseIf _ModRs = True Then 'Mod
                myResponseNodeList = myXMLDoc.GetElementsByTagName("EstimateModRs")
            Else 'Query
                myResponseNodeList = myXMLDoc.GetElementsByTagName("EstimateQueryRs")
            End If

            If myResponseNodeList.Count > 0 Then
                gResponseNode = myResponseNodeList.Item(0)
            Else
                ' Without a matching response element there is nothing to parse, and the list is
                ' left unchanged.
                Exit Sub
            End If

            'Check the status, if OK continue, if not exit sub
            If Convert.ToInt32(gStatusCode) >= 0 Then

                'Get each EstimateRet node.
                Dim myEstimateRetNodeList As XmlNodeList = gResponseNode.SelectNodes("//EstimateRet")

                ' The XPath begins with //, so it searches the whole document rather than only
                ' gResponseNode.
                For i As Integer = 0 To myEstimateRetNodeList.Count - 1
                    ' Cancellation is checked for each record, so a cancel stops partway and keeps
                    ' the estimates already added.
                    If gCancel Then Exit Sub
                    Dim myEstimateRetNode As XmlNode = myEstimateRetNodeList.Item(i)

                    WalkEstimateRet(myEstimateRetNode, _estimateList)
                Next

            End If

        Catch ex As Exception
            ' Malformed XML or a non-numeric gStatusCode lands here instead of reaching the
            ' caller.
            glog.LogEntry(gError, "Error Parsing Estimate Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkEstimateQueryRs", ex.Message, "")
        End Try

    End Sub

End Class
