''' <summary>
''' Holds one non-inventory item as a set of string fields and two lists of sales/purchase detail
''' objects. It fills those fields from a database row and checks them before an add or modify
''' request. It then writes the item's elements into the shared XML builder gXmlBuilder. The
''' expected order of calls is SetDataFromDB, then the matching CheckBeforeSend method, then the
''' matching BuildXml method. Every method reports problems through glog and NewError, tagged with
''' the global gIDKEYUpdating. Every method that returns a string uses an empty string for success
''' and message text for failure.
''' </summary>
Public Class ItemNonInventory
    ''' <summary>
    ''' The build methods use this list only when salesOrPurchaseRetList is empty. If both lists
    ''' hold entries, these are ignored.
    ''' </summary>
    Public salesAndPurchaseRetList As New List(Of SalesAndPurchaseRet)
    ''' <summary>
    ''' This list takes precedence over salesAndPurchaseRetList in both build methods. Its entries
    ''' write their own part of the request.
    ''' </summary>
    Public salesOrPurchaseRetList As New List(Of SalesOrPurchaseRet)
    ''' <summary>
    ''' Every field starts as "" and is reset to "" for a DBNull column, and the build methods treat
    ''' "" as absent. So there is no way to send an explicitly empty value.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' AssignEvenIfUsed, AllowOverride, IsActive and IsTaxIncluded hold boolean text as read from
    ''' the row. They are converted by X.QBFormatBoolean only when written.
    ''' </summary>
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    Public IsActive As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    Public ManufacturerPartNumber As String = ""
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public PurchaseTaxCodeRef_ListID As String = ""
    Public PurchaseTaxCodeRef_FullName As String = ""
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
    ''' <summary>
    ''' This is stored lowercased by SetDataFromDB, so a source value of "Add" ends up as "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies each named column of the row into the field of the same name, mapping DBNull to "".
    ''' dr is late-bound, so a missing column or a value that cannot convert to String throws. The
    ''' catch then logs it and leaves every later field at its previous value.
    ''' </summary>
    Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ' A non-null value is converted to String implicitly by the late-bound assignment.
                ListID = dr("ListID")
            End If
            ' This is set right after ListID so that any later failure in this method, and in the
            ' check and build methods, is logged with this item's ID. A failure while reading
            ' ListID itself is logged with whatever ID the global held before.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("FullName")) Then
                FullName = ""
            Else
                FullName = dr("FullName")
            End If

            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If

            If IsDBNull(dr("AssignEvenIfUsed")) Then
                AssignEvenIfUsed = ""
            Else
                AssignEvenIfUsed = dr("AssignEvenIfUsed")
            End If

            If IsDBNull(dr("AllowOverride")) Then
                AllowOverride = ""
            Else
                AllowOverride = dr("AllowOverride")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("ClassRef_ListID")) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If IsDBNull(dr("ClassRef_FullName")) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("ParentRef_ListID")) Then
                ParentRef_ListID = ""
            Else
                ParentRef_ListID = dr("ParentRef_ListID")
            End If

            If IsDBNull(dr("ParentRef_FullName")) Then
                ParentRef_FullName = ""
            Else
                ParentRef_FullName = dr("ParentRef_FullName")
            End If

            If IsDBNull(dr("Sublevel")) Then
                Sublevel = ""
            Else
                Sublevel = dr("Sublevel")
            End If

            If IsDBNull(dr("ManufacturerPartNumber")) Then
                ManufacturerPartNumber = ""
            Else
                ManufacturerPartNumber = dr("ManufacturerPartNumber")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_ListID")) Then
                UnitOfMeasureSetRef_ListID = ""
            Else
                UnitOfMeasureSetRef_ListID = dr("UnitOfMeasureSetRef_ListID")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_FullName")) Then
                UnitOfMeasureSetRef_FullName = ""
            Else
                UnitOfMeasureSetRef_FullName = dr("UnitOfMeasureSetRef_FullName")
            End If

            If IsDBNull(dr("IsTaxIncluded")) Then
                IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If

            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If

            ' The fifteen custom fields are loaded here but are not written by either build
            ' method.
            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' LCase gives a fixed case for later comparisons. A row value of "MOD" is stored
                ' as "mod".
                Operation = LCase(dr("Operation"))
            End If


        Catch ex As Exception

            ' The exception is logged and recorded, not rethrown, so the caller cannot tell from
            ' the return whether loading completed.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemNonInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemNonInventory", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    ''' <summary>
    ''' Returns "" when the item can be added. Otherwise it returns the messages of all failed
    ''' rules, joined with no separator. For example, an empty Name together with two empty lists
    ''' gives both sentences run together.
    ''' </summary>
    Function CheckBeforeSend_AddRq() As String
        Try
            Dim errorMessage As String = ""
            If Name = "" Then
                errorMessage = errorMessage & "To add an ItemNonInventory record, you need to enter a name."
            End If
            ' An add must carry at least one sales/purchase detail entry in either list. Which
            ' list it is in only matters later, when BuildXml_AddRq picks one.
            If salesOrPurchaseRetList.Count = 0 And salesAndPurchaseRetList.Count = 0 Then
                errorMessage = errorMessage & "You have to link either 1 SalesOrPurchase or 1 SalesAndPurchase. You are not linking either one."
            End If

            Return errorMessage

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemNonInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemNonInventory", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes the result non-empty, so the check reads as
            ' failed.
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' A modify is keyed by ListID and EditSequence, so both must be present. Either one missing
    ''' adds its own message, and both missing gives two messages joined without a separator.
    ''' </summary>
    Function CheckBeforeSend_ModRq() As String
        Try
            Dim errorMessage As String = ""
            If ListID = "" Then
                errorMessage = errorMessage & "To update an ItemNonInventory record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errorMessage = errorMessage & "To update an ItemNonInventory record, you have to provide a valid EditSequence."
            End If
            Return errorMessage
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemNonInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemNonInventory", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the add-request body into gXmlBuilder and returns "" on success. It does not open or
    ''' close the enclosing request aggregate, so the caller must do that around this call. Elements
    ''' are written in the order of the statements below, so moving a statement changes the element
    ''' order in the output.
    ''' </summary>
    Function BuildXml_AddRq() As String
        Try
            ' X is the global builder, not a copy, so everything written here lands in the same
            ' output as the caller's own elements.
            Dim X As XMLBLDR = gXmlBuilder

            If Name <> "" Then X.CreateElement("Name", Name)
            ' A BarCode aggregate is written only when there is a value and at least one of its
            ' two flags. With BarCodeValue "123" and both flags empty, nothing barcode-related is
            ' sent.
            If BarCodeValue <> "" Then
                If AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    X.OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then X.CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then X.CreateElement("AssignEvenIfUsed", X.QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then X.CreateElement("AllowOverride", X.QBFormatBoolean(AllowOverride))
                    X.EndAggregate("BarCode")
                End If
            End If
            If IsActive <> "" Then X.CreateElement("IsActive", X.QBFormatBoolean(IsActive))
            ' Each reference is sent by ListID when one is known and falls back to FullName
            ' otherwise, never both. With ClassRef_ListID "80000001" and ClassRef_FullName
            ' "Retail", only ListID is written.
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                X.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then X.CreateElement("ListID", ClassRef_ListID)
                If (ClassRef_FullName <> "") And (ClassRef_ListID = "") Then X.CreateElement("FullName", ClassRef_FullName)
                X.EndAggregate("ClassRef")
            End If
            If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                X.OpenAggregateOnly("ParentRef", "", "", "")
                If ParentRef_ListID <> "" Then X.CreateElement("ListID", ParentRef_ListID)
                If (ParentRef_FullName <> "") And (ParentRef_ListID = "") Then X.CreateElement("FullName", ParentRef_FullName)
                X.EndAggregate("ParentRef")
            End If
            If ManufacturerPartNumber <> "" Then X.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                X.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then X.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                If (UnitOfMeasureSetRef_FullName <> "") And (UnitOfMeasureSetRef_ListID = "") Then X.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                X.EndAggregate("UnitOfMeasureSetRef")
            End If
            ' IsTaxIncluded is written only when one of the gQBAU, gQBCA or gQBUK flags is set.
            ' Otherwise a stored value is silently dropped.
            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then X.CreateElement("IsTaxIncluded", X.QBFormatBoolean(IsTaxIncluded))
            End If
            ' PurchaseTaxCodeRef fields are not written here or in the modify request.
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                X.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then X.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If (SalesTaxCodeRef_FullName <> "") And (SalesTaxCodeRef_ListID = "") Then X.CreateElement("FullName", SalesTaxCodeRef_FullName)
                X.EndAggregate("SalesTaxCodeRef")
            End If
            ' Only one of the two lists is emitted, with salesOrPurchaseRetList winning whenever
            ' it has entries. The children's return values are discarded, so their failures do not
            ' change this method's result.
            If salesOrPurchaseRetList.Count > 0 Then
                For Each salesOrPurchase As SalesOrPurchaseRet In salesOrPurchaseRetList
                    salesOrPurchase.BuildXml_AddRq()
                Next
            Else
                If salesAndPurchaseRetList.Count > 0 Then
                    For Each salesAndPurchase As SalesAndPurchaseRet In salesAndPurchaseRetList
                        salesAndPurchase.BuildXml_AddRq()
                    Next
                End If
            End If

            ' ExternalGUID is sent only on add, so a value set for a modify is ignored.
            If ExternalGUID <> "" Then X.CreateElement("ExternalGUID", ExternalGUID)
            ' This only drops the local reference. The global builder and its contents remain for
            ' the caller.
            X = Nothing

            Return ""

        Catch ex As Exception

            ' The method name in the log text is written without the underscore, so a search for
            ' BuildXml_AddRq will not find these entries.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemNonInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemNonInventory", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned as the failure signal. Elements written before the
            ' failure remain in the global builder.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the modify-request body into gXmlBuilder in the same way as BuildXml_AddRq. The
    ''' differences are that ListID and EditSequence come first and ExternalGUID is not written. It
    ''' depends on CheckBeforeSend_ModRq having confirmed both keys, because here an empty key is
    ''' simply omitted.
    ''' </summary>
    Function BuildXml_ModRq() As String
        Try
            Dim X As XMLBLDR = gXmlBuilder

            ' ListID and EditSequence identify the record and its revision, so they must stay
            ' ahead of the other elements.
            If ListID <> "" Then X.CreateElement("ListID", ListID)
            If EditSequence <> "" Then X.CreateElement("EditSequence", EditSequence)
            If Name <> "" Then X.CreateElement("Name", Name)
            ' The same rule as on add applies: a barcode value with neither flag set is not sent,
            ' so it cannot be changed alone.
            If BarCodeValue <> "" Then
                If AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    X.OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then X.CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then X.CreateElement("AssignEvenIfUsed", X.QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then X.CreateElement("AllowOverride", X.QBFormatBoolean(AllowOverride))
                    X.EndAggregate("BarCode")
                End If
            End If
            If IsActive <> "" Then X.CreateElement("IsActive", X.QBFormatBoolean(IsActive))
            ' The reference rules match the add request, with ListID preferred over FullName.
            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                X.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then X.CreateElement("ListID", ClassRef_ListID)
                If (ClassRef_FullName <> "") And (ClassRef_ListID = "") Then X.CreateElement("FullName", ClassRef_FullName)
                X.EndAggregate("ClassRef")
            End If
            If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                X.OpenAggregateOnly("ParentRef", "", "", "")
                If ParentRef_ListID <> "" Then X.CreateElement("ListID", ParentRef_ListID)
                If (ParentRef_FullName <> "") And (ParentRef_ListID = "") Then X.CreateElement("FullName", ParentRef_FullName)
                X.EndAggregate("ParentRef")
            End If
            If ManufacturerPartNumber <> "" Then X.CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)
            If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                X.OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                If UnitOfMeasureSetRef_ListID <> "" Then X.CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                If (UnitOfMeasureSetRef_FullName <> "") And (UnitOfMeasureSetRef_ListID = "") Then X.CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                X.EndAggregate("UnitOfMeasureSetRef")
            End If
            ' The same region gate as on add controls whether IsTaxIncluded is written.
            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then X.CreateElement("IsTaxIncluded", X.QBFormatBoolean(IsTaxIncluded))
            End If
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                X.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then X.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If (SalesTaxCodeRef_FullName <> "") And (SalesTaxCodeRef_ListID = "") Then X.CreateElement("FullName", SalesTaxCodeRef_FullName)
                X.EndAggregate("SalesTaxCodeRef")
            End If
            ' The same precedence as on add applies, but each child's BuildXml_ModRq is called
            ' instead. An empty salesOrPurchaseRetList falls through to salesAndPurchaseRetList.
            If salesOrPurchaseRetList.Count > 0 Then
                For Each salesOrPurchase As SalesOrPurchaseRet In salesOrPurchaseRetList
                    salesOrPurchase.BuildXml_ModRq()
                Next
            Else
                If salesAndPurchaseRetList.Count > 0 Then
                    For Each salesAndPurchase As SalesAndPurchaseRet In salesAndPurchaseRetList
                        salesAndPurchase.BuildXml_ModRq()
                    Next
                End If
            End If
            ' The global builder stays alive after this line, and the caller is responsible for
            ' closing the request.
            X = Nothing

            Return ""

        Catch ex As Exception
            ' The failure is logged and recorded under gIDKEYUpdating, the last ID loaded by
            ' SetDataFromDB.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemNonInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemNonInventory", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
