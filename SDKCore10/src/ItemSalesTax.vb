''' <summary>
''' Holds one sales-tax item record as text fields, fills them from a database row, checks them and
''' writes them as request XML through the shared gXmlBuilder. The expected order is SetDataFromDB,
''' then CheckBeforeSend_AddRq or CheckBeforeSend_ModRq, then the matching BuildXml method, since
''' the build methods do not check required fields themselves. Booleans and decimals stay as strings
''' until the build step formats them. Every method catches its own exceptions, logs them through
''' glog and NewError under gIDKEYUpdating, and the functions return the exception message, so an
''' empty return always means success.
''' </summary>
Public Class ItemSalesTax
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' Stored as text and converted only when written, through gXmlBuilder.QBFormatBoolean.
    ''' </summary>
    Public IsActive As String = "" ' boolean
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public IsUsedOnPurchaseTransaction As String = "" ' boolean
    ''' <summary>
    ''' Kept as text and parsed with Decimal.Parse at build time, so a non-numeric value fails only
    ''' when the XML is built.
    ''' </summary>
    Public TaxRate As String = "" ' Decimal
    Public TaxVendorRef_ListID As String = ""
    Public TaxVendorRef_FullName As String = ""
    Public SalesTaxReturnLineRef_ListID As String = ""
    Public SalesTaxReturnLineRef_FullName As String = ""
    Public ExternalGUID As String = "" ' GUID
    Public UserData As String = ""
    ''' <summary>
    ''' SetDataFromDB stores this in lower case, so callers comparing it should use lower-case
    ''' values.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Reads each column by name from the late-bound row and maps DBNull to an empty string, so
    ''' every field filled here is non-null afterwards. ClassRef_ListID, ClassRef_FullName and
    ''' ItemDesc are not read here and keep whatever the caller assigned. If a column is missing,
    ''' the exception stops the method: fields read before it hold new values and fields after it
    ''' keep old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set right after ListID is read, so any later failure is logged under this record's
            ' ID. If reading ListID itself fails, the log carries the previous record's ID.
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

            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = dr("BarCodeValue")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("IsUsedOnPurchaseTransaction")) Then
                IsUsedOnPurchaseTransaction = ""
            Else
                IsUsedOnPurchaseTransaction = dr("IsUsedOnPurchaseTransaction")
            End If

            If IsDBNull(dr("TaxRate")) Then
                TaxRate = ""
            Else
                TaxRate = dr("TaxRate")
            End If

            If IsDBNull(dr("TaxVendorRef_ListID")) Then
                TaxVendorRef_ListID = ""
            Else
                TaxVendorRef_ListID = dr("TaxVendorRef_ListID")
            End If

            If IsDBNull(dr("TaxVendorRef_FullName")) Then
                TaxVendorRef_FullName = ""
            Else
                TaxVendorRef_FullName = dr("TaxVendorRef_FullName")
            End If

            If IsDBNull(dr("SalesTaxReturnLineRef_ListID")) Then
                SalesTaxReturnLineRef_ListID = ""
            Else
                SalesTaxReturnLineRef_ListID = dr("SalesTaxReturnLineRef_ListID")
            End If

            If IsDBNull(dr("SalesTaxReturnLineRef_FullName")) Then
                SalesTaxReturnLineRef_FullName = ""
            Else
                SalesTaxReturnLineRef_FullName = dr("SalesTaxReturnLineRef_FullName")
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
                ' Normalises case. For example, "ADD" or "Add" both become "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so the caller gets no signal that the row was only
            ' partly loaded.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the record can be added, otherwise the reasons joined together.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        '   all required data for this object must be present in ALL adds
        '   ListID will always be empty at an add, so there is no check (the this required DB field is for updates only . . .) 
        Try
            ' Make sure have all the required elements present

            Dim returnString As String = ""

            ' Name is the only field required for an add.
            If Name = "" Then
                returnString = returnString & "To add an ItemSalesTax record, you need to enter a name."
            End If

            Return returnString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' An exception message is returned in the same channel as a validation message, so a
            ' caller treats both as "do not send".
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns an empty string when both ListID and EditSequence are present.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        '   all required data for this object must be present in ALL updates
        Try
            ' Make sure have all the required elements present

            Dim returnString As String = ""

            If ListID = "" Then
                ' Messages are appended with no separator. If both fields are empty, the result is
                ' the two sentences run together, ListID first.
                returnString = returnString & "To update an ItemSalesTax record, you have to provide a valid ListID."
            End If

            If EditSequence = "" Then
                returnString = returnString & "To update an ItemSalesTax record, you have to provide a valid EditSequence."
            End If

            Return returnString
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes only the child elements of the add request into gXmlBuilder. The order of the calls
    ''' below fixes the element order in the output. Empty fields are skipped entirely, not written
    ''' as empty elements.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' builds Add portion ONLY
        ' Assume that check for proper elements has been done BEFORE calling  

        Try
            With gXmlBuilder
                ' elements with only one entry - less aggregats
                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                If BarCodeValue <> "" Then
                    ' The bar code value is wrapped in its own BarCode aggregate instead of being
                    ' written as a plain element.
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If

                If IsActive <> "" Then
                    ' QBFormatBoolean turns the stored text into the boolean form the request
                    ' expects.
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    ' ListID takes precedence. If both ClassRef_ListID and ClassRef_FullName are
                    ' set, only ListID is written. FullName is used only when ListID is empty.
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ItemDesc <> "" Then
                    .CreateElement("ItemDesc", ItemDesc)
                End If

                If TaxRate <> "" Then
                    ' Decimal.Parse uses the current culture. For example, "7.25" parses under a
                    ' culture that uses a point as the decimal separator. Text that does not parse
                    ' throws, and that is caught below. Elements already passed to gXmlBuilder
                    ' before the throw are not removed here.
                    .CreateElement("TaxRate", .QBFormatDecimal(Decimal.Parse(TaxRate)))
                End If

                If TaxVendorRef_ListID <> "" Or TaxVendorRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxVendorRef", "", "", "")
                    If TaxVendorRef_ListID <> "" Then .CreateElement("ListID", TaxVendorRef_ListID)
                    ' Same rule as ClassRef: a reference is written by ListID when present,
                    ' otherwise by FullName.
                    If TaxVendorRef_FullName <> "" And TaxVendorRef_ListID = "" Then .CreateElement("FullName", TaxVendorRef_FullName)
                    .EndAggregate("TaxVendorRef")
                End If

                If SalesTaxReturnLineRef_ListID <> "" Or SalesTaxReturnLineRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxReturnLineRef", "", "", "")
                    If SalesTaxReturnLineRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnLineRef_ListID)
                    ' Same precedence rule again for the sales tax return line reference.
                    If SalesTaxReturnLineRef_FullName <> "" And SalesTaxReturnLineRef_ListID = "" Then .CreateElement("FullName", SalesTaxReturnLineRef_FullName)
                    .EndAggregate("SalesTaxReturnLineRef")
                End If

                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If

            End With

            ' An empty string signals that building finished without an exception.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Mirrors BuildXml_AddRq but puts ListID and EditSequence first, and it does not write
    ''' ExternalGUID.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        '   builds Mod portion ONLY
        '   Assume that check for proper elements has been done BEFORE calling

        Try
            '   here we depend on ALL the fields in the DB table matching the QB Card spec
            '   including the required "=' characters (the same letter as the element tag content label)
            '   =, -, X

            With gXmlBuilder
                ' Here we put out Id and EditSeq, which will be missing ONLY if it is an insert (used for update)
                If ListID <> "" Then .CreateElement("ListID", ListID)
                ' ListID and EditSequence identify the record being changed. CheckBeforeSend_ModRq
                ' requires both, so an unchecked record can reach here without them and produce a
                ' request with neither.
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                'Name
                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If

                If IsActive <> "" Then
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ItemDesc <> "" Then
                    .CreateElement("ItemDesc", ItemDesc)
                End If

                If TaxRate <> "" Then
                    ' Parsed the same way as in the add build, so the same culture and
                    ' parse-failure behaviour applies.
                    .CreateElement("TaxRate", .QBFormatDecimal(Decimal.Parse(TaxRate)))
                End If

                If TaxVendorRef_ListID <> "" Or TaxVendorRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxVendorRef", "", "", "")
                    If TaxVendorRef_ListID <> "" Then .CreateElement("ListID", TaxVendorRef_ListID)
                    If TaxVendorRef_FullName <> "" And TaxVendorRef_ListID = "" Then .CreateElement("FullName", TaxVendorRef_FullName)
                    .EndAggregate("TaxVendorRef")
                End If

                If SalesTaxReturnLineRef_ListID <> "" Or SalesTaxReturnLineRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxReturnLineRef", "", "", "")
                    If SalesTaxReturnLineRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnLineRef_ListID)
                    If SalesTaxReturnLineRef_FullName <> "" And SalesTaxReturnLineRef_ListID = "" Then .CreateElement("FullName", SalesTaxReturnLineRef_FullName)
                    .EndAggregate("SalesTaxReturnLineRef")
                End If

            End With

                ' An empty string means success, matching the other methods' return convention.
                Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSalesTax: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemSalesTax", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' Returns the exception message so the caller can stop before sending a partly built
            ' request.
            Return ex.Message
        End Try

    End Function


End Class
