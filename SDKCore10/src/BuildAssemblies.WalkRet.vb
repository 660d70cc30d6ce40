' Turns one BuildAssemblyRet XML node into a BuildAssembly object and appends it to the caller's
' list. Each direct child element that is present is copied into the matching property, and the
' three timestamps go through Module_SDKCore.DateTimeFromQBToDB. Each ComponentItemLineRet child
' becomes its own object, linked to the parent by TxnID, numbered by position and stored in the
' parent's componentItemLineRetList. The shared gCancel flag is checked before any parsing. Any
' exception is logged through glog and NewError rather than rethrown, so the list gets no entry
' for a node that fails partway.
Imports System.Xml
Imports SDKDB10.Tables
Partial Public Class BuildAssemblies

#Region "WALK"
    ''' <summary>
    ''' Fills and appends to the caller's list rather than returning a value, so callers can walk
    ''' many nodes into one list. All XPath lookups start with "./", so only direct children of the
    ''' node are read.
    ''' </summary>
    Private Sub WalkBuildAssemblyRet(BuildAssemblyRet As XmlNode, _buildAssemblyList As List(Of BuildAssembly))
        Try
            ' gCancel is read only here, so a cancel raised while this node is being parsed does
            ' not stop it.
            If gCancel Then Exit Sub
            ' A null node leaves the list unchanged and logs nothing.
            If BuildAssemblyRet Is Nothing Then Exit Sub
            Dim _buildassembly As New BuildAssembly

            With _buildassembly
                ' A missing element leaves the property as New BuildAssembly set it. TxnID must be
                ' read before the component loop because each line copies it as PARENT_IDKEY.
                If BuildAssemblyRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = BuildAssemblyRet.SelectSingleNode("./TxnID").InnerText
                ' If the date conversion throws, control goes to the Catch and the whole assembly
                ' is dropped, not just this field.
                If BuildAssemblyRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = Module_SDKCore.DateTimeFromQBToDB(BuildAssemblyRet.SelectSingleNode("./TimeCreated").InnerText)
                If BuildAssemblyRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = Module_SDKCore.DateTimeFromQBToDB(BuildAssemblyRet.SelectSingleNode("./TimeModified").InnerText)
                If BuildAssemblyRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BuildAssemblyRet.SelectSingleNode("./EditSequence").InnerText
                If BuildAssemblyRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = BuildAssemblyRet.SelectSingleNode("./TxnNumber").InnerText
                ' Reference blocks need the wrapper element first; a wrapper with neither ListID
                ' nor FullName leaves both properties unset.
                If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID") IsNot Nothing Then .ItemInvAssemblyRef_ListID = BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName") IsNot Nothing Then .ItemInvAssemblyRef_FullName = BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = BuildAssemblyRet.SelectSingleNode("./SerialNumber").InnerText
                If BuildAssemblyRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = BuildAssemblyRet.SelectSingleNode("./LotNumber").InnerText
                If BuildAssemblyRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = Module_SDKCore.DateTimeFromQBToDB(BuildAssemblyRet.SelectSingleNode("./TxnDate").InnerText)
                If BuildAssemblyRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = BuildAssemblyRet.SelectSingleNode("./RefNumber").InnerText
                If BuildAssemblyRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = BuildAssemblyRet.SelectSingleNode("./Memo").InnerText
                ' IsPending and the quantity fields get the raw InnerText; any change to another
                ' property type happens on assignment, and a failure there discards the record
                ' through the Catch.
                If BuildAssemblyRet.SelectSingleNode("./IsPending") IsNot Nothing Then .IsPending = BuildAssemblyRet.SelectSingleNode("./IsPending").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityToBuild") IsNot Nothing Then .QuantityToBuild = BuildAssemblyRet.SelectSingleNode("./QuantityToBuild").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityCanBuild") IsNot Nothing Then .QuantityCanBuild = BuildAssemblyRet.SelectSingleNode("./QuantityCanBuild").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = BuildAssemblyRet.SelectSingleNode("./QuantityOnHand").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder") IsNot Nothing Then .QuantityOnSalesOrder = BuildAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder").InnerText
                'metadata
                If BuildAssemblyRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = BuildAssemblyRet.SelectSingleNode("./ExternalGUID").InnerText

                ' ComponentItemLineRet
                Dim dNodeList As XmlNodeList = BuildAssemblyRet.SelectNodes("./ComponentItemLineRet")
                ' When there are no ComponentItemLineRet children, the list is empty and the loop
                ' runs zero times, so componentItemLineRetList stays as constructed.
                If dNodeList IsNot Nothing Then
                    Dim dNode As XmlNode
                    Dim _subCount As Integer = 0
                    Dim _subDBObject As ComponentItemLineRet
                    For _subCount = 0 To dNodeList.Count - 1
                        ' A new object is made on every pass so that no line keeps values left
                        ' over from the previous one.
                        _subDBObject = New ComponentItemLineRet
                        dNode = dNodeList.Item(_subCount)
                        With _subDBObject
                            If dNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If dNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = dNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If dNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = dNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If dNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If dNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = dNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If dNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = dNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If dNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If dNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = dNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If dNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = dNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            If dNode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = dNode.SelectSingleNode("./Desc").InnerText
                            If dNode.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = dNode.SelectSingleNode("./QuantityOnHand").InnerText
                            If dNode.SelectSingleNode("./QuantityNeeded") IsNot Nothing Then .QuantityNeeded = dNode.SelectSingleNode("./QuantityNeeded").InnerText
                            If dNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = dNode.SelectSingleNode("./SerialNumber").InnerText
                            If dNode.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = dNode.SelectSingleNode("./LotNumber").InnerText

                        End With
                        ' If the parent had no TxnID element, each line gets whatever default
                        ' TxnID the parent was constructed with.
                        _subDBObject.PARENT_IDKEY = _buildassembly.TxnID
                        ' SeqNum is one-based and follows document order. For example, the third
                        ' ComponentItemLineRet has _subCount 2 and gets SeqNum 3.
                        _subDBObject.SeqNum = _subCount + 1
                        _buildassembly.componentItemLineRetList.Add(_subDBObject)
                    Next
                End If

            End With
            ' Adding only after every field and line has been read means a failure anywhere leaves
            ' no half-built assembly in the list. Component lines added before the failure are
            ' discarded with it.
            _buildAssemblyList.Add(_buildassembly)
        Catch ex As Exception
            ' The exception is logged and then recorded through NewError under TableNameQB with
            ' this method's name. It is not rethrown, so a caller looping over many nodes carries
            ' on with the next one.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkBuildAssemblyRet", ex.Message, "")
        End Try
    End Sub
#End Region
End Class
