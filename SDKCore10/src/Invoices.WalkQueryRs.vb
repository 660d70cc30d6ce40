' Loads an XML response, or the shared gResponse when none is passed, and sends each InvoiceRet
' record to WalkInvoiceRet to fill the caller's list, stopping early whenever gCancel is set.
Option Explicit On

Imports System.Xml

Partial Public Class Invoices

    Public Sub WalkInvoiceQueryRs(ByRef _invoiceList As System.Collections.Generic.List(Of Invoice), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel = True Then
                Exit Sub
            End If

            Dim pXMLDoc As New XmlDocument
            If _Response <> "" Then
                pXMLDoc.LoadXml(_Response)
            Else
                pXMLDoc.LoadXml(gResponse)
            End If

            Dim pResponseList As XmlNodeList
            ' If both flags are true, the add response tag wins.
            If _AddRs Then
                pResponseList = pXMLDoc.GetElementsByTagName("InvoiceAddRs")
            ElseIf _ModRs Then
                pResponseList = pXMLDoc.GetElementsByTagName("InvoiceModRs")
            Else
                pResponseList = pXMLDoc.GetElementsByTagName("InvoiceQueryRs")
            End If

            If pResponseList.Count > 0 Then
                ' Only the first matching response element is kept in gResponseNode.
                gResponseNode = pResponseList.Item(0)

                ' A negative status code skips the records.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The "//" path searches the whole document, not only below gResponseNode.
                    Dim pRetList As XmlNodeList = gResponseNode.SelectNodes("//InvoiceRet")

                    For i = 0 To pRetList.Count - 1
                        If gCancel = True Then
                            Exit Sub
                        End If
                        Dim pnode As XmlNode = pRetList.Item(i)

                        WalkInvoiceRet(pnode, _invoiceList)
                    Next i
                End If
            End If
        Catch ex As Exception
            ' Failures, including malformed XML or a non-numeric gStatusCode, are logged and
            ' recorded, not rethrown.
            glog.LogEntry(gError, "Error Parsing Invoice Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkInvoiceQueryRs", ex.Message, "")
        End Try
    End Sub

End Class
