''' <summary>
''' Holds one inventory assembly item as string fields plus a list of component lines, and turns it
''' into the body of an add or modify request. SetDataFromDB fills the fields from a database row.
''' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq returns "" when the record may be sent and the
''' collected error text otherwise. BuildXml_AddRq or BuildXml_ModRq then appends child elements to
''' the shared gXmlBuilder, without opening or closing an enclosing element. Each method catches its
''' own exceptions and logs them with gIDKEYUpdating, which SetDataFromDB sets to the record's
''' ListID.
''' </summary>
Public Class ItemInventoryAssembly

    ''' <summary>
    ''' Component lines of the assembly. Each line checks and writes itself through its own
    ''' CheckBeforeSend and BuildXml methods, called in list order.
    ''' SortItemInventoryAssemblyLineRetBySeqNum replaces this field with a new list object rather
    ''' than reordering it in place, so any other reference to the old list does not see the new
    ''' order.
    ''' </summary>
    Public itemInventoryAssemblyLineRetList As List(Of ItemInventoryAssemblyLineRet) = New List(Of ItemInventoryAssemblyLineRet)
    ''' <summary>
    ''' Every field is a string that starts as "", and "" means "not supplied". Both build methods
    ''' skip the element for any empty field, so a value is sent only when it is non-empty.
    ''' Booleans, prices and quantities stay as text until build time, when they are parsed or
    ''' formatted.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    'BarCode
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' AssignEvenIfUsed and AllowOverride belong with BarCodeValue inside the BarCode aggregate.
    ''' They are passed through QBFormatBoolean when written, so any text that method accepts may be
    ''' stored here.
    ''' </summary>
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    ''' <summary>
    ''' FullName is loaded from the row but not written by either build method; only Name is sent as
    ''' the item's own name.
    ''' </summary>
    Public FullName As String = ""
    Public IsActive As String = ""
    'ClassRef
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    'ParentRef
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    'SalesTaxCodeRef
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    'UnitOfMeasureSetRef
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    ''' <summary>
    ''' ForceUOMChange is written only by BuildXml_ModRq, directly after UnitOfMeasureSetRef;
    ''' BuildXml_AddRq does not emit it.
    ''' </summary>
    Public ForceUOMChange As String = ""
    Public ManufacturerPartNumber As String = ""
    ''' <summary>
    ''' IsTaxIncluded and the PurchaseTaxCodeRef pair are written only when gQBAU, gQBCA or gQBUK is
    ''' True; with none of those flags set they are ignored even if filled.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    Public SalesDesc As String = ""
    ''' <summary>
    ''' SalesPrice and PurchaseCost must be text that Decimal.Parse accepts under the current
    ''' culture, because both build methods parse them before formatting with QBFormatPrice.
    ''' </summary>
    Public SalesPrice As String = ""
    'IncomeAccountRef
    Public IncomeAccountRef_ListID As String = ""
    Public IncomeAccountRef_FullName As String = ""
    Public PurchaseDesc As String = ""
    Public PurchaseCost As String = ""
    'PurchaseTaxCodeRef
    Public PurchaseTaxCodeRef_ListID As String = ""
    Public PurchaseTaxCodeRef_FullName As String = ""
    'COGSAccountRef
    Public COGSAccountRef_ListID As String = ""
    Public COGSAccountRef_FullName As String = ""
    'PrefVendorRef
    Public PrefVendorRef_ListID As String = ""
    Public PrefVendorRef_FullName As String = ""
    'AssetAccountRef
    Public AssetAccountRef_ListID As String = ""
    Public AssetAccountRef_FullName As String = ""
    ''' <summary>
    ''' BuildPoint, QuantityOnHand and TotalValue are parsed with Decimal.Parse at build time; Max
    ''' is sent as stored text without parsing.
    ''' </summary>
    Public BuildPoint As String = ""
    ''' <summary>
    ''' A Max of "0" is treated like an empty value: SetDataFromDB turns it into "" and both build
    ''' methods skip it, so a zero maximum is never sent.
    ''' </summary>
    Public Max As String = ""
    Public QuantityOnHand As String = ""
    Public TotalValue As String = ""
    ''' <summary>
    ''' InventoryDate is sent only when QBFormatDate returns non-empty text for it, and it is
    ''' written only by BuildXml_AddRq.
    ''' </summary>
    Public InventoryDate As String = ""
    Public AverageCost As String = ""
    Public QuantityOnOrder As String = ""
    Public QuantityOnSalesOrder As String = ""
    'Indicates whether you want to remove all items from the ItemGroup and set the list of ItemsInGroup in your request message to the new list 
    'The following options are available: "true" to clear the items in the Item Group; "false" (or leave the value empty) to keep all items in the Item Group
    Public ClearItemsInGroup As String = ""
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
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    'LS Fields
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name through the untyped, late-bound dr. A null
    ''' column becomes "". Any other value is converted implicitly to String, so a numeric or date
    ''' column arrives as its current-culture text. Every column named below must exist in the row.
    ''' A missing one raises an exception that stops the copy, and every field after it keeps its
    ''' previous value.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr)
        Try
            ' ListID is read before any other column so that gIDKEYUpdating already identifies the
            ' record if a later column fails; the catch block and NewError report that key.
            If IsDBNull(dr("ListID")) = True Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' gIDKEYUpdating is shared, not per instance, so loading another record replaces the
            ' key that every catch block in this class reports.
            gIDKEYUpdating = ListID 'Needed to save in error table in case of an error LS

            If IsDBNull(dr("TimeCreated")) = True Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) = True Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) = True Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) = True Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("FullName")) = True Then
                FullName = ""
            Else
                FullName = dr("FullName")
            End If

            If IsDBNull(dr("IsActive")) = True Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("ClassRef_ListID")) = True Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) = True Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("ParentRef_ListID")) = True Then
                ParentRef_ListID = ""
            Else
                ParentRef_ListID = dr("ParentRef_ListID")
            End If

            If IsDBNull(dr("ParentRef_FullName")) = True Then
                ParentRef_FullName = ""
            Else
                ParentRef_FullName = dr("ParentRef_FullName")
            End If

            If IsDBNull(dr("Sublevel")) = True Then
                Sublevel = ""
            Else
                Sublevel = dr("Sublevel")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_ListID")) = True Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_FullName")) = True Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_ListID")) = True Then
                UnitOfMeasureSetRef_ListID = ""
            Else
                UnitOfMeasureSetRef_ListID = dr("UnitOfMeasureSetRef_ListID")
            End If

            If IsDBNull(dr("ForceUOMChange")) = True Then
                ForceUOMChange = ""
            Else
                ForceUOMChange = dr("ForceUOMChange")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_FullName")) = True Then
                UnitOfMeasureSetRef_FullName = ""
            Else
                UnitOfMeasureSetRef_FullName = dr("UnitOfMeasureSetRef_FullName")
            End If

            If IsDBNull(dr("ManufacturerPartNumber")) = True Then
                ManufacturerPartNumber = ""
            Else
                ManufacturerPartNumber = dr("ManufacturerPartNumber")
            End If

            If IsDBNull(dr("IsTaxIncluded")) = True Then
                IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If

            If IsDBNull(dr("SalesDesc")) = True Then
                SalesDesc = ""
            Else
                SalesDesc = dr("SalesDesc")
            End If

            If IsDBNull(dr("SalesPrice")) = True Then
                SalesPrice = ""
            Else
                SalesPrice = dr("SalesPrice")
            End If

            If IsDBNull(dr("IncomeAccountRef_ListID")) = True Then
                IncomeAccountRef_ListID = ""
            Else
                IncomeAccountRef_ListID = dr("IncomeAccountRef_ListID")
            End If

            If IsDBNull(dr("IncomeAccountRef_FullName")) = True Then
                IncomeAccountRef_FullName = ""
            Else
                IncomeAccountRef_FullName = dr("IncomeAccountRef_FullName")
            End If

            If IsDBNull(dr("PurchaseDesc")) = True Then
                PurchaseDesc = ""
            Else
                PurchaseDesc = dr("PurchaseDesc")
            End If

            If IsDBNull(dr("PurchaseCost")) = True Then
                PurchaseCost = ""
            Else
                PurchaseCost = dr("PurchaseCost")
            End If


            ' PurchaseTaxCodeRef is read FullName first and ListID second; each assignment is
            ' independent, so the order has no effect on the result.
            If IsDBNull(dr("PurchaseTaxCodeRef_FullName")) = True Then
                PurchaseTaxCodeRef_FullName = ""
            Else
                PurchaseTaxCodeRef_FullName = dr("PurchaseTaxCodeRef_FullName")
            End If


            If IsDBNull(dr("PurchaseTaxCodeRef_ListID")) = True Then
                PurchaseTaxCodeRef_ListID = ""
            Else
                PurchaseTaxCodeRef_ListID = dr("PurchaseTaxCodeRef_ListID")
            End If

            If IsDBNull(dr("COGSAccountRef_ListID")) = True Then
                COGSAccountRef_ListID = ""
            Else
                COGSAccountRef_ListID = dr("COGSAccountRef_ListID")
            End If

            If IsDBNull(dr("COGSAccountRef_FullName")) = True Then
                COGSAccountRef_FullName = ""
            Else
                COGSAccountRef_FullName = dr("COGSAccountRef_FullName")
            End If

            If IsDBNull(dr("PrefVendorRef_ListID")) = True Then
                PrefVendorRef_ListID = ""
            Else
                PrefVendorRef_ListID = dr("PrefVendorRef_ListID")
            End If

            If IsDBNull(dr("PrefVendorRef_FullName")) = True Then
                PrefVendorRef_FullName = ""
            Else
                PrefVendorRef_FullName = dr("PrefVendorRef_FullName")
            End If

            If IsDBNull(dr("AssetAccountRef_ListID")) = True Then
                AssetAccountRef_ListID = ""
            Else
                AssetAccountRef_ListID = dr("AssetAccountRef_ListID")
            End If

            If IsDBNull(dr("AssetAccountRef_FullName")) = True Then
                AssetAccountRef_FullName = ""
            Else
                AssetAccountRef_FullName = dr("AssetAccountRef_FullName")
            End If

            If IsDBNull(dr("BuildPoint")) = True Then
                BuildPoint = ""
            Else
                BuildPoint = dr("BuildPoint")
            End If

            If IsDBNull(dr("QuantityOnHand")) = True Then
                QuantityOnHand = ""
            Else
                QuantityOnHand = dr("QuantityOnHand")
            End If

            If IsDBNull(dr("TotalValue")) = True Then
                TotalValue = ""
            Else
                TotalValue = dr("TotalValue")
            End If

            If IsDBNull(dr("InventoryDate")) = True Then
                InventoryDate = ""
            Else
                InventoryDate = dr("InventoryDate")
            End If

            ' A null Max and a Max of "0" both give "". For example, "0" becomes "" and "40" stays
            ' "40". The comparison is late-bound because dr("Max") is an Object.
            If IsDBNull(dr("Max")) = True Then
                Max = ""
            Else
                If dr("Max") <> "0" Then
                    Max = dr("Max")
                Else
                    Max = ""
                End If

            End If

            If IsDBNull(dr("AverageCost")) = True Then
                AverageCost = ""
            Else
                AverageCost = dr("AverageCost")
            End If

            If IsDBNull(dr("QuantityOnOrder")) = True Then
                QuantityOnOrder = ""
            Else
                QuantityOnOrder = dr("QuantityOnOrder")
            End If

            If IsDBNull(dr("QuantityOnSalesOrder")) = True Then
                QuantityOnSalesOrder = ""
            Else
                QuantityOnSalesOrder = dr("QuantityOnSalesOrder")
            End If

            If IsDBNull(dr("AssignEvenIfUsed")) = True Then
                AssignEvenIfUsed = ""
            Else
                AssignEvenIfUsed = dr("AssignEvenIfUsed")
            End If

            If IsDBNull(dr("AllowOverride")) = True Then
                AllowOverride = ""
            Else
                AllowOverride = dr("AllowOverride")
            End If

            If IsDBNull(dr("BarCodeValue")) = True Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If

            If IsDBNull(dr("ClearItemsInGroup")) = True Then
                ClearItemsInGroup = ""
            Else
                ClearItemsInGroup = dr("ClearItemsInGroup")
            End If

            If IsDBNull(dr("CustomField1")) = True Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) = True Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) = True Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) = True Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) = True Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) = True Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) = True Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) = True Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) = True Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) = True Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) = True Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) = True Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) = True Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) = True Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) = True Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            If IsDBNull(dr("ExternalGUID")) = True Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) = True Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) = True Then
                Operation = ""
            Else
                ' LCase lower-cases the text, for example "Modify" becomes "modify"; a null column
                ' still gives "".
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


#Region "Build Xml"

    ''' <summary>
    ''' Returns "" when an add request may be built, otherwise the collected messages joined with no
    ''' separator. Name is the only header field required here. Every component line then gets a
    ''' chance to add its own text through the errorMsg argument. If an exception occurs, its
    ''' message is returned instead, so the caller still sees a non-empty result and treats the
    ''' record as not ready.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim errorMsg As String = ""

            ' An empty Name adds one sentence; with no lines and a name set, the result is "".
            If Name = "" Then
                errorMsg = errorMsg & "To add an ItemInventoryAssembly record, you need to enter a name."
            End If

            ' Each line receives the running message text; a line's check can change the final
            ' result only by changing that argument.
            For Each itemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In itemInventoryAssemblyLineRetList
                itemInventoryAssemblyLineRet.CheckBeforeSend_AddRq(errorMsg)
            Next

            ' Assigning to the function name sets the return value; the Catch path returns
            ' ex.Message instead.
            CheckBeforeSend_AddRq = errorMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Returns "" when a modify request may be built, otherwise the collected messages. Here ListID
    ''' and EditSequence are required and Name is not. For example, if both are empty and no line
    ''' reports anything, the result is the two sentences below run together with no space between
    ''' them.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String

        Try
            Dim errorMsg As String = ""

            If ListID = "" Then
                errorMsg = errorMsg & "To update an ItemInventoryAssembly record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                errorMsg = errorMsg & "To update an ItemInventoryAssembly record, you have to provide a valid EditSequence."
            End If

            ' Component lines are checked with their own modify rules, which may differ from the
            ' add rules used in CheckBeforeSend_AddRq.
            For Each itemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In itemInventoryAssemblyLineRetList
                itemInventoryAssemblyLineRet.CheckBeforeSend_ModRq(errorMsg)
            Next

            CheckBeforeSend_ModRq = errorMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Appends the add-request children of this record to gXmlBuilder and returns "" on success or
    ''' the exception message on failure. Elements are written in a fixed sequence, so moving a
    ''' block changes the order of the children in the request. A parse failure part way leaves the
    ''' elements already written in the builder; this method does not remove them.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try
            ' xmlBuilder is only a local alias of the shared gXmlBuilder; everything written
            ' through it goes to the shared builder.
            Dim xmlBuilder = gXmlBuilder

            If Name <> "" Then
                xmlBuilder.CreateElement("Name", Name)
            End If


            ' The BarCode aggregate is opened only if at least one of its three fields is set, so
            ' an empty BarCode element is never written.
            If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                xmlBuilder.OpenAggregateOnly("BarCode", "", "", "")
                If BarCodeValue <> "" Then
                    xmlBuilder.CreateElement("BarCodeValue", BarCodeValue)
                End If

                If AssignEvenIfUsed <> "" Then
                    xmlBuilder.CreateElement("AssignEvenIfUsed", xmlBuilder.QBFormatBoolean(AssignEvenIfUsed))
                End If

                If AllowOverride <> "" Then
                    xmlBuilder.CreateElement("AllowOverride", xmlBuilder.QBFormatBoolean(AllowOverride))
                End If

                xmlBuilder.EndAggregate("BarCode")
            End If

            If IsActive <> "" Then
                xmlBuilder.CreateElement("IsActive", xmlBuilder.QBFormatBoolean(IsActive))
            End If

            ' Example of the Ref rule: ClassRef_ListID "A" with ClassRef_FullName "B" writes only
            ' ListID "A". ListID "" with FullName "B" writes only FullName "B". Both empty writes
            ' no ClassRef at all.
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If

                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If

                xmlBuilder.EndAggregate("ClassRef")
            End If

            If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("ParentRef", "", "", "")
                If ParentRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", ParentRef_ListID)
                End If

                If ParentRef_FullName <> "" And ParentRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", ParentRef_FullName)
                End If

                xmlBuilder.EndAggregate("ParentRef")
            End If

            If ManufacturerPartNumber <> "" Then
                xmlBuilder.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            End If

            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                End If

                If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                End If

                xmlBuilder.EndAggregate("UnitOfMeasureSetRef")
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If

                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If

                xmlBuilder.EndAggregate("SalesTaxCodeRef")
            End If

            If SalesDesc <> "" Then
                xmlBuilder.CreateElement("SalesDesc", SalesDesc)
            End If

            If SalesPrice <> "" Then
                ' Decimal.Parse throws on text such as "12,50x"; the catch below then returns the
                ' message and the request body stays incomplete.
                xmlBuilder.CreateElement("SalesPrice", xmlBuilder.QBFormatPrice(Decimal.Parse(SalesPrice)))
            End If

            If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("IncomeAccountRef", "", "", "")
                If IncomeAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", IncomeAccountRef_ListID)
                End If

                If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", IncomeAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("IncomeAccountRef")
            End If

            If PurchaseDesc <> "" Then
                xmlBuilder.CreateElement("PurchaseDesc", PurchaseDesc)
            End If

            If PurchaseCost <> "" Then
                xmlBuilder.CreateElement("PurchaseCost", xmlBuilder.QBFormatPrice(Decimal.Parse(PurchaseCost)))
            End If

            ' The purchase tax reference and IsTaxIncluded are added only when one of these three
            ' global flags is set; otherwise both are skipped even when filled.
            If gQBAU = True Or gQBCA = True Or gQBUK = True Then

                If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
                    xmlBuilder.OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
                    If PurchaseTaxCodeRef_ListID <> "" Then
                        xmlBuilder.CreateElement("ListID", PurchaseTaxCodeRef_ListID)
                    End If

                    If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then
                        xmlBuilder.CreateElement("FullName", PurchaseTaxCodeRef_FullName)
                    End If

                    xmlBuilder.EndAggregate("PurchaseTaxCodeRef")
                End If

                If IsTaxIncluded <> "" Then
                    xmlBuilder.CreateElement("IsTaxIncluded", xmlBuilder.QBFormatBoolean(IsTaxIncluded))
                End If

            End If

            If COGSAccountRef_ListID <> "" Or COGSAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("COGSAccountRef", "", "", "")
                If COGSAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", COGSAccountRef_ListID)
                End If

                If COGSAccountRef_FullName <> "" And COGSAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", COGSAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("COGSAccountRef")
            End If

            If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("PrefVendorRef", "", "", "")
                If PrefVendorRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", PrefVendorRef_ListID)
                End If

                If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", PrefVendorRef_FullName)
                End If

                xmlBuilder.EndAggregate("PrefVendorRef")
            End If

            If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("AssetAccountRef", "", "", "")
                If AssetAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", AssetAccountRef_ListID)
                End If

                If AssetAccountRef_FullName <> "" And AssetAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", AssetAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("AssetAccountRef")
            End If

            If BuildPoint <> "" Then
                ' QBFormatDecimal is used for the quantity-like values BuildPoint and
                ' QuantityOnHand; TotalValue below uses QBFormatDecimalTotal instead.
                xmlBuilder.CreateElement("BuildPoint", xmlBuilder.QBFormatDecimal(Decimal.Parse(BuildPoint)))
            End If

            ' Max is written as stored text; its "0" check repeats the one in SetDataFromDB
            ' because the field can also be set directly.
            If Max <> "" And Max <> "0" Then
                xmlBuilder.CreateElement("Max", Max)
            End If

            If QuantityOnHand <> "" Then
                xmlBuilder.CreateElement("QuantityOnHand", xmlBuilder.QBFormatDecimal(Decimal.Parse(QuantityOnHand)))
            End If

            If TotalValue <> "" Then
                xmlBuilder.CreateElement("TotalValue", xmlBuilder.QBFormatDecimalTotal(Decimal.Parse(TotalValue)))
            End If

            If InventoryDate <> "" Then
                ' QBFormatDate is called twice on the same text. A result of "" skips
                ' InventoryDate, so the date is never sent in its unformatted form.
                If xmlBuilder.QBFormatDate(InventoryDate) <> "" Then
                    xmlBuilder.CreateElement("InventoryDate", xmlBuilder.QBFormatDate(InventoryDate))
                End If
            End If

            If ExternalGUID <> "" Then
                xmlBuilder.CreateElement("ExternalGUID", ExternalGUID)
            End If

            ' Sorting happens just before the lines are written, so the lines appear in SeqNum
            ' order only when gSortRecordsBySeqNum is set; otherwise they appear in list order.
            If gSortRecordsBySeqNum Then
                SortItemInventoryAssemblyLineRetBySeqNum()
            End If
            For Each itemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In itemInventoryAssemblyLineRetList
                itemInventoryAssemblyLineRet.BuildXml_AddRq()
            Next

            ' Clearing the local alias does not affect gXmlBuilder, which keeps everything written
            ' above.
            xmlBuilder = Nothing
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Appends the modify-request children of this record to gXmlBuilder and returns "" on success
    ''' or the exception message on failure. ListID and EditSequence come first. ForceUOMChange is
    ''' written here after UnitOfMeasureSetRef. InventoryDate, QuantityOnHand, TotalValue and
    ''' ExternalGUID are not written in this method. The block for ClearItemsInGroup decides whether
    ''' the component lines are sent at all.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try
            Dim xmlBuilder = gXmlBuilder

            ' The ListID and EditSequence checks are the same ones CheckBeforeSend_ModRq enforces;
            ' this method writes whatever is present without checking again.
            If ListID <> "" Then
                xmlBuilder.CreateElement("ListID", ListID)
            End If

            If EditSequence <> "" Then
                xmlBuilder.CreateElement("EditSequence", EditSequence)
            End If

            If Name <> "" Then
                xmlBuilder.CreateElement("Name", Name)
            End If

            'BarCode
            If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                xmlBuilder.OpenAggregateOnly("BarCode", "", "", "")
                If BarCodeValue <> "" Then
                    xmlBuilder.CreateElement("BarCodeValue", BarCodeValue)
                End If

                If AssignEvenIfUsed <> "" Then
                    xmlBuilder.CreateElement("AssignEvenIfUsed", xmlBuilder.QBFormatBoolean(AssignEvenIfUsed))
                End If

                If AllowOverride <> "" Then
                    xmlBuilder.CreateElement("AllowOverride", xmlBuilder.QBFormatBoolean(AllowOverride))
                End If

                xmlBuilder.EndAggregate("BarCode")
            End If

            If IsActive <> "" Then
                xmlBuilder.CreateElement("IsActive", xmlBuilder.QBFormatBoolean(IsActive))
            End If

            'ClassRef
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", ClassRef_ListID)
                End If

                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", ClassRef_FullName)
                End If

                xmlBuilder.EndAggregate("ClassRef")
            End If

            'ParentRef
            If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("ParentRef", "", "", "")
                If ParentRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", ParentRef_ListID)
                End If

                If ParentRef_FullName <> "" And ParentRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", ParentRef_FullName)
                End If

                xmlBuilder.EndAggregate("ParentRef")
            End If

            If ManufacturerPartNumber <> "" Then
                xmlBuilder.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            End If

            'UnitOfMeasureSetRef
            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                End If

                If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                End If

                xmlBuilder.EndAggregate("UnitOfMeasureSetRef")
            End If
            If ForceUOMChange <> "" Then
                xmlBuilder.CreateElement("ForceUOMChange", xmlBuilder.QBFormatBoolean(ForceUOMChange))
            End If

            'SalesTaxCodeRef
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If

                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If

                xmlBuilder.EndAggregate("SalesTaxCodeRef")
            End If

            If SalesDesc <> "" Then
                xmlBuilder.CreateElement("SalesDesc", SalesDesc)
            End If

            If SalesPrice <> "" Then
                xmlBuilder.CreateElement("SalesPrice", xmlBuilder.QBFormatPrice(Decimal.Parse(SalesPrice)))
            End If

            'IncomeAccountRef
            If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("IncomeAccountRef", "", "", "")
                If IncomeAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", IncomeAccountRef_ListID)
                End If

                If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", IncomeAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("IncomeAccountRef")
            End If

            If PurchaseDesc <> "" Then
                xmlBuilder.CreateElement("PurchaseDesc", PurchaseDesc)
            End If
            If PurchaseCost <> "" Then
                xmlBuilder.CreateElement("PurchaseCost", xmlBuilder.QBFormatPrice(Decimal.Parse(PurchaseCost)))
            End If
            ' The same regional flags as in BuildXml_AddRq control the purchase tax reference and
            ' IsTaxIncluded here.
            If gQBAU = True Or gQBCA = True Or gQBUK = True Then

                'PurchaseTaxCodeRef
                If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
                    xmlBuilder.OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
                    If PurchaseTaxCodeRef_ListID <> "" Then
                        xmlBuilder.CreateElement("ListID", PurchaseTaxCodeRef_ListID)
                    End If

                    If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then
                        xmlBuilder.CreateElement("FullName", PurchaseTaxCodeRef_FullName)
                    End If

                    xmlBuilder.EndAggregate("PurchaseTaxCodeRef")
                End If

                If IsTaxIncluded <> "" Then
                    xmlBuilder.CreateElement("IsTaxIncluded", xmlBuilder.QBFormatBoolean(IsTaxIncluded))
                End If

            End If

            'COGSAccountRef
            If COGSAccountRef_ListID <> "" Or COGSAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("COGSAccountRef", "", "", "")
                If COGSAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", COGSAccountRef_ListID)
                End If

                If COGSAccountRef_FullName <> "" And COGSAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", COGSAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("COGSAccountRef")
            End If

            'PrefVendorRef
            If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("PrefVendorRef", "", "", "")
                If PrefVendorRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", PrefVendorRef_ListID)
                End If

                If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", PrefVendorRef_FullName)
                End If

                xmlBuilder.EndAggregate("PrefVendorRef")
            End If

            'AssetAccountRef
            If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                xmlBuilder.OpenAggregateOnly("AssetAccountRef", "", "", "")
                If AssetAccountRef_ListID <> "" Then
                    xmlBuilder.CreateElement("ListID", AssetAccountRef_ListID)
                End If

                If AssetAccountRef_FullName <> "" And AssetAccountRef_ListID = "" Then
                    xmlBuilder.CreateElement("FullName", AssetAccountRef_FullName)
                End If

                xmlBuilder.EndAggregate("AssetAccountRef")
            End If

            If BuildPoint <> "" Then
                xmlBuilder.CreateElement("BuildPoint", xmlBuilder.QBFormatDecimal(Decimal.Parse(BuildPoint)))
            End If
            If Max <> "" And Max <> "0" Then
                xmlBuilder.CreateElement("Max", Max)
            End If
            ' The request carries either the ClearItemsInGroup flag or the component lines, never
            ' both. For example, ClearItemsInGroup "true" with three lines writes only the flag.
            ' An empty ClearItemsInGroup writes all three lines, sorted first if
            ' gSortRecordsBySeqNum is set.
            If ClearItemsInGroup <> "" Then
                If ClearItemsInGroup <> "" Then
                    xmlBuilder.CreateElement("ClearItemsInGroup", xmlBuilder.QBFormatBoolean(ClearItemsInGroup))
                End If
            Else
                If gSortRecordsBySeqNum Then
                    SortItemInventoryAssemblyLineRetBySeqNum()
                End If
                ' Each line writes its own modify elements into the shared builder in the current
                ' list order.
                For Each itemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In itemInventoryAssemblyLineRetList
                    itemInventoryAssemblyLineRet.BuildXml_ModRq()
                Next
            End If

            xmlBuilder = Nothing
            BuildXml_ModRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function


    ''' <summary>
    ''' Orders the lines by SeqNum and moves those with SeqNum -1 to the end. OrderBy is a stable
    ''' sort, so lines with equal SeqNum keep their relative order. For example, SeqNum values 3,
    ''' -1, 1, -1 sort to -1, -1, 1, 3 and are then rebuilt as 1, 3, -1, -1. Only -1 is moved; other
    ''' negative values stay at the front in sorted order.
    ''' </summary>
    Private Sub SortItemInventoryAssemblyLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ItemInventoryAssemblyLineRet)
            ' OrderBy builds a separate sorted copy, so the field can be replaced below while this
            ' copy is being read.
            sortedList = itemInventoryAssemblyLineRetList.OrderBy(Function(ItemInventoryAssemblyLineRet) ItemInventoryAssemblyLineRet.SeqNum).ToList()

            ' The field now points to a new, empty list that is refilled in two passes over
            ' sortedList: first all lines with a real SeqNum, then the -1 lines.
            itemInventoryAssemblyLineRetList = New List(Of ItemInventoryAssemblyLineRet)
            For Each ItemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In sortedList
                If ItemInventoryAssemblyLineRet.SeqNum <> -1 Then
                    itemInventoryAssemblyLineRetList.Add(ItemInventoryAssemblyLineRet)
                End If

            Next
            ' The second pass appends the -1 lines in the order OrderBy left them, which is their
            ' original relative order.
            For Each ItemInventoryAssemblyLineRet As ItemInventoryAssemblyLineRet In sortedList
                If ItemInventoryAssemblyLineRet.SeqNum = -1 Then
                    itemInventoryAssemblyLineRetList.Add(ItemInventoryAssemblyLineRet)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemInventoryAssemblyLineRetBySeqNum. ItemInventoryAssembly: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventoryAssembly", "SortItemInventoryAssemblyLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
