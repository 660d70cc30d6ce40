' Holds one inventory item as string fields. It loads them from a database row, checks them, and
' writes them as XML elements for an add request or a modify request. SetDataFromDB copies each
' column into the matching field and turns nulls into empty strings. CheckBeforeSend_AddRq or
' CheckBeforeSend_ModRq then returns an empty string when the required fields are present, or the
' joined messages when they are not. BuildXml_AddRq and BuildXml_ModRq write into the shared
' gXmlBuilder instead of returning XML, and return an empty string on success or the exception
' message on failure. Every method reports failures through glog and NewError, tagged with
' gIDKEYUpdating, which SetDataFromDB sets to this item's ListID.
Imports SDKDB10

''' <summary>
''' Every field is a public string that starts empty, and an empty string means "not set". Each step
''' in both builders tests for a non-empty value first, so a field left empty never produces an
''' element.
''' </summary>
Public Class ItemInventory
    ''' <summary>
    ''' ListID and EditSequence together identify the record for a modify request.
    ''' CheckBeforeSend_ModRq reports either one being empty, and BuildXml_ModRq writes these two
    ''' before anything else.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' TimeCreated and TimeModified are filled by SetDataFromDB, but neither builder writes them.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""


    ''' <summary>
    ''' Name is the only field CheckBeforeSend_AddRq requires. For a modify request it is optional
    ''' and is written only when non-empty.
    ''' </summary>
    Public Name As String = ""
    Public FullName As String = ""         'accepted in Add Request but not Modify
    ''' <summary>
    ''' These three fields go into a single BarCode aggregate, and only in the add request. Any one
    ''' of them being non-empty opens the aggregate, and each child is written only if its own field
    ''' is set.
    ''' </summary>
    Public BarCodeValue As String = ""      'BarCode Aggregate
    Public AssignEvenIfUsed As String = ""  'BarCode Aggregate
    Public AllowOverride As String = ""     'BarCode Aggregate

    ''' <summary>
    ''' SetDataFromDB may load "0" or "1" here. Both builders overwrite the field in place with
    ''' "False" or "True" before formatting it, so after a build call the field no longer holds the
    ''' loaded text.
    ''' </summary>
    Public IsActive As String = ""          'optional
    ''' <summary>
    ''' Each _ListID/_FullName pair follows the same rule in both builders. The aggregate opens when
    ''' either part is set, ListID is written when present, and FullName is written only when ListID
    ''' is empty. For example, with both set only the ListID child appears, and with only FullName
    ''' set the FullName child appears.
    ''' </summary>
    Public ClassRef_ListID As String = ""   'optional
    Public ClassRef_FullName As String = ""     'NOT accessible.

    Public ParentRef_ListID As String = ""  'or       -- int (sub item) and bundle
    Public ParentRef_FullName As String = "" 'NOT accessible.
    ''' <summary>
    ''' Sublevel is loaded from the row but neither builder writes it.
    ''' </summary>
    Public Sublevel As String = ""          'or       -- int (sub item) and bundle
    Public ManufacturerPartNumber As String = ""    'optional

    Public UnitOfMeasureSetRef_ListID As String = ""    'optional, QB PREMIER EDITIONS ONLY. US, CA, UK.
    Public UnitOfMeasureSetRef_FullName As String = ""     'NOT accessible.
    ''' <summary>
    ''' ForceUOMChange is written only by BuildXml_ModRq, as a formatted boolean, directly after the
    ''' UnitOfMeasureSetRef aggregate.
    ''' </summary>
    Public ForceUOMChange As String = ""    'not accessible. QB PREMIER EDITIONS ONLY. US, CA, UK.

    ''' <summary>
    ''' IsTaxIncluded is behind the same gQBAU/gQBCA/gQBUK check as PurchaseTaxCodeRef. When none of
    ''' those flags is set, it is not written even if non-empty.
    ''' </summary>
    Public IsTaxIncluded As String = ""     'optional. place BEFORE Sales Tax Aggregate.
    Public SalesTaxCodeRef_ListID As String = ""            'SalesTaxCodeRef
    Public SalesTaxCodeRef_FullName As String = ""
    Public SalesDesc As String = ""         'optional and SalesPrice
    ''' <summary>
    ''' SalesPrice is kept as text and converted only at build time with Decimal.Parse. Empty text
    ''' is skipped. Non-numeric text such as "abc" throws a FormatException, which makes the build
    ''' method return that exception's message.
    ''' </summary>
    Public SalesPrice As String = ""       ' in QBW '100000000000.00 QBO '92233720368547.76 USD.
    Public IncomeAccountRef_ListID As String = ""
    Public IncomeAccountRef_FullName As String = ""

    Public PurchaseDesc As String = ""      'optional and PurchaseCost,
    Public PurchaseCost As String = ""
    Public PurchaseTaxCodeRef_ListID As String = ""             'optional. QB AU, CA, UK only. PurchaseTaxCodeRef.
    Public PurchaseTaxCodeRef_FullName As String = ""   'NOT accessible.
    Public COGSAccountRef_ListID As String = ""     'or PurchaseTaxCodeRef
    Public COGSAccountRef_FullName As String = ""      'NOT accessible.
    Public PrefVendorRef_ListID As String = ""
    Public PrefVendorRef_FullName As String = ""
    Public AssetAccountRef_ListID As String = ""
    Public AssetAccountRef_FullName As String = ""

    ''' <summary>
    ''' ReorderPoint is parsed as Decimal in both builders. The add request writes any non-empty
    ''' value, including zero, while the modify request skips the literal texts "0.00000" and
    ''' "0.000000".
    ''' </summary>
    Public ReorderPoint As String = ""     'optional  -- not for item group. DECIMAL up to eight fraction digits. not accessible
    ''' <summary>
    ''' SetDataFromDB turns a loaded "0" into empty. BuildXml_ModRq also skips "0.00000" and
    ''' "0.000000" and parses the rest. BuildXml_AddRq passes the text through unparsed.
    ''' </summary>
    Public Max As String = ""                           'optional  -- not for item group.
    ''' <summary>
    ''' QuantityOnHand is written only by BuildXml_AddRq, after passing through Decimal.Parse and
    ''' QBFormatDecimal.
    ''' </summary>
    Public QuantityOnHand As String = ""    'DECIMAL up to  E+5   ';-100000.00000 to 100000.00000';
    ''' <summary>
    ''' AverageCost, QuantityOnOrder and QuantityOnSalesOrder are loaded from the row and written by
    ''' neither builder.
    ''' </summary>
    Public AverageCost As String = ""       'not acc.
    Public QuantityOnOrder As String = ""   'not acc. int
    Public QuantityOnSalesOrder As String = "" 'not acc. int

    ''' <summary>
    ''' The fifteen custom fields are filled by SetDataFromDB, but neither builder writes them into
    ''' the request.
    ''' </summary>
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
    ''' ExternalGUID is written only by BuildXml_AddRq, as the last element. UserData is loaded but
    ''' not written.
    ''' </summary>
    Public ExternalGUID As String = ""          ' QBO only
    Public UserData As String = ""          ' QBO only

    ''' <summary>
    ''' Operation and LSData are stored lowercased by SetDataFromDB, so "ADD" is held as "add".
    ''' Neither builder writes them.
    ''' </summary>
    Public Operation As String = "" 'QBO Only
    Public LSData As String = "" 'QBO Only

    ''' <summary>
    ''' Fills every field from dr by column name, late-bound, because dr is typed Object. A DBNull
    ''' becomes an empty string, and any other value goes through Visual Basic's implicit conversion
    ''' to String. If a column is missing or a conversion fails, the exception is caught. Fields
    ''' before the failing column keep their new values and later fields keep their old ones.
    ''' Because the method is a Sub, the caller can learn of the failure only from the log and
    ''' NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' ListID is read first so that gIDKEYUpdating can name this item in any error raised
            ' by the columns after it. If this read itself fails, the error is tagged with
            ' whatever key an earlier call left there.
            If IsDBNull(dr("ListID")) Then
                Me.ListID = ""
            Else
                Me.ListID = dr("ListID")
            End If

            ' gIDKEYUpdating is shared state. Every catch block in this class, and the next record
            ' loaded, reads or replaces it, so it names only the most recently loaded item.
            gIDKEYUpdating = Me.ListID
            If IsDBNull(dr("TimeCreated")) Then
                Me.TimeCreated = ""
            Else
                Me.TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                Me.TimeModified = ""
            Else
                Me.TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                Me.EditSequence = ""
            Else
                Me.EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) Then
                Me.Name = ""
            Else
                Me.Name = dr("Name")
            End If
            If IsDBNull(dr("FullName")) Then
                Me.FullName = ""
            Else
                Me.FullName = dr("FullName")
            End If
            If IsDBNull(dr("BarCodeValue")) Then
                Me.BarCodeValue = ""
            Else
                Me.BarCodeValue = dr("BarCodeValue")
            End If
            If IsDBNull(dr("AssignEvenIfUsed")) Then
                Me.AssignEvenIfUsed = ""
            Else
                Me.AssignEvenIfUsed = dr("AssignEvenIfUsed")
            End If
            If IsDBNull(dr("AllowOverride")) Then
                Me.AllowOverride = ""
            Else
                Me.AllowOverride = dr("AllowOverride")
            End If

            If IsDBNull(dr("IsActive")) Then
                Me.IsActive = ""
            Else
                Me.IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("ClassRef_ListID")) Then
                Me.ClassRef_ListID = ""
            Else
                Me.ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) Then
                Me.ClassRef_FullName = ""
            Else
                Me.ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If IsDBNull(dr("ParentRef_ListID")) Then
                Me.ParentRef_ListID = ""
            Else
                Me.ParentRef_ListID = dr("ParentRef_ListID")
            End If
            If IsDBNull(dr("ParentRef_FullName")) Then
                Me.ParentRef_FullName = ""
            Else
                Me.ParentRef_FullName = dr("ParentRef_FullName")
            End If
            If IsDBNull(dr("Sublevel")) Then
                Me.Sublevel = ""
            Else
                Me.Sublevel = dr("Sublevel")
            End If
            If IsDBNull(dr("ManufacturerPartNumber")) Then
                Me.ManufacturerPartNumber = ""
            Else
                Me.ManufacturerPartNumber = dr("ManufacturerPartNumber")
            End If

            If IsDBNull(dr("UnitOfMeasureSetRef_ListID")) Then
                Me.UnitOfMeasureSetRef_ListID = ""
            Else
                Me.UnitOfMeasureSetRef_ListID = dr("UnitOfMeasureSetRef_ListID")
            End If
            If IsDBNull(dr("UnitOfMeasureSetRef_FullName")) Then
                Me.UnitOfMeasureSetRef_FullName = ""
            Else
                Me.UnitOfMeasureSetRef_FullName = dr("UnitOfMeasureSetRef_FullName")
            End If
            If IsDBNull(dr("ForceUOMChange")) Then
                Me.ForceUOMChange = ""
            Else
                Me.ForceUOMChange = dr("ForceUOMChange")
            End If

            If IsDBNull(dr("IsTaxIncluded")) Then
                Me.IsTaxIncluded = ""
            Else
                Me.IsTaxIncluded = dr("IsTaxIncluded")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                Me.SalesTaxCodeRef_ListID = ""
            Else
                Me.SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                Me.SalesTaxCodeRef_FullName = ""
            Else
                Me.SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("SalesDesc")) Then
                Me.SalesDesc = ""
            Else
                Me.SalesDesc = dr("SalesDesc")
            End If
            If IsDBNull(dr("SalesPrice")) Then
                Me.SalesPrice = ""
            Else
                Me.SalesPrice = dr("SalesPrice")
            End If
            If IsDBNull(dr("IncomeAccountRef_ListID")) Then
                Me.IncomeAccountRef_ListID = ""
            Else
                Me.IncomeAccountRef_ListID = dr("IncomeAccountRef_ListID")
            End If
            If IsDBNull(dr("IncomeAccountRef_FullName")) Then
                Me.IncomeAccountRef_FullName = ""
            Else
                Me.IncomeAccountRef_FullName = dr("IncomeAccountRef_FullName")
            End If

            If IsDBNull(dr("PurchaseDesc")) Then
                Me.PurchaseDesc = ""
            Else
                Me.PurchaseDesc = dr("PurchaseDesc")
            End If
            If IsDBNull(dr("PurchaseCost")) Then
                Me.PurchaseCost = ""
            Else
                Me.PurchaseCost = dr("PurchaseCost")
            End If
            ' FullName is read before ListID for this pair. Since each read is independent, the
            ' order affects only which field is left unset if one of these two columns fails.
            If IsDBNull(dr("PurchaseTaxCodeRef_FullName")) Then
                Me.PurchaseTaxCodeRef_FullName = ""
            Else
                Me.PurchaseTaxCodeRef_FullName = dr("PurchaseTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("PurchaseTaxCodeRef_ListID")) Then
                Me.PurchaseTaxCodeRef_ListID = ""
            Else
                Me.PurchaseTaxCodeRef_ListID = dr("PurchaseTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("COGSAccountRef_ListID")) Then
                Me.COGSAccountRef_ListID = ""
            Else
                Me.COGSAccountRef_ListID = dr("COGSAccountRef_ListID")
            End If
            If IsDBNull(dr("COGSAccountRef_FullName")) Then
                Me.COGSAccountRef_FullName = ""
            Else
                Me.COGSAccountRef_FullName = dr("COGSAccountRef_FullName")
            End If
            If IsDBNull(dr("PrefVendorRef_ListID")) Then
                Me.PrefVendorRef_ListID = ""
            Else
                Me.PrefVendorRef_ListID = dr("PrefVendorRef_ListID")
            End If
            If IsDBNull(dr("PrefVendorRef_FullName")) Then
                Me.PrefVendorRef_FullName = ""
            Else
                Me.PrefVendorRef_FullName = dr("PrefVendorRef_FullName")
            End If
            If IsDBNull(dr("AssetAccountRef_ListID")) Then
                Me.AssetAccountRef_ListID = ""
            Else
                Me.AssetAccountRef_ListID = dr("AssetAccountRef_ListID")
            End If
            If IsDBNull(dr("AssetAccountRef_FullName")) Then
                Me.AssetAccountRef_FullName = ""
            Else
                Me.AssetAccountRef_FullName = dr("AssetAccountRef_FullName")
            End If

            If IsDBNull(dr("ReorderPoint")) Then
                Me.ReorderPoint = ""
            Else
                Me.ReorderPoint = dr("ReorderPoint")
            End If

            ' Max gets one extra rule beyond the null check: the text "0" is treated the same as a
            ' null.
            If IsDBNull(dr("Max")) Then
                Me.Max = ""
            Else
                ' The comparison is late-bound between the column value and the string "0". An
                ' exact "0" becomes empty, while "0.00000" passes through here and is only
                ' filtered later by BuildXml_ModRq.
                If dr("Max") <> "0" Then
                    Me.Max = dr("Max")
                Else
                    Me.Max = ""
                End If
            End If

            If IsDBNull(dr("QuantityOnHand")) Then
                Me.QuantityOnHand = ""
            Else
                Me.QuantityOnHand = dr("QuantityOnHand")
            End If
            If IsDBNull(dr("AverageCost")) Then
                Me.AverageCost = ""
            Else
                Me.AverageCost = dr("AverageCost")
            End If
            If IsDBNull(dr("QuantityOnOrder")) Then
                Me.QuantityOnOrder = ""
            Else
                Me.QuantityOnOrder = dr("QuantityOnOrder")
            End If
            If IsDBNull(dr("QuantityOnSalesOrder")) Then
                Me.QuantityOnSalesOrder = ""
            Else
                Me.QuantityOnSalesOrder = dr("QuantityOnSalesOrder")
            End If

            If IsDBNull(dr("CustomField1")) Then
                Me.CustomField1 = ""
            Else
                Me.CustomField1 = dr("CustomField1")
            End If
            If IsDBNull(dr("CustomField2")) Then
                Me.CustomField2 = ""
            Else
                Me.CustomField2 = dr("CustomField2")
            End If
            If IsDBNull(dr("CustomField3")) Then
                Me.CustomField3 = ""
            Else
                Me.CustomField3 = dr("CustomField3")
            End If
            If IsDBNull(dr("CustomField4")) Then
                Me.CustomField4 = ""
            Else
                Me.CustomField4 = dr("CustomField4")
            End If
            If IsDBNull(dr("CustomField5")) Then
                Me.CustomField5 = ""
            Else
                Me.CustomField5 = dr("CustomField5")
            End If
            If IsDBNull(dr("CustomField6")) Then
                Me.CustomField6 = ""
            Else
                Me.CustomField6 = dr("CustomField6")
            End If
            If IsDBNull(dr("CustomField7")) Then
                Me.CustomField7 = ""
            Else
                Me.CustomField7 = dr("CustomField7")
            End If
            If IsDBNull(dr("CustomField8")) Then
                Me.CustomField8 = ""
            Else
                Me.CustomField8 = dr("CustomField8")
            End If
            If IsDBNull(dr("CustomField9")) Then
                Me.CustomField9 = ""
            Else
                Me.CustomField9 = dr("CustomField9")
            End If
            If IsDBNull(dr("CustomField10")) Then
                Me.CustomField10 = ""
            Else
                Me.CustomField10 = dr("CustomField10")
            End If
            If IsDBNull(dr("CustomField11")) Then
                Me.CustomField11 = ""
            Else
                Me.CustomField11 = dr("CustomField11")
            End If
            If IsDBNull(dr("CustomField12")) Then
                Me.CustomField12 = ""
            Else
                Me.CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                Me.CustomField13 = ""
            Else
                Me.CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                Me.CustomField14 = ""
            Else
                Me.CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                Me.CustomField15 = ""
            Else
                Me.CustomField15 = dr("CustomField15")
            End If

            If IsDBNull(dr("ExternalGUID")) Then
                Me.ExternalGUID = ""
            Else
                Me.ExternalGUID = dr("ExternalGUID")
            End If

            If IsDBNull(dr("UserData")) Then
                Me.UserData = ""
            Else
                Me.UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Me.Operation = ""
            Else
                ' LCase normalizes case, so "Update" and "UPDATE" are both stored as "update".
                Me.Operation = LCase(dr("Operation"))
            End If

            If IsDBNull(dr("LSData")) Then
                Me.LSData = ""
            Else
                Me.LSData = LCase(dr("LSData"))
            End If

        Catch ex As Exception
            ' The error is both logged and passed to NewError with the class name, method name and
            ' current key, so it is recorded in two places with the same message.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventory", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when the item can be added, or a message to show otherwise. Only
    ''' Name is checked here. The reference fields and numeric fields are not validated, so bad
    ''' numeric text is found only later, when the builder parses it.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""

            ' An empty Name is the only case that produces a message. Any non-empty text,
            ' including spaces, passes.
            If Name = "" Then msg = msg & "To add an ItemInventory record, you need to enter a name."

            Return msg

        Catch ex As Exception
            ' On an exception the message itself is returned. Because it is non-empty, a caller
            ' that treats "" as success will also stop.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventory", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns an empty string when the item can be modified. Otherwise it returns the messages for
    ''' a missing ListID and a missing EditSequence, joined with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""

            If ListID = "" Then msg = msg & "To update an ItemInventory record, you have to provide a valid ListID."
            ' Messages are appended rather than replaced. With both fields empty, the result is
            ' the ListID sentence followed directly by the EditSequence sentence.
            If EditSequence = "" Then msg = msg & "To update an ItemInventory record, you have to provide a valid EditSequence."

            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventory", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes the add-request elements into gXmlBuilder in a fixed order, skipping each empty
    ''' field. It returns "" on success. It does not check that Name is set; CheckBeforeSend_AddRq
    ''' is the step that does.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                '<Name> STRTYPE; required; len 31
                If Name <> "" Then
                    ' Name is written only when non-empty, so an add built without first calling
                    ' CheckBeforeSend_AddRq can go out with no Name element.
                    .CreateElement("Name", Name)
                End If

                '<BarCode> closingrequired
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    ' Opened only when at least one barcode field is set, so the aggregate never
                    ' contains zero children. EndAggregate is passed the same name to close it.
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue)
                    ' AssignEvenIfUsed and AllowOverride are passed through QBFormatBoolean, while
                    ' BarCodeValue is written as plain text.
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If

                '<IsActive> optional; BOOLTYPE
                If IsActive <> "" Then
                    ' Maps the database form to a boolean before formatting. "0" becomes "False"
                    ' and "1" becomes "True" through implicit conversion to String. Any other
                    ' text, such as "true", is passed to QBFormatBoolean unchanged.
                    If IsActive = "0" Then
                        IsActive = False
                    ElseIf IsActive = "1" Then
                        IsActive = True
                    End If
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                '<ClassRef> optional
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    ' ClassRef_FullName is never filled except by SetDataFromDB, so the FullName
                    ' branch is reached only when the row supplied a name but no ListID.
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    ' The extra ListID test makes the two children exclusive: when both are set,
                    ' only ListID is emitted.
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                '<ParentRef> optional -- for sub items
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If

                '<ManufacturerPartNumber> optional; STRTYPE len31
                If ManufacturerPartNumber <> "" Then .CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)

                '<UnitOfMeasureSetRef> optional, QB PREMIER EDITIONS ONLY. US, CA, UK.
                If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                    If UnitOfMeasureSetRef_ListID <> "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                ' The check wraps both PurchaseTaxCodeRef and IsTaxIncluded. Outside AU, CA and
                ' UK, neither is written, whatever the fields hold. IsTaxIncluded is emitted after
                ' PurchaseTaxCodeRef and before SalesTaxCodeRef, as the field comment requires.
                If gQBAU Or gQBCA Or gQBUK Then
                    '<PurchaseTaxCodeRef> optional. QB AU, CA, UK only. PurchaseTaxCodeRef.
                    If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
                        .OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
                        If PurchaseTaxCodeRef_ListID <> "" Then .CreateElement("ListID", PurchaseTaxCodeRef_ListID)
                        If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then .CreateElement("FullName", PurchaseTaxCodeRef_FullName)
                        .EndAggregate("PurchaseTaxCodeRef")
                    End If


                    '<IsTaxIncluded> optional. place BEFORE Sales Tax Aggregate.
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                '<SalesTaxCodeRef> optional
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If


                '<SalesDesc> STRTYPE; and <SalesPrice> FLOATTYPE -- optional
                '<SalesPrice> is in QBW '100000000000.00 QBO '92233720368547.76 USD.
                If SalesDesc <> "" Then .CreateElement("SalesDesc", SalesDesc)
                ' Decimal.Parse uses the current culture. For example, "12.50" parses to 12.5
                ' where the period is the decimal separator, but it can fail or be read
                ' differently where the comma is the separator. The parsed value is then handed to
                ' QBFormatPrice.
                If SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(SalesPrice)))

                '<IncomeAccountRef> many optional
                If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("IncomeAccountRef", "", "", "")
                    If IncomeAccountRef_ListID <> "" Then .CreateElement("ListID", IncomeAccountRef_ListID)
                    If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then .CreateElement("FullName", IncomeAccountRef_FullName)
                    .EndAggregate("IncomeAccountRef")
                End If


                '<PurchaseDesc> STRTYPE; and <PurchaseCost> FLOATTYPE -- optional
                If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
                ' PurchaseCost follows the same parse-then-QBFormatPrice path as SalesPrice, with
                ' the same culture dependence and the same FormatException on non-numeric text.
                If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost)))

                '<COGSAccountRef> optional (as of QB2003 optional)
                If COGSAccountRef_ListID <> "" Or COGSAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("COGSAccountRef", "", "", "")
                    If COGSAccountRef_ListID <> "" Then .CreateElement("ListID", COGSAccountRef_ListID)
                    If COGSAccountRef_FullName <> "" And COGSAccountRef_ListID = "" Then .CreateElement("FullName", COGSAccountRef_FullName)
                    .EndAggregate("COGSAccountRef")
                End If


                '<PrefVendorRef> optional
                If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
                    .OpenAggregateOnly("PrefVendorRef", "", "", "")
                    If PrefVendorRef_ListID <> "" Then .CreateElement("ListID", PrefVendorRef_ListID)
                    If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then .CreateElement("FullName", PrefVendorRef_FullName)
                    .EndAggregate("PrefVendorRef")
                End If

                '<AssetAccountRef> optional (not for item group)
                If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                    ' This is the last reference aggregate. After it, ReorderPoint and
                    ' QuantityOnHand are parsed as Decimal (ReorderPoint formatted as a price,
                    ' QuantityOnHand as a decimal), while Max is written as its raw text.
                    .OpenAggregateOnly("AssetAccountRef", "", "", "")
                    If AssetAccountRef_ListID <> "" Then .CreateElement("ListID", AssetAccountRef_ListID)
                    If AssetAccountRef_FullName <> "" And AssetAccountRef_ListID = "" Then .CreateElement("FullName", AssetAccountRef_FullName)
                    .EndAggregate("AssetAccountRef")
                End If

                '<ReorderPoint>  DECIMAL up to eight fraction digits; optional  -- not for item group
                If ReorderPoint <> "" Then .CreateElement("ReorderPoint", .QBFormatPrice(Decimal.Parse(ReorderPoint)))

                '<Max> PRICETYPE optional  -- not for item group.
                If Max <> "" Then .CreateElement("Max", Max)

                '<QuantityOnHand> DECIMAL up to E+5 ';-100000.00000 to 100000.00000; optional ADD(only)-- not for item group
                If QuantityOnHand <> "" Then .CreateElement("QuantityOnHand", .QBFormatDecimal(Decimal.Parse(QuantityOnHand)))

                ' ExternalGUID is written as plain text and is the final element of the add
                ' request. Nothing after it checks the GUID's form.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

            End With

            ' The empty string signals success. Callers distinguish the error path only by getting
            ' a non-empty message back.
            Return ""
        Catch ex As Exception
            ' Elements created before the exception have already been passed to gXmlBuilder and
            ' are not withdrawn here.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventory", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Writes the modify-request elements into gXmlBuilder, starting with ListID and EditSequence,
    ''' then the optional fields in a fixed order. Compared with the add request, it writes
    ''' ForceUOMChange. It does not write BarCode, QuantityOnHand or ExternalGUID, and it skips
    ''' zero-valued ReorderPoint and Max.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                '<ListID> required; Listid type; used to positively identify the record
                If ListID <> "" Then .CreateElement("ListID", ListID)

                '<EditSequence> required; STRTYPE
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)

                '<Name> optional; STRTYPE; len31
                If Name <> "" Then .CreateElement("Name", Name)

                '<IsActive> optional; BOOLTYPE
                If IsActive <> "" Then
                    ' The same in-place rewrite as in the add request: "0" becomes "False" and "1"
                    ' becomes "True". Calling both builders on one instance is consistent, because
                    ' the second call sees "False" or "True" and passes it through unchanged.
                    If IsActive = "0" Then
                        IsActive = False
                    ElseIf IsActive = "1" Then
                        IsActive = True
                    End If
                    ' Any text other than "0" or "1" reaches QBFormatBoolean as it was loaded.
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                '<ClassRef> optional
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                '<ParentRef> optional -- for sub items
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If

                '<ManufacturerPartNumber> optional; STRTYPE len31
                If ManufacturerPartNumber <> "" Then .CreateElement("ManufacturerPartNumber", ManufacturerPartNumber)

                '<UnitOfMeasureSetRef> optional, QB PREMIER EDITIONS ONLY. US, CA, UK.
                If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                    If UnitOfMeasureSetRef_ListID <> "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                ' ForceUOMChange is formatted as a boolean but does not get the "0"/"1" mapping
                ' applied to IsActive, so its loaded text goes straight to QBFormatBoolean.
                If ForceUOMChange <> "" Then .CreateElement("ForceUOMChange", .QBFormatBoolean(ForceUOMChange))

                ' The same regional check as in the add request. Both PurchaseTaxCodeRef and
                ' IsTaxIncluded are written only when gQBAU, gQBCA or gQBUK is set.
                If gQBAU Or gQBCA Or gQBUK Then
                    '<PurchaseTaxCodeRef> optional. QB AU, CA, UK only. PurchaseTaxCodeRef.
                    If PurchaseTaxCodeRef_ListID <> "" Or PurchaseTaxCodeRef_FullName <> "" Then
                        .OpenAggregateOnly("PurchaseTaxCodeRef", "", "", "")
                        If PurchaseTaxCodeRef_ListID <> "" Then .CreateElement("ListID", PurchaseTaxCodeRef_ListID)
                        If PurchaseTaxCodeRef_FullName <> "" And PurchaseTaxCodeRef_ListID = "" Then .CreateElement("FullName", PurchaseTaxCodeRef_FullName)
                        .EndAggregate("PurchaseTaxCodeRef")
                    End If

                    '<IsTaxIncluded> optional. place BEFORE Sales Tax Aggregate.
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                '<SalesTaxCodeRef> optional
                'ItemInventory	SalesTaxCodeRef	AggregateRef	QBPOS Only	Yes	0	N	
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If


                '<SalesDesc> STRTYPE; and <SalesPrice> FLOATTYPE -- optional
                '<SalesPrice> is in QBW '100000000000.00 QBO '92233720368547.76 USD.
                'ItemInventory	SalesDesc	string	All	Yes	50000000	N	
                'ItemInventory	SalesPrice	decimalpre30	All	Yes	30	N	
                If SalesDesc <> "" Then .CreateElement("SalesDesc", SalesDesc)
                ' SalesPrice goes through Decimal.Parse and QBFormatPrice. Non-numeric text stops
                ' the build at this point, after the earlier elements have already been created.
                If SalesPrice <> "" Then .CreateElement("SalesPrice", .QBFormatPrice(Decimal.Parse(SalesPrice)))

                '<IncomeAccountRef> many optional
                'ItemInventory	IncomeAccountRef	AggregateRef	All	Yes	1	N	
                If IncomeAccountRef_ListID <> "" Or IncomeAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("IncomeAccountRef", "", "", "")
                    If IncomeAccountRef_ListID <> "" Then .CreateElement("ListID", IncomeAccountRef_ListID)
                    If IncomeAccountRef_FullName <> "" And IncomeAccountRef_ListID = "" Then .CreateElement("FullName", IncomeAccountRef_FullName)
                    .EndAggregate("IncomeAccountRef")
                End If


                '<PurchaseDesc> STRTYPE; and <PurchaseCost> FLOATTYPE -- optional
                'ItemInventory	PurchaseDesc	string	All	Yes	50000000	N	
                'ItemInventory	PurchaseCost	decimalpre30	All	Yes	30	N	
                If PurchaseDesc <> "" Then .CreateElement("PurchaseDesc", PurchaseDesc)
                ' PurchaseCost is parsed and formatted the same way as SalesPrice.
                If PurchaseCost <> "" Then .CreateElement("PurchaseCost", .QBFormatPrice(Decimal.Parse(PurchaseCost)))

                '<COGSAccountRef> optional (as of QB2003 optional)
                'ItemInventory	COGSAccountRef	AggregateRef	All	Yes	1	N	
                If COGSAccountRef_ListID <> "" Or COGSAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("COGSAccountRef", "", "", "")
                    If COGSAccountRef_ListID <> "" Then .CreateElement("ListID", COGSAccountRef_ListID)
                    If COGSAccountRef_FullName <> "" And COGSAccountRef_ListID = "" Then .CreateElement("FullName", COGSAccountRef_FullName)
                    .EndAggregate("COGSAccountRef")
                End If

                '<PrefVendorRef> optional
                'ItemInventory	PrefVendorRef	AggregateRef	All	Yes	1	N
                If PrefVendorRef_ListID <> "" Or PrefVendorRef_FullName <> "" Then
                    .OpenAggregateOnly("PrefVendorRef", "", "", "")
                    If PrefVendorRef_ListID <> "" Then .CreateElement("ListID", PrefVendorRef_ListID)
                    If PrefVendorRef_FullName <> "" And PrefVendorRef_ListID = "" Then .CreateElement("FullName", PrefVendorRef_FullName)
                    .EndAggregate("PrefVendorRef")
                End If

                '<AssetAccountRef> optional (not for item group)
                'ItemInventory	AssetAccountRef	AggregateRef	All	Yes	1	N	
                If AssetAccountRef_ListID <> "" Or AssetAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AssetAccountRef", "", "", "")
                    If AssetAccountRef_ListID <> "" Then .CreateElement("ListID", AssetAccountRef_ListID)
                    If AssetAccountRef_FullName <> "" And AssetAccountRef_ListID = "" Then .CreateElement("FullName", AssetAccountRef_FullName)
                    .EndAggregate("AssetAccountRef")
                End If

                '<ReorderPoint>  DECIMAL up to eight fraction digits; optional  -- not for item group
                'ItemInventory	ReorderPoint	decimalpre8	All	Yes	8	N	
                If ReorderPoint <> "" And ReorderPoint <> "0.00000" And ReorderPoint <> "0.000000" Then .CreateElement("ReorderPoint", .QBFormatPrice(Decimal.Parse(ReorderPoint)))

                '<Max> PRICETYPE optional  -- not for item group.
                'ItemInventory	Max	decimalpre30	All	Yes	30	N	
                If Max <> "" And Max <> "0.00000" And Max <> "0.000000" Then .CreateElement("Max", .QBFormatPrice(Decimal.Parse(Max)))

                'QuantityOnHand Modify
                'ItemInventory	QuantityOnHand	number	All	Yes	0	N	
                'ItemInventory	QuantityOnHand	decimalpre8	All	No	8	N	
            End With

            ' Before returning, the block above writes ReorderPoint and Max only when they are
            ' neither empty nor the literal "0.00000" or "0.000000". For example, "0.00000" is
            ' skipped, but "0" or "0.0" would still be parsed and written. QuantityOnHand is not
            ' written in the modify request.
            Return ""
        Catch ex As Exception
            ' As in the add request, the exception message is returned, and any elements already
            ' created stay in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemInventory: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemInventory", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
