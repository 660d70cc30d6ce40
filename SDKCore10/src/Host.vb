' Asks QuickBooks for host information and copies the reply into this module's public fields:
' product name, versions, country, supported qbXML version, login and file mode, and the
' MaxCapacity of each list type. Several shared globals are also set from the reply. Populate runs
' the steps in order: it checks for cancel, calls SendRequestToQB, checks gResponse, calls
' GetAttributes, and on status "0" calls WalkHostQueryRs. WalkHostQueryRs parses gResponse and
' passes each HostRet element to WalkHostRet, which does the field assignments. Progress and
' cancellation are reported through the module's events, and the steps share state through globals
' such as gResponse, gStatusCode, gStatusMessage and gCancel.
Option Explicit On
Imports Oracle.ManagedDataAccess.Client
Imports System.Xml
Imports SDKDB10
Imports Enumerations
Module Host
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' This name is passed to SendRequestToQB, GetAttributes, TracePopulateSave and NewError, so
    ''' changing it changes the request and the error records together.
    ''' </summary>
    Public Const TableNameQB As String = "Host"
    Public Const EnumTableName As qbTableName = qbTableName.Host
    ''' <summary>
    ''' These fields start empty and are only assigned when the matching element exists, so a value
    ''' from an earlier Populate call stays in place when a later reply omits that element.
    ''' </summary>
    Public ProductName As String = ""
    Public MajorVersion As String = ""
    Public MinorVersion As String = ""
    Public Country As String = ""
    ''' <summary>
    ''' Holds the text of the last SupportedQBXMLVersion element in the reply, because WalkHostRet
    ''' overwrites it for each element in turn.
    ''' </summary>
    Public SupportedQBXMLVersion As String = ""
    Public IsAutomaticLogin As String = ""
    Public QBFileMode As String = ""

    ''' <summary>
    ''' Each MetaData field holds only the MaxCapacity text of the matching ListMetaData child, kept
    ''' as a string and not converted to a number.
    ''' </summary>
    Public AccountMetaData As String = ""
    Public BillingRateMetaData As String = ""
    Public ClassMetaData As String = ""
    Public CustomerMsgMetaData As String = ""
    Public CustomerTypeMetaData As String = ""
    Public EntityMetaData As String = ""
    Public ItemMetaData As String = ""
    Public JobTypeMetaData As String = ""
    Public PaymentMethodMetaData As String = ""
    Public PayrollItemMetaData As String = ""
    Public PriceLevelMetaData As String = ""
    Public SalesRepMetaData As String = ""
    Public SalesTaxCodeMetaData As String = ""
    Public ShipMethodMetaData As String = ""
    Public TemplateMetaData As String = ""
    Public TermsMetaData As String = ""
    Public ToDoMetaData As String = ""
    Public VehicleMetaData As String = ""
    Public VendorTypeMetaData As String = ""
    ''' <summary>
    ''' Returns True only when gStatusCode is "0" and the walk has been started. It returns False on
    ''' cancel, on an empty response, on any other status, or on an exception. Parse errors inside
    ''' WalkHostQueryRs are caught there, so Populate still returns True when they happen.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Host Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Host Table.")
            ' Clears the shared sent counter before this table's run starts.
            gRecordSent = 0
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked both before and after the request, so a cancel raised while
            ' QuickBooks is being queried still stops the run before any parsing.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            SendRequestToQB(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response counts as a failure, and whatever is in gStatusMessage at that
            ' point is logged as the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "Host: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' gStatusCode and gStatusMessage are read after this call; status "0" is the only path
            ' that goes on to parse the reply.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")
                WalkHostQueryRs()
                Return True
            Else
                ' This is an exact string match: a not-found reply is logged as a warning instead
                ' of an error, but both branches return False. Any other wording falls through to
                ' the error branch.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "Host is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Populating Host  Table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Errors thrown anywhere in Populate are logged and also recorded through NewError
            ' with the stage "Populating".
            glog.LogEntry(gError, "Error Populating Host  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function
    Private Sub WalkHostQueryRs()
        Try
            Dim doc As XmlDocument = New XmlDocument
            ' LoadXml throws on malformed XML. The Catch below logs that, and no fields are
            ' changed.
            doc.LoadXml(gResponse)
            Dim MyNodeList As XmlNodeList = doc.GetElementsByTagName("HostQueryRs")
            Dim i As Integer
            If MyNodeList.Count > 0 Then
                ' Only the first HostQueryRs element is used, and it is stored in the shared
                ' gResponseNode.
                gResponseNode = MyNodeList.Item(0)
                ' Populate only calls this when gStatusCode is "0", so this test passes on that
                ' path. Text that is not numeric would throw, and the Catch below would handle it.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' "//HostRet" is an absolute XPath, so it searches the whole document and is
                    ' not limited to gResponseNode.
                    Dim nodes As XmlNodeList = gResponseNode.SelectNodes("//HostRet")
                    For i = 0 To nodes.Count - 1
                        Dim node As XmlNode = nodes.Item(i)
                        ' Every HostRet writes to the same module fields, so when there are
                        ' several, the values from the last one are kept.
                        WalkHostRet(node)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Host Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkHostQueryRs", ex.Message, "")
        End Try
    End Sub
    Private Sub WalkHostRet(HostRet As XmlNode)
        Try
            If HostRet Is Nothing Then Exit Sub
            With HostRet
                If .SelectSingleNode("./ProductName") IsNot Nothing Then ProductName = .SelectSingleNode("./ProductName").InnerText()
                If .SelectSingleNode("./MajorVersion") IsNot Nothing Then
                    MajorVersion = .SelectSingleNode("./MajorVersion").InnerText()
                    ' MajorVersion is assigned before CDec runs, so it keeps the raw text even if
                    ' the conversion throws. For example, "13" becomes 13D in gQBVersion. Text
                    ' that is not numeric throws, which skips every later field in this HostRet.
                    gQBVersion = CDec(MajorVersion)
                End If
                If .SelectSingleNode("./MinorVersion") IsNot Nothing Then MinorVersion = .SelectSingleNode("./MinorVersion").InnerText()
                If .SelectSingleNode("./Country") IsNot Nothing Then
                    Country = .SelectSingleNode("./Country").InnerText()
                    ' A known code sets its own flag to True but leaves the other two as they
                    ' were; only an unknown code clears all three. For example, a reply of "CA"
                    ' followed later by one of "AU" leaves both gQBCA and gQBAU True.
                    Select Case Country
                        Case "CA"
                            gQBCA = True
                        Case "AU"
                            gQBAU = True
                        Case "UK"
                            gQBUK = True
                        Case Else
                            gQBUK = False
                            gQBAU = False
                            gQBCA = False
                    End Select
                End If
                ' The loop keeps the last element's text. For elements "12.0" then "13.0",
                ' gQBXmlVersion ends up as "13.0". With no elements the loop is skipped, and
                ' gQBXmlVersion takes whatever SupportedQBXMLVersion already held.
                Dim nodes As XmlNodeList = .SelectNodes("./SupportedQBXMLVersion")
                If nodes IsNot Nothing Then
                    Dim i As Integer = 0
                    For i = 0 To nodes.Count - 1
                        Dim node As XmlNode = nodes.Item(i)
                        SupportedQBXMLVersion = node.InnerText()
                    Next

                    gQBXmlVersion = SupportedQBXMLVersion
                End If
                If .SelectSingleNode("./IsAutomaticLogin") IsNot Nothing Then IsAutomaticLogin = .SelectSingleNode("./IsAutomaticLogin").InnerText()
                If .SelectSingleNode("./QBFileMode") IsNot Nothing Then QBFileMode = .SelectSingleNode("./QBFileMode").InnerText()
                ' The whole block is skipped when ListMetaData is absent. Inside it, each field is
                ' set only when both the list element and its MaxCapacity child exist.
                If .SelectSingleNode("./ListMetaData") IsNot Nothing Then
                    If .SelectSingleNode("./ListMetaData/AccountMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/AccountMetaData/MaxCapacity") IsNot Nothing Then AccountMetaData = .SelectSingleNode("./ListMetaData/AccountMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/BillingRateMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/BillingRateMetaData/MaxCapacity") IsNot Nothing Then BillingRateMetaData = .SelectSingleNode("./ListMetaData/BillingRateMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/ClassMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/ClassMetaData/MaxCapacity") IsNot Nothing Then ClassMetaData = .SelectSingleNode("./ListMetaData/ClassMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/CustomerMsgMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/CustomerMsgMetaData/MaxCapacity") IsNot Nothing Then CustomerMsgMetaData = .SelectSingleNode("./ListMetaData/CustomerMsgMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/CustomerTypeMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/CustomerTypeMetaData/MaxCapacity") IsNot Nothing Then CustomerTypeMetaData = .SelectSingleNode("./ListMetaData/CustomerTypeMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/EntityMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/EntityMetaData/MaxCapacity") IsNot Nothing Then EntityMetaData = .SelectSingleNode("./ListMetaData/EntityMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/ItemMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/ItemMetaData/MaxCapacity") IsNot Nothing Then ItemMetaData = .SelectSingleNode("./ListMetaData/ItemMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/JobTypeMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/JobTypeMetaData/MaxCapacity") IsNot Nothing Then JobTypeMetaData = .SelectSingleNode("./ListMetaData/JobTypeMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/PaymentMethodMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/PaymentMethodMetaData/MaxCapacity") IsNot Nothing Then PaymentMethodMetaData = .SelectSingleNode("./ListMetaData/PaymentMethodMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/PayrollItemMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/PayrollItemMetaData/MaxCapacity") IsNot Nothing Then PayrollItemMetaData = .SelectSingleNode("./ListMetaData/PayrollItemMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/PriceLevelMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/PriceLevelMetaData/MaxCapacity") IsNot Nothing Then PriceLevelMetaData = .SelectSingleNode("./ListMetaData/PriceLevelMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/SalesRepMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/SalesRepMetaData/MaxCapacity") IsNot Nothing Then SalesRepMetaData = .SelectSingleNode("./ListMetaData/SalesRepMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/SalesTaxCodeMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/SalesTaxCodeMetaData/MaxCapacity") IsNot Nothing Then SalesTaxCodeMetaData = .SelectSingleNode("./ListMetaData/SalesTaxCodeMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/ShipMethodMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/ShipMethodMetaData/MaxCapacity") IsNot Nothing Then ShipMethodMetaData = .SelectSingleNode("./ListMetaData/ShipMethodMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/TemplateMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/TemplateMetaData/MaxCapacity") IsNot Nothing Then TemplateMetaData = .SelectSingleNode("./ListMetaData/TemplateMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/TermsMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/TermsMetaData/MaxCapacity") IsNot Nothing Then TermsMetaData = .SelectSingleNode("./ListMetaData/TermsMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/ToDoMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/ToDoMetaData/MaxCapacity") IsNot Nothing Then ToDoMetaData = .SelectSingleNode("./ListMetaData/ToDoMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/VehicleMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/VehicleMetaData/MaxCapacity") IsNot Nothing Then VehicleMetaData = .SelectSingleNode("./ListMetaData/VehicleMetaData/MaxCapacity").InnerText
                    End If

                    If .SelectSingleNode("./ListMetaData/VendorTypeMetaData") IsNot Nothing Then
                        If .SelectSingleNode("./ListMetaData/VendorTypeMetaData/MaxCapacity") IsNot Nothing Then VendorTypeMetaData = .SelectSingleNode("./ListMetaData/VendorTypeMetaData/MaxCapacity").InnerText
                    End If


                End If

            End With
        Catch ex As Exception
            ' Only the exception message is logged. Fields assigned before the failure keep their
            ' new values, and the ones after it keep their old ones.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkHostRet", ex.Message, "")
        End Try
    End Sub
End Module
