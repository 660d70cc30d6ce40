' Handles custom-field (DataExt) content for requests built on the shared gXmlBuilder, plus a few
' related data helpers. CustomFieldsListMaker fills gCustomFieldList with fifteen slots. The
' Build* methods turn one slot's value and its position into DataExt elements. They take the field
' name from the value itself when gPrintCustomFieldName is set, and from gDataExtDef otherwise.
' The four SetLSDataFieldListID* methods run the same LSData update for each database kind, using
' module-level command and connection fields. CheckItemType sends its own item query to classify
' an item, and FilterField cleans text before it goes into a request.
Imports System.Data.OleDb
Imports SDKDB10
Imports System.Xml
Imports Enumerations
Imports IxlaTra
Partial Module Module_SDKCore


#Region "Functions for setting data"
    ''' <summary>
    ''' Sets LSData to "TBR" on the SQL Server row whose ListID matches, using the module-level
    ''' commandSQL and oConnSQL. The table name is put into the SQL text itself, because only values
    ''' can be parameters, so the caller's string alone picks the table.
    ''' </summary>
    Private Sub SetLSDataFieldListIDSql(_tableName As String, _ListID As String)
        Try

            ' "check" and "transaction" are reserved words in T-SQL, so they are bracketed; any
            ' other name is used exactly as given.
            If _tableName = "check" Then _tableName = "[check]"
            If _tableName = "transaction" Then _tableName = "[transaction]"

            Dim sql As String = "UPDATE " + _tableName + " Set LSData=@LSData WHERE ListID=@ListID"
            commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", "TBR")
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            ' This needs oConnSQL to be open already. A ListID that matches no row updates nothing
            ' and raises no error.
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            ' Any failure is logged and recorded instead of being thrown. If the message mentions
            ' "Connection", gConnectionOpen is also cleared, so shared state shows the link as
            ' down.
            glog.LogEntry(gError, ex.Message + ". SetLSDataFieldListIDSql", gMyName)
            NewError("ModuleDLL", "SetLSDataFieldListIDSql", ex.Message)
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Same LSData update as the SQL Server version, but through commandOracle and oConnOracle,
    ''' with Oracle's colon-prefixed bind names.
    ''' </summary>
    Private Sub SetLSDataFieldListIDOracle(_tableName As String, _ListID As String)
        Try

            ' For Oracle, "check" is mapped to the table "checks" instead of being quoted.
            ' "transaction" passes through unchanged.
            If _tableName = "check" Then _tableName = "checks"
            Dim sql As String = "UPDATE " + _tableName + " Set LSData=:LSData WHERE ListID=:ListID"
            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sql, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                ' ODP.NET binds parameters by position unless told otherwise, so LSData must stay
                ' first and ListID second, matching the placeholders.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", "TBR"))
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _ListID))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". SetLSDataFieldListIDOracle", gMyName)
            NewError("ModuleDLL", "SetLSDataFieldListIDOracle", ex.Message)
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' MySQL version of the LSData update. Three reserved names are wrapped in backticks and other
    ''' names pass through.
    ''' </summary>
    Private Sub SetLSDataFieldListIDMySql(_tableNameDB As String, _ListID As String)

        Try
            Dim tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "`" + _tableNameDB + "`"
            Else
                tableName = _tableNameDB
            End If
            ' The "TBR" marker and the ListID both go in as parameters; only the table name is
            ' part of the SQL text.
            Dim sql As String = "UPDATE " + tableName + " Set LSData=@LSData  WHERE ListID=@ListID"
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sql, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", "TBR")
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". SetLSDataFieldListIDMySql", gMyName)
            NewError("ModuleDLL", "SetLSDataFieldListIDMySql", ex.Message)
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Access version of the LSData update, run through OleDb on oConnAccess. The same three
    ''' reserved names are bracketed.
    ''' </summary>
    Private Sub SetLSDataFieldListIDAccess(_tableNameDB As String, _ListID As String)
        Try

            Dim tableName As String = ""
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" + _tableNameDB + "]"
            Else
                tableName = _tableNameDB
            End If
            Dim sql As String = "UPDATE " + tableName + " Set LSData=@LSData WHERE ListID=@ListID"
            commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Clear()
                ' OleDb ignores parameter names and binds by order. These two calls must stay in
                ' the same order as @LSData and @ListID appear in the SQL.
                .Parameters.AddWithValue("@LSData", "TBR")
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". SetLSDataFieldListIDAccess", gMyName)
            NewError("ModuleDLL", "SetLSDataFieldListIDAccess", ex.Message)
            If ex.Message.Contains("Connection") Then
                gConnectionOpen = False
            End If
        End Try
    End Sub
#End Region

#Region "Build Add Mod DataExt"
    ''' <summary>
    ''' Writes one complete DataExt aggregate for an add request's transaction line and returns
    ''' True. It returns False, writing nothing, when no usable name and value can be found.
    ''' </summary>
    Public Function BuildDataExtAddLineRet(_customField As String, _tableName As String, _customFieldPosition As Integer) As Boolean
        'for use in txn lines, used in AddLineRet Case 
        'build the data ext part for the Add Request
        Dim CFname As String = "", CFvalue As String = ""
        ' "Null" is the marker CustomFieldsListMaker stores for an empty slot, so unused slots are
        ' skipped here.
        If _customField = "" Or _customField = "Null" Then
            Return False
        End If
        ' In this mode the value carries its own name: "Color: Red" gives name "Color" and value
        ' "Red". "A:B:C" keeps only "A" and "B". A value with no colon leaves the name empty, so
        ' the check below returns False.
        If gPrintCustomFieldName = True Then
            If _customField.Contains(":") Then
                Dim arDataExt As String() = Split(Trim(_customField), ":")
                CFname = Trim(arDataExt(0))
                If (arDataExt.Length > 1) Then
                    CFvalue = Trim(arDataExt(1))
                End If
                ' Here both parts must be present; "Color:" is rejected.
                If CFname = "" Or CFvalue = "" Then
                    Return False
                End If
            End If
        Else
            'Get Existing Data Ext Names for List Item
            ' The caller gives the field's 1-based position in gCustomFieldList, so two fields
            ' with the same value each keep their own name.
            CFname = gDataExtDef.GetCustomFieldNameByPosition(_customFieldPosition, _tableName)
            CFvalue = _customField
        End If
        ' This also catches a position that gDataExtDef has no name for under _tableName.
        If CFname = "" Then
            Return False
        End If
        ' The DataExt aggregate is opened and closed here. The Mod builders below write only child
        ' elements into an aggregate the caller has open.
        With gXmlBuilder
            .OpenAggregateOnly("DataExt")
            .CreateElement("OwnerID", 0)
            .CreateElement("DataExtName", CFname)
            .CreateElement("DataExtValue", CFvalue)
            .EndAggregate("DataExt")
        End With
        Return True
    End Function
    ''' <summary>
    ''' Writes the DataExt child elements for modifying a transaction line. It returns nothing, so
    ''' the caller cannot tell whether anything was written. The name rules match
    ''' BuildDataExtAddLineRet, except that the name is looked up under TxnDataExtType.
    ''' </summary>
    Public Sub BuildDataExtModLineRet(_customField As String, TxnDataExtType As String, TxnID As String, TxnLineID As String, _customFieldPosition As Integer)
        'for use in txn lines, used in ModLine Case 
        'build the data ext part for the Mod Request
        Try

            Dim CFname As String = "", CFvalue As String = ""
            If _customField = "" Or _customField = "Null" Then
                Exit Sub
            End If
            If gPrintCustomFieldName = True Then
                ' A value with no colon leaves CFname empty, and the sub exits at the check below
                ' without writing.
                If _customField.Contains(":") Then
                    Dim arDataExt As String() = Split(Trim(_customField), ":")
                    CFname = Trim(arDataExt(0))
                    If (arDataExt.Length > 1) Then
                        CFvalue = Trim(arDataExt(1))
                    End If
                    If CFname = "" Or CFvalue = "" Then
                        Exit Sub
                    End If
                End If
            Else
                'Get Existing Data Ext Names for List Item
                ' The caller gives the field's 1-based position in gCustomFieldList, so two fields
                ' with the same value each keep their own name.
                CFname = gDataExtDef.GetCustomFieldNameByPosition(_customFieldPosition, TxnDataExtType)
                CFvalue = _customField
            End If

            If CFname = "" Then
                Exit Sub
            End If

            ' These elements go, in this order, into whatever aggregate the caller opened on
            ' gXmlBuilder. The caller must also close it. TxnID and TxnLineID are written even
            ' when empty.
            With gXmlBuilder
                .CreateElement("OwnerID", 0)
                .CreateElement("DataExtName", CFname)
                .CreateElement("TxnDataExtType", TxnDataExtType)
                .CreateElement("TxnID", TxnID)
                .CreateElement("TxnLineID", TxnLineID)
                .CreateElement("DataExtValue", CFvalue)
            End With
        Catch ex As Exception
            ' Errors are logged and recorded, not thrown. Elements written before the failure stay
            ' in gXmlBuilder.
            glog.LogEntry(gError, ex.Message + ". Method: BuildDataExtModLineRet", gMyName)
            NewError("ModuleDLL", "BuildDataExtModLineRet", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes DataExt child elements for a list or transaction mod request and returns True once
    ''' they are written. Unlike the line builders, it does not reject an empty or "Null" value up
    ''' front; such a value can still produce a request that clears the field.
    ''' </summary>
    Public Function BuildDataExtMod(_customField As String, _customFieldPosition As Integer,
                                    Optional ListDataExtType As String = "", Optional ListID As String = "", Optional FullName As String = "",
                                    Optional TxnDataExtType As String = "", Optional TxnID As String = "", Optional TxnLineID As String = "") As Boolean

        'build the data ext part for the Mod Request
        Try
            Dim CFName As String = "", CFvalue As String = ""
            ' In name-in-value mode, a value with no colon leaves CFName empty and returns False.
            ' "Color:" is accepted with an empty value, which later drops the DataExtValue
            ' element.
            If gPrintCustomFieldName = True Then
                If _customField.Contains(":") Then
                    Dim arDataExt As String() = Split(Trim(_customField), ":")
                    CFName = Trim(arDataExt(0))
                    If (arDataExt.Length > 1) Then
                        CFvalue = Trim(arDataExt(1))
                    End If
                End If
            Else
                'Get Existing Data Ext Names for List Item
                Dim i As Long = _customFieldPosition
                Dim recType As String = ""
                ' ListDataExtType wins over TxnDataExtType. If neither is given, the function
                ' returns False before anything is written.
                If ListDataExtType <> "" Then
                    recType = ListDataExtType
                Else
                    If TxnDataExtType <> "" Then
                        recType = TxnDataExtType
                    Else
                        Return False
                    End If
                End If
                ' Transaction lines take their field names from the "Item" definitions, not the
                ' transaction type. For example, position 2 with TxnDataExtType "Invoice" and a
                ' TxnLineID reads the name of Item field 2.
                If TxnLineID <> "" Then
                    CFName = gDataExtDef.GetCustomFieldNameByPosition(i, "Item")
                Else
                    CFName = gDataExtDef.GetCustomFieldNameByPosition(i, recType)
                End If
                CFvalue = _customField
            End If

            If CFName = "" Then
                Return False
            End If
            ' A "Null" slot becomes an empty value. The DataExtValue element is then left out
            ' entirely, so the request carries only the name and the owner reference.
            If CFvalue = "Null" Then
                CFvalue = ""
            End If
            With gXmlBuilder
                .CreateElement("OwnerID", 0)
                .CreateElement("DataExtName", CFName)
                ' The list reference is written when ListDataExtType is set. The transaction
                ' reference is written only otherwise, so a caller passing both gets only the list
                ' form.
                If ListDataExtType <> "" Then
                    .CreateElement("ListDataExtType", ListDataExtType)
                    .OpenAggregateOnly("ListObjRef", "", "", "")
                    ' ListID is preferred over FullName. If both are empty, an empty ListObjRef is
                    ' still written.
                    If ListID <> "" Then
                        .CreateElement("ListID", ListID)
                    Else
                        If FullName <> "" Then
                            .CreateElement("FullName", FullName)
                        End If
                    End If
                    .EndAggregate("ListObjRef")
                ElseIf TxnDataExtType <> "" Then
                    .CreateElement("TxnDataExtType", TxnDataExtType)
                    ' TxnID is written even when empty. TxnLineID appears only for a line-level
                    ' field.
                    .CreateElement("TxnID", TxnID)
                    If TxnLineID <> "" Then
                        .CreateElement("TxnLineID", TxnLineID)
                    End If
                End If
                If CFvalue <> "" Then
                    .CreateElement("DataExtValue", CFvalue)
                End If
            End With
            ' True means elements were written. It does not mean the value was non-empty.
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildDataExtMod", gMyName)
            NewError("ModuleDLL", "BuildDataExtMod", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes DataExt child elements for an add request. Its lookup and output rules match
    ''' BuildDataExtMod, except that empty and "Null" values are rejected before anything else
    ''' happens.
    ''' </summary>
    Public Function BuildDataExtAdd(ByVal _customField As String, _customFieldPosition As Integer,
                                    Optional ListDataExtType As String = "", Optional ListID As String = "", Optional FullName As String = "",
                                    Optional TxnDataExtType As String = "", Optional TxnID As String = "", Optional TxnLineID As String = "") As Boolean

        'build the data ext part for the Request
        Try
            ' Because of this early exit, "Null" can only reach the check further down in
            ' name-in-value mode. For example, "Color:Null" gives an empty value and no
            ' DataExtValue element.
            If _customField = "" Or _customField = "Null" Then
                Return False
            End If
            Dim CFname As String = "", CFvalue As String = ""
            If gPrintCustomFieldName = True Then
                If _customField.Contains(":") Then
                    Dim arDataExt As String() = Split(Trim(_customField), ":")
                    CFname = Trim(arDataExt(0))
                    If (arDataExt.Length > 1) Then
                        CFvalue = Trim(arDataExt(1))
                    End If
                End If
            Else
                'Get Existing Data Ext Names for List Type
                Dim i As Long = _customFieldPosition
                ' The record type picks the definitions used for the name lookup. Without a list
                ' or transaction type, nothing can be looked up, so the function returns False.
                Dim recType As String = ""
                If ListDataExtType <> "" Then
                    recType = ListDataExtType
                Else
                    If TxnDataExtType <> "" Then
                        recType = TxnDataExtType
                    Else
                        Return False
                    End If
                End If
                ' As in BuildDataExtMod, a line-level field is named from the "Item" definitions
                ' at the same position.
                If TxnLineID <> "" Then
                    CFname = gDataExtDef.GetCustomFieldNameByPosition(i, "Item")
                Else
                    CFname = gDataExtDef.GetCustomFieldNameByPosition(i, recType)
                End If
                CFvalue = _customField
            End If

            If CFname = "" Then
                Return False
            End If
            If CFvalue = "Null" Then
                CFvalue = ""
            End If

            ' Only child elements are written; the caller owns the enclosing aggregate and its
            ' close. The order is OwnerID, DataExtName, the owner reference, then the optional
            ' value.
            With gXmlBuilder
                .CreateElement("OwnerID", 0)
                .CreateElement("DataExtName", CFname)
                If ListDataExtType <> "" Then
                    .CreateElement("ListDataExtType", ListDataExtType)
                    .OpenAggregateOnly("ListObjRef", "", "", "")
                    If ListID <> "" Then
                        .CreateElement("ListID", ListID)
                    Else
                        If FullName <> "" Then
                            .CreateElement("FullName", FullName)
                        End If
                    End If
                    .EndAggregate("ListObjRef")
                ElseIf TxnDataExtType <> "" Then
                    .CreateElement("TxnDataExtType", TxnDataExtType)
                    .CreateElement("TxnID", TxnID)
                    If TxnLineID <> "" Then
                        .CreateElement("TxnLineID", TxnLineID)
                    End If
                End If
                If CFvalue <> "" Then
                    .CreateElement("DataExtValue", CFvalue)
                End If
            End With
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildDataExtAdd", gMyName)
            NewError("ModuleDLL", "BuildDataExtAdd", ex.Message)
            Return False
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Replaces gCustomFieldList with a new list of exactly fifteen entries. Slot N holds
    ''' CustomFieldN, or "Null" when that argument is empty. The global list itself is returned, so
    ''' the caller's changes to it affect every later lookup by position.
    ''' </summary>
    Public Function CustomFieldsListMaker(Optional CustomField1 As String = "", Optional CustomField2 As String = "",
                                          Optional CustomField3 As String = "", Optional CustomField4 As String = "",
                                          Optional CustomField5 As String = "", Optional CustomField6 As String = "",
                                          Optional CustomField7 As String = "", Optional CustomField8 As String = "",
                                          Optional CustomField9 As String = "", Optional CustomField10 As String = "",
                                          Optional CustomField11 As String = "", Optional CustomField12 As String = "",
                                          Optional CustomField13 As String = "", Optional CustomField14 As String = "",
                                          Optional CustomField15 As String = "") As List(Of String)
        'CustomFieldsListMaker

        gCustomFieldList = New List(Of String)()
        Try


            ' Empty slots get "Null" instead of being dropped, so each field keeps its position.
            ' For example, leaving CustomField2 empty still puts CustomField3 at position 3.
            If CustomField1 <> "" Then
                gCustomFieldList.Add(CustomField1)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField2 <> "" Then
                gCustomFieldList.Add(CustomField2)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField3 <> "" Then
                gCustomFieldList.Add(CustomField3)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField4 <> "" Then
                gCustomFieldList.Add(CustomField4)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField5 <> "" Then
                gCustomFieldList.Add(CustomField5)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField6 <> "" Then
                gCustomFieldList.Add(CustomField6)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField7 <> "" Then
                gCustomFieldList.Add(CustomField7)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField8 <> "" Then
                gCustomFieldList.Add(CustomField8)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField9 <> "" Then
                gCustomFieldList.Add(CustomField9)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField10 <> "" Then
                gCustomFieldList.Add(CustomField10)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField11 <> "" Then
                gCustomFieldList.Add(CustomField11)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField12 <> "" Then
                gCustomFieldList.Add(CustomField12)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField13 <> "" Then
                gCustomFieldList.Add(CustomField13)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField14 <> "" Then
                gCustomFieldList.Add(CustomField14)
            Else
                gCustomFieldList.Add("Null")
            End If
            If CustomField15 <> "" Then
                gCustomFieldList.Add(CustomField15)
            Else
                gCustomFieldList.Add("Null")
            End If
            Return gCustomFieldList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CustomFieldsListMaker", gMyName)
            NewError("ModuleDLL", "CustomFieldsListMaker", ex.Message)
            ' If an exception occurs, the global list is returned as filled so far and may hold
            ' fewer than fifteen entries.
            Return gCustomFieldList
        End Try

    End Function

    ''' <summary>
    ''' Follows the same fifteen-slot, "Null"-for-empty rule as CustomFieldsListMaker. It builds a
    ''' new local list and leaves gCustomFieldList untouched.
    ''' </summary>
    Public Function CustomFieldsListCopier(Optional CustomField1 As String = "", Optional CustomField2 As String = "",
                                          Optional CustomField3 As String = "", Optional CustomField4 As String = "",
                                          Optional CustomField5 As String = "", Optional CustomField6 As String = "",
                                          Optional CustomField7 As String = "", Optional CustomField8 As String = "",
                                          Optional CustomField9 As String = "", Optional CustomField10 As String = "",
                                          Optional CustomField11 As String = "", Optional CustomField12 As String = "",
                                          Optional CustomField13 As String = "", Optional CustomField14 As String = "",
                                          Optional CustomField15 As String = "") As List(Of String)
        'CustomFieldsListCopier

        Dim CustomFieldList As New List(Of String)()
        Try


            ' Keeping the "Null" placeholder makes positions line up with the lists
            ' CustomFieldsListMaker builds.
            If CustomField1 <> "" Then
                CustomFieldList.Add(CustomField1)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField2 <> "" Then
                CustomFieldList.Add(CustomField2)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField3 <> "" Then
                CustomFieldList.Add(CustomField3)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField4 <> "" Then
                CustomFieldList.Add(CustomField4)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField5 <> "" Then
                CustomFieldList.Add(CustomField5)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField6 <> "" Then
                CustomFieldList.Add(CustomField6)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField7 <> "" Then
                CustomFieldList.Add(CustomField7)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField8 <> "" Then
                CustomFieldList.Add(CustomField8)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField9 <> "" Then
                CustomFieldList.Add(CustomField9)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField10 <> "" Then
                CustomFieldList.Add(CustomField10)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField11 <> "" Then
                CustomFieldList.Add(CustomField11)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField12 <> "" Then
                CustomFieldList.Add(CustomField12)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField13 <> "" Then
                CustomFieldList.Add(CustomField13)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField14 <> "" Then
                CustomFieldList.Add(CustomField14)
            Else
                CustomFieldList.Add("Null")
            End If
            If CustomField15 <> "" Then
                CustomFieldList.Add(CustomField15)
            Else
                CustomFieldList.Add("Null")
            End If
            Return CustomFieldList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CustomFieldsListCopier", gMyName)
            NewError("ModuleDLL", "CustomFieldsListCopier", ex.Message)
            Return CustomFieldList
        End Try
    End Function

    ''' <summary>
    ''' Sends an ItemQueryRq through a private XMLBLDR, so the shared gXmlBuilder is not disturbed.
    ''' It then reports whether the returned item is a sales tax, discount or subtotal item.
    ''' </summary>
    Public Function CheckItemType(Optional _ListID As String = "", Optional _FullName As String = "") As qbTableName
        'Use qb to find item type
        Try
            ' Without a key no request is sent.
            If _ListID = "" And _FullName = "" Then
                Return qbTableName.None
            End If
            Dim d As New XMLBLDR
            Dim requestXml As String = ""
            With d
                .NewClear()
                .OpenAggregateOnly("ItemQueryRq")
                ' A ListID is preferred. FullName is used only when no ListID is given.
                If _ListID <> "" Then
                    .CreateElement("ListID", _ListID)
                ElseIf _FullName <> "" Then
                    .CreateElement("FullName", _FullName)
                End If
                .EndAggregate("ItemQueryRq")
                ' NewSendRequest returns the response XML as text, which is parsed below.
                requestXml = .NewSendRequest()
            End With
            Dim doc As New XmlDocument
            doc.LoadXml(requestXml)
            Dim lRet As XmlNodeList = doc.GetElementsByTagName("ItemQueryRs")
            ' Only the first ItemQueryRs is read. A response without one falls through to None.
            If lRet.Count > 0 Then
                Dim lnode As XmlNode = lRet.Item(0)
                Dim ItemSalesTaxes As New ItemSalesTaxes
                Dim ItemSalesTaxList As New List(Of ItemSalesTax)
                'Get SalesTax List
                Dim ItemSalesTaxList1 = lnode.SelectNodes("//ItemSalesTaxRet")
                ' Types are checked in this order: sales tax, discount, subtotal. Any other item
                ' type gives None.
                If ItemSalesTaxList1.Count > 0 Then
                    Return qbTableName.ItemSalesTax
                End If
                ' The "//" paths search from the document root, not only under lnode.
                Dim ItemDiscountList1 = lnode.SelectNodes("//ItemDiscountRet")
                If ItemDiscountList1.Count > 0 Then
                    Return qbTableName.ItemDiscount
                End If
                Dim ItemSubtotalList1 = lnode.SelectNodes("//ItemSubtotalRet")
                If ItemSubtotalList1.Count > 0 Then
                    Return qbTableName.ItemSubtotal
                End If
            End If
            Return qbTableName.None
        Catch ex As Exception
            ' None is also returned when the request or the parsing fails, so it does not prove
            ' the item is of some other type.
            glog.LogEntry(gError, ex.Message + ". Method: CheckItemType", gMyName)
            NewError("ModuleDLL", "CheckItemType", ex.Message)
            Return qbTableName.None
        End Try
    End Function

    ''' <summary>
    ''' Returns the text with three single-byte characters turned into apostrophes. Each character
    ''' the system ANSI code page cannot represent becomes a space. The output has the same length
    ''' as the input.
    ''' </summary>
    Public Function FilterField(ByVal s As String) As String
        'Remove characters from string that can cause the QB sdk to Error
        'Use, filtered_field = FilterField(unfiltered_field)
        Try
            Dim r As String
            Dim c As Integer

            ' Chr maps these codes through the current ANSI code page, so the characters replaced
            ' depend on that code page.
            Dim normalizedText As String = Replace(s, Chr(146), "'")
            normalizedText = Replace(normalizedText, Chr(145), "'")
            normalizedText = Replace(normalizedText, Chr(180), "'")
            s = normalizedText
            r = ""
            For c = 1 To Len(s)
                ' Asc converts to the ANSI code page and yields 63 for any character it cannot
                ' represent, while AscW gives the real UTF-16 value. A genuine "?" passes both
                ' tests and is kept. Any other character whose Asc is 63 is unmappable and becomes
                ' a space, so "a?b" stays "a?b".
                If Asc(Mid(s, c, 1)) = 63 Then '63= question mark ?
                    If AscW(Mid(s, c, 1)) = 63 Then  '63= question mark ?
                        'keep the character
                        r = r & "?"
                    Else
                        'Reject the character and insert a space
                        r = r & " "
                    End If
                Else
                    ' A keeper!
                    r = r & Mid(s, c, 1)
                End If
            Next
            Return r
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: FilterField", gMyName)
            NewError("ModuleDLL", "FilterField", ex.Message)
            Exit Function
        End Try
    End Function

End Module
