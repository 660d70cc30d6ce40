''' <summary>
''' Holds one fixed-asset item as plain strings, fills them from a database row, checks that the
''' fields an add or a modify request needs are present, and writes the matching XML elements into
''' the shared gXmlBuilder. SetDataFromDB turns each null column into an empty string, and the check
''' and build methods all treat an empty string as "not supplied". Each check method returns the
''' joined messages for every missing field, so an empty result means the record passed. The build
''' methods write only the inner elements, in a fixed order, and never an enclosing request element.
''' Every method catches its own errors, logs them through glog and NewError under the key in
''' gIDKEYUpdating, and does not rethrow.
''' </summary>
Public Class ItemFixedAsset
    ''' <summary>
    ''' Empty until loaded; CheckBeforeSend_ModRq rejects a blank value, and BuildXml_ModRq writes
    ''' it as the first element.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Sent together with ListID on modify and required by CheckBeforeSend_ModRq; the value is
    ''' passed through exactly as loaded.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' AssignEvenIfUsed and AllowOverride are kept as text and converted by QBFormatBoolean only
    ''' when written inside the BarCode aggregate.
    ''' </summary>
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    Public IsActive As String = ""
    ''' <summary>
    ''' The add-check message offers New and Old as the allowed values, but no method here checks
    ''' the text against them.
    ''' </summary>
    Public AcquiredAs As String = ""
    Public PurchaseDesc As String = ""
    ''' <summary>
    ''' When both ClassRef fields are set, only the ListID is written and the FullName is dropped.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public PurchaseDate As String = ""
    ''' <summary>
    ''' Parsed with Decimal.Parse when written, so it must hold numeric text in the current culture
    ''' or the build method fails.
    ''' </summary>
    Public PurchaseCost As String = ""
    Public VendorOrPayeeName As String = ""
    Public AssetAccountRef_ListID As String = ""
    Public AssetAccountRef_FullName As String = ""
    Public AssetDesc As String = ""
    ''' <summary>
    ''' The four sales-info fields are written only as a group; see the FixedAssetSalesInfo block in
    ''' the build methods.
    ''' </summary>
    Public FixedAssetSalesInfo_SalesDesc As String = ""
    Public FixedAssetSalesInfo_SalesDate As String = ""
    Public FixedAssetSalesInfo_SalesPrice As String = ""
    Public FixedAssetSalesInfo_SalesExpense As String = ""
    Public Location As String = ""
    Public PONumber As String = ""
    Public SerialNumber As String = ""
    Public WarrantyExpDate As String = ""
    Public Notes As String = ""
    Public AssetNumber As String = ""
    ''' <summary>
    ''' CostBasis and the two year-end values go through QBFormatDecimalTotal, whereas PurchaseCost
    ''' and SalesPrice go through QBFormatPrice.
    ''' </summary>
    Public CostBasis As String = ""
    Public YearEndAccumulatedDepreciation As String = ""
    Public YearEndBookValue As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    ''' <summary>
    ''' Written only by BuildXml_AddRq; the modify builder never sends it.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' Loaded from the row, but neither build method writes it.
    ''' </summary>
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case after loading; no method in this class reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound, so any object exposing Item by column name works. Every column below is
    ''' read unconditionally, so each must exist in the row. If a lookup throws, control jumps to
    ''' the Catch, and the fields not yet reached keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ListID")) Then
                ListID = ""
            Else
                ListID = dr.Item("ListID")
            End If
            ' Set straight after ListID so that every later error in this or the other methods is
            ' logged against this record. If reading ListID itself fails, the key from the
            ' previous record is still in place.
            gIDKEYUpdating = ListID
            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr.Item("TimeCreated")
            End If
            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If
            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If
            If IsDBNull(dr.Item("Name")) Then
                Name = ""
            Else
                Name = dr.Item("Name")
            End If
            If IsDBNull(dr.Item("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr.Item("BarCodeValue")
            End If
            If IsDBNull(dr.Item("AssignEvenIfUsed")) Then
                AssignEvenIfUsed = ""
            Else
                AssignEvenIfUsed = dr.Item("AssignEvenIfUsed")
            End If
            If IsDBNull(dr.Item("AllowOverride")) Then
                AllowOverride = ""
            Else
                AllowOverride = dr.Item("AllowOverride")
            End If
            If IsDBNull(dr.Item("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr.Item("IsActive")
            End If
            If IsDBNull(dr.Item("AcquiredAs")) Then
                AcquiredAs = ""
            Else
                AcquiredAs = dr.Item("AcquiredAs")
            End If
            If IsDBNull(dr.Item("PurchaseDesc")) Then
                PurchaseDesc = ""
            Else
                PurchaseDesc = dr.Item("PurchaseDesc")
            End If
            If IsDBNull(dr.Item("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr.Item("ClassRef_ListID")
            End If
            If IsDBNull(dr.Item("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr.Item("ClassRef_FullName")
            End If
            If IsDBNull(dr.Item("PurchaseDate")) Then
                PurchaseDate = ""
            Else
                PurchaseDate = dr.Item("PurchaseDate")
            End If
            If IsDBNull(dr.Item("PurchaseCost")) Then
                PurchaseCost = ""
            Else
                PurchaseCost = dr.Item("PurchaseCost")
            End If
            If IsDBNull(dr.Item("VendorOrPayeeName")) Then
                VendorOrPayeeName = ""
            Else
                VendorOrPayeeName = dr.Item("VendorOrPayeeName")
            End If
            If IsDBNull(dr.Item("AssetAccountRef_ListID")) Then
                AssetAccountRef_ListID = ""
            Else
                AssetAccountRef_ListID = dr.Item("AssetAccountRef_ListID")
            End If
            If IsDBNull(dr.Item("AssetAccountRef_FullName")) Then
                AssetAccountRef_FullName = ""
            Else
                AssetAccountRef_FullName = dr.Item("AssetAccountRef_FullName")
            End If
            If IsDBNull(dr.Item("FixedAssetSalesInfo_SalesDesc")) Then
                FixedAssetSalesInfo_SalesDesc = ""
            Else
                FixedAssetSalesInfo_SalesDesc = dr.Item("FixedAssetSalesInfo_SalesDesc")
            End If
            If IsDBNull(dr.Item("FixedAssetSalesInfo_SalesDate")) Then
                FixedAssetSalesInfo_SalesDate = ""
            Else
                FixedAssetSalesInfo_SalesDate = dr.Item("FixedAssetSalesInfo_SalesDate")
            End If
            If IsDBNull(dr.Item("FixedAssetSalesInfo_SalesPrice")) Then
                FixedAssetSalesInfo_SalesPrice = ""
            Else
                FixedAssetSalesInfo_SalesPrice = dr.Item("FixedAssetSalesInfo_SalesPrice")
            End If
            If IsDBNull(dr.Item("FixedAssetSalesInfo_SalesExpense")) Then
                FixedAssetSalesInfo_SalesExpense = ""
            Else
                FixedAssetSalesInfo_SalesExpense = dr.Item("FixedAssetSalesInfo_SalesExpense")
            End If
            If IsDBNull(dr.Item("AssetDesc")) Then
                AssetDesc = ""
            Else
                AssetDesc = dr.Item("AssetDesc")
            End If
            If IsDBNull(dr.Item("Location")) Then
                Location = ""
            Else
                Location = dr.Item("Location")
            End If
            If IsDBNull(dr.Item("PONumber")) Then
                PONumber = ""
            Else
                PONumber = dr.Item("PONumber")
            End If
            If IsDBNull(dr.Item("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = dr.Item("SerialNumber")
            End If
            If IsDBNull(dr.Item("WarrantyExpDate")) Then
                WarrantyExpDate = ""
            Else
                WarrantyExpDate = dr.Item("WarrantyExpDate")
            End If
            If IsDBNull(dr.Item("Notes")) Then
                Notes = ""
            Else
                Notes = dr.Item("Notes")
            End If
            If IsDBNull(dr.Item("AssetNumber")) Then
                AssetNumber = ""
            Else
                AssetNumber = dr.Item("AssetNumber")
            End If
            If IsDBNull(dr.Item("CostBasis")) Then
                CostBasis = ""
            Else
                CostBasis = dr.Item("CostBasis")
            End If
            If IsDBNull(dr.Item("YearEndAccumulatedDepreciation")) Then
                YearEndAccumulatedDepreciation = ""
            Else
                YearEndAccumulatedDepreciation = dr.Item("YearEndAccumulatedDepreciation")
            End If
            If IsDBNull(dr.Item("YearEndBookValue")) Then
                YearEndBookValue = ""
            Else
                YearEndBookValue = dr.Item("YearEndBookValue")
            End If
            If IsDBNull(dr.Item("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr.Item("CustomField1")
            End If
            If IsDBNull(dr.Item("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr.Item("CustomField2")
            End If
            If IsDBNull(dr.Item("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr.Item("CustomField3")
            End If
            If IsDBNull(dr.Item("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr.Item("CustomField4")
            End If
            If IsDBNull(dr.Item("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr.Item("CustomField5")
            End If
            If IsDBNull(dr.Item("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr.Item("CustomField6")
            End If
            If IsDBNull(dr.Item("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr.Item("CustomField7")
            End If
            If IsDBNull(dr.Item("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr.Item("CustomField8")
            End If
            If IsDBNull(dr.Item("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr.Item("CustomField9")
            End If
            If IsDBNull(dr.Item("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr.Item("CustomField10")
            End If
            If IsDBNull(dr.Item("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr.Item("CustomField11")
            End If
            If IsDBNull(dr.Item("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr.Item("CustomField12")
            End If
            If IsDBNull(dr.Item("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr.Item("CustomField13")
            End If
            If IsDBNull(dr.Item("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr.Item("CustomField14")
            End If
            If IsDBNull(dr.Item("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr.Item("CustomField15")
            End If
            If IsDBNull(dr.Item("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr.Item("ExternalGUID")
            End If

            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If


            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                ' Lower-cased on load, so a stored "Add" or "ADD" is kept as "add".
                Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            ' The error is logged and recorded but swallowed. The caller gets no signal and the
            ' object is left partly filled.
            glog.LogEntry(gError, ex.Message & ". " & "Method: SetDataFromDB. " & "ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Each missing item appends its own message with no separator, and every message is checked
    ''' independently. For example, a blank Name and a blank PurchaseDate yield both messages run
    ''' together, while a fully filled record returns "".
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim rtnstr As String = ""
            If Name = "" Then : rtnstr = rtnstr + "To add an ItemFixedAsset record, you need to enter a name." : End If
            If AcquiredAs = "" Then : rtnstr = rtnstr + "To add an ItemFixedAsset record, you need to enter an AcquiredAs. values: New, Old." : End If
            If PurchaseDesc = "" Then : rtnstr = rtnstr + "To add an ItemFixedAsset record, you need to enter a PurchaseDesc." : End If
            If PurchaseDate = "" Then : rtnstr = rtnstr + "To add an ItemFixedAsset record, you need to enter a PurchaseDate." : End If
            ' Either account reference is enough. A FullName alone passes even though the builder
            ' prefers ListID when both are present.
            If AssetAccountRef_ListID = "" And AssetAccountRef_FullName = "" Then : rtnstr = rtnstr + "To add an ItemFixedAsset record, you need to enter an AssetAccountRef ListID or FullName." : End If
            Return rtnstr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: CheckBeforeSend_AddRq. " & "ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' On an exception the message itself is returned, so any non-empty result, whether a
            ' validation or an error, means the record should not be sent.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Only the two identifiers are required for a modify, because the builder sends just the
    ''' fields that are non-empty. A record with ListID set but no EditSequence returns one message.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim rtnstr As String = ""
            If ListID = "" Then : rtnstr = rtnstr + "To update an ItemFixedAsset record, you have to provide a valid ListID." : End If
            If EditSequence = "" Then : rtnstr = rtnstr + "To update an ItemFixedAsset record, you have to provide a valid EditSequence." : End If

            Return rtnstr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. " & "ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the add check, the exception text is returned so the caller treats it as a
            ' failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to the shared gXmlBuilder and returns "" on success or the exception
    ''' message on failure. Elements written before a failure are not removed here, so the builder
    ''' may hold a partial body.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Not Name = "" Then : .CreateElement("Name", Name) : End If
                ' The BarCode aggregate is opened when any one of its three fields is set, and
                ' each child is then written only if it is non-empty.
                If Not BarCodeValue = "" Or Not AssignEvenIfUsed = "" Or Not AllowOverride = "" Then
                    .OpenAggregateOnly("BarCode")
                    If Not BarCodeValue = "" Then : .CreateElement("BarCodeValue", BarCodeValue) : End If
                    If Not AssignEvenIfUsed = "" Then : .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed)) : End If
                    If Not AllowOverride = "" Then : .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride)) : End If
                    .EndAggregate("BarCode")
                End If
                If Not IsActive = "" Then : .CreateElement("IsActive", .QBFormatBoolean(IsActive)) : End If
                ' The reference aggregate is opened if either field is set. Inside it, ListID
                ' takes precedence: with ListID "80000001" and FullName "Office" set, only ListID
                ' is written.
                If Not ClassRef_ListID = "" Or Not ClassRef_FullName = "" Then
                    .OpenAggregateOnly("ClassRef")
                    If Not ClassRef_ListID = "" Then : .CreateElement("ListID", ClassRef_ListID) : End If
                    If Not ClassRef_FullName = "" And ClassRef_ListID = "" Then : .CreateElement("FullName", ClassRef_FullName) : End If
                    .EndAggregate("ClassRef")
                End If
                If Not AcquiredAs = "" Then : .CreateElement("AcquiredAs", AcquiredAs) : End If
                If Not PurchaseDesc = "" Then : .CreateElement("PurchaseDesc", PurchaseDesc) : End If

                If Not PurchaseDate = "" Then
                    ' A date that QBFormatDate turns into "" is silently skipped rather than
                    ' reported, so a value it cannot format never reaches the XML.
                    If Not .QBFormatDate(PurchaseDate) = "" Then : .CreateElement("PurchaseDate", .QBFormatDate(PurchaseDate)) : End If
                End If
                ' Decimal.Parse throws on text such as "abc" or on an empty-looking value with
                ' spaces. The Catch then returns that message, and the elements already written
                ' stay in the builder.
                If Not PurchaseCost = "" Then : .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost))) : End If
                If Not VendorOrPayeeName = "" Then : .CreateElement("VendorOrPayeeName", VendorOrPayeeName) : End If
                ' Same ListID-over-FullName rule as ClassRef. CheckBeforeSend_AddRq guarantees at
                ' least one of them is present.
                If Not AssetAccountRef_ListID = "" Or Not AssetAccountRef_FullName = "" Then
                    .OpenAggregateOnly("AssetAccountRef")
                    If Not AssetAccountRef_ListID = "" Then : .CreateElement("ListID", AssetAccountRef_ListID) : End If
                    If Not AssetAccountRef_FullName = "" And AssetAccountRef_ListID = "" Then : .CreateElement("FullName", AssetAccountRef_FullName) : End If
                    .EndAggregate("AssetAccountRef")
                End If
                ' The group is written only when description, date and expense are all set, and
                ' SalesPrice stays optional inside it. With a date and price but no expense,
                ' nothing from the group is sent.
                If Not FixedAssetSalesInfo_SalesDesc = "" And Not FixedAssetSalesInfo_SalesDate = "" And Not FixedAssetSalesInfo_SalesExpense = "" Then
                    .OpenAggregateOnly("FixedAssetSalesInfo")
                    .CreateElement("SalesDesc", FixedAssetSalesInfo_SalesDesc)
                    ' Unlike PurchaseDate, SalesDate is written as stored without passing through
                    ' QBFormatDate, and SalesExpense is likewise written without any number
                    ' formatting.
                    .CreateElement("SalesDate", FixedAssetSalesInfo_SalesDate)
                    If Not FixedAssetSalesInfo_SalesPrice = "" Then : .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(FixedAssetSalesInfo_SalesPrice))) : End If
                    .CreateElement("SalesExpense", FixedAssetSalesInfo_SalesExpense)
                    .EndAggregate("FixedAssetSalesInfo")
                End If
                If Not AssetDesc = "" Then : .CreateElement("AssetDesc", AssetDesc) : End If
                If Not Location = "" Then : .CreateElement("Location", Location) : End If
                If Not PONumber = "" Then : .CreateElement("PONumber", PONumber) : End If
                If Not SerialNumber = "" Then : .CreateElement("SerialNumber", SerialNumber) : End If
                If Not WarrantyExpDate = "" Then
                    ' Same rule as PurchaseDate: an unformattable warranty date is dropped without
                    ' a message.
                    If Not .QBFormatDate(WarrantyExpDate) = "" Then : .CreateElement("WarrantyExpDate", .QBFormatDate(WarrantyExpDate)) : End If
                End If
                If Not Notes = "" Then : .CreateElement("Notes", Notes) : End If
                If Not AssetNumber = "" Then : .CreateElement("AssetNumber", AssetNumber) : End If
                ' A blank value is skipped before parsing; any non-blank text must parse as a
                ' Decimal or the build fails at this point.
                If Not CostBasis = "" Then : .CreateElement("CostBasis", .QBFormatDecimalTotal(Decimal.Parse(CostBasis))) : End If
                If Not YearEndAccumulatedDepreciation = "" Then : .CreateElement("YearEndAccumulatedDepreciation", .QBFormatDecimalTotal(Decimal.Parse(YearEndAccumulatedDepreciation))) : End If
                If Not YearEndBookValue = "" Then : .CreateElement("YearEndBookValue", .QBFormatDecimalTotal(Decimal.Parse(YearEndBookValue))) : End If
                ' Sent only on add, after all other fields, so it is the last element of the add
                ' body.
                If Not ExternalGUID = "" Then : .CreateElement("ExternalGUID", ExternalGUID) : End If

            End With

            ' Success is signalled by an empty string, matching the convention of the check
            ' methods.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXmlAddRq. " & "ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes ListID and EditSequence first, then the same optional fields in the same order and
    ''' with the same rules as BuildXml_AddRq, but omits ExternalGUID. Only non-empty fields are
    ''' sent, so clearing a value by passing an empty string is not possible through this method. It
    ''' returns "" on success or the exception message.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Skipped if blank rather than failing here; callers rely on CheckBeforeSend_ModRq
                ' to have rejected a record without ListID or EditSequence.
                If Not ListID = "" Then : .CreateElement("ListID", ListID) : End If
                If Not EditSequence = "" Then : .CreateElement("EditSequence", EditSequence) : End If
                If Not Name = "" Then : .CreateElement("Name", Name) : End If
                If Not BarCodeValue = "" Or Not AssignEvenIfUsed = "" Or Not AllowOverride = "" Then
                    .OpenAggregateOnly("BarCode")
                    If Not BarCodeValue = "" Then : .CreateElement("BarCodeValue", BarCodeValue) : End If
                    If Not AssignEvenIfUsed = "" Then : .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed)) : End If
                    If Not AllowOverride = "" Then : .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride)) : End If
                    .EndAggregate("BarCode")
                End If
                If Not IsActive = "" Then : .CreateElement("IsActive", .QBFormatBoolean(IsActive)) : End If
                If Not ClassRef_ListID = "" Or Not ClassRef_FullName = "" Then
                    .OpenAggregateOnly("ClassRef")
                    If Not ClassRef_ListID = "" Then : .CreateElement("ListID", ClassRef_ListID) : End If
                    If Not ClassRef_FullName = "" And ClassRef_ListID = "" Then : .CreateElement("FullName", ClassRef_FullName) : End If
                    .EndAggregate("ClassRef")
                End If
                If Not AcquiredAs = "" Then : .CreateElement("AcquiredAs", AcquiredAs) : End If
                If Not PurchaseDesc = "" Then : .CreateElement("PurchaseDesc", PurchaseDesc) : End If
                If Not PurchaseDate = "" Then
                    If Not .QBFormatDate(PurchaseDate) = "" Then : .CreateElement("PurchaseDate", .QBFormatDate(PurchaseDate)) : End If
                End If
                If Not PurchaseCost = "" Then : .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost))) : End If
                If Not VendorOrPayeeName = "" Then : .CreateElement("VendorOrPayeeName", VendorOrPayeeName) : End If
                If Not AssetAccountRef_ListID = "" Or Not AssetAccountRef_FullName = "" Then
                    .OpenAggregateOnly("AssetAccountRef")
                    If Not AssetAccountRef_ListID = "" Then : .CreateElement("ListID", AssetAccountRef_ListID) : End If
                    If Not AssetAccountRef_FullName = "" And AssetAccountRef_ListID = "" Then : .CreateElement("FullName", AssetAccountRef_FullName) : End If
                    .EndAggregate("AssetAccountRef")
                End If
                ' Same all-three condition as on add; a partial set of sales info is silently left
                ' out of the modify.
                If Not FixedAssetSalesInfo_SalesDesc = "" And Not FixedAssetSalesInfo_SalesDate = "" And Not FixedAssetSalesInfo_SalesExpense = "" Then
                    .OpenAggregateOnly("FixedAssetSalesInfo")
                    .CreateElement("SalesDesc", FixedAssetSalesInfo_SalesDesc)
                    .CreateElement("SalesDate", FixedAssetSalesInfo_SalesDate)
                    If Not FixedAssetSalesInfo_SalesPrice = "" Then : .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(FixedAssetSalesInfo_SalesPrice))) : End If
                    .CreateElement("SalesExpense", FixedAssetSalesInfo_SalesExpense)
                    .EndAggregate("FixedAssetSalesInfo")
                End If
                If Not AssetDesc = "" Then : .CreateElement("AssetDesc", AssetDesc) : End If
                If Not Location = "" Then : .CreateElement("Location", Location) : End If
                If Not PONumber = "" Then : .CreateElement("PONumber", PONumber) : End If
                If Not SerialNumber = "" Then : .CreateElement("SerialNumber", SerialNumber) : End If
                If Not WarrantyExpDate = "" Then
                    If Not .QBFormatDate(WarrantyExpDate) = "" Then : .CreateElement("WarrantyExpDate", .QBFormatDate(WarrantyExpDate)) : End If
                End If
                If Not Notes = "" Then : .CreateElement("Notes", Notes) : End If
                If Not AssetNumber = "" Then : .CreateElement("AssetNumber", AssetNumber) : End If
                ' Parsing failures here abort the rest of the body, so the year-end values after a
                ' bad CostBasis are not written either.
                If Not CostBasis = "" Then : .CreateElement("CostBasis", .QBFormatDecimalTotal(Decimal.Parse(CostBasis))) : End If
                If Not YearEndAccumulatedDepreciation = "" Then : .CreateElement("YearEndAccumulatedDepreciation", .QBFormatDecimalTotal(Decimal.Parse(YearEndAccumulatedDepreciation))) : End If
                If Not YearEndBookValue = "" Then : .CreateElement("YearEndBookValue", .QBFormatDecimalTotal(Decimal.Parse(YearEndBookValue))) : End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". " & "Method: BuildXml_ModRq. " & "ItemFixedAsset: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemFixedAsset", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' Logged under the record key set during SetDataFromDB, then returned as a non-empty
            ' failure string.
            Return ex.Message
        End Try
    End Function


End Class
