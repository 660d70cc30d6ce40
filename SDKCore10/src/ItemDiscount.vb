''' <summary>
''' Holds one discount item record as strings and turns it into request elements. SetDataFromDB
''' fills the fields from a database row. The CheckBeforeSend method for the chosen operation then
''' validates the fields, and the matching BuildXml method writes them into the shared gXmlBuilder.
''' Both builders write only the inner elements; the caller opens and closes the enclosing request.
''' Every method catches its own exceptions, logs them through glog and NewError tagged with
''' gIDKEYUpdating, and returns the message, so any non-empty result from a function means failure.
''' </summary>
Public Class ItemDiscount
    ''' <summary>
    ''' Every field is a String that starts as "", and throughout the class "" means not supplied:
    ''' the checks treat it as missing and both builders skip the matching element.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    Public IsActive As String = ""
    Public BarCodeValue As String = ""
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Sublevel As String = ""
    Public ItemDesc As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' DiscountRate and DiscountRatePercent are alternatives on output: when both are filled, the
    ''' builders write only DiscountRate, so a DiscountRatePercent of 5 beside a DiscountRate of 10
    ''' is dropped.
    ''' </summary>
    Public DiscountRate As String = ""
    Public DiscountRatePercent As String = ""
    Public AccountRef_ListID As String = ""
    Public AccountRef_FullName As String = ""
    Public ApplyAccountRefToExistingTxns As String = ""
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
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name through late binding, so dr can be any row or
    ''' reader object with a string indexer, and each named column must exist. A DBNull becomes ""
    ''' and any other value is converted to String. If a lookup or conversion throws, the fields
    ''' already copied keep their new values and the rest keep their old ones; the error is logged
    ''' and passed to NewError, and the Sub still returns normally.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            'This sets the values of object var from the values in the datareader object

            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Recorded before any other column is read so that the error messages of this method
            ' and of the later check and build methods name the record being processed.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr("BarCodeValue")
            If IsDBNull(dr("AssignEvenIfUsed")) Then AssignEvenIfUsed = "" Else AssignEvenIfUsed = dr("AssignEvenIfUsed")
            If IsDBNull(dr("AllowOverride")) Then AllowOverride = "" Else AllowOverride = dr("AllowOverride")
            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
            If IsDBNull(dr("ItemDesc")) Then ItemDesc = "" Else ItemDesc = dr("ItemDesc")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("DiscountRate")) Then DiscountRate = "" Else DiscountRate = dr("DiscountRate")
            If IsDBNull(dr("DiscountRatePercent")) Then DiscountRatePercent = "" Else DiscountRatePercent = dr("DiscountRatePercent")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("ApplyAccountRefToExistingTxns")) Then ApplyAccountRefToExistingTxns = "" Else ApplyAccountRefToExistingTxns = dr("ApplyAccountRefToExistingTxns")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Operation is the only field that is normalised: it is stored in lower case, so a
            ' value such as "ADD" is kept as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))


        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemDiscount: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemDiscount", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Returns "" when the record may be added; otherwise the returned text explains why. Only Name
    ''' is required. On an exception, the exception message is returned instead.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim strResult As String = ""
            If Name = "" Then
                strResult = strResult & "To add an ItemDiscount record, you need to enter a name."
            End If

            Return strResult
        Catch ex As System.Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemDiscount: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemDiscount", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' ListID and EditSequence are both required, and each missing one appends its own sentence, so
    ''' with both empty the result holds the two messages back to back with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim strResult As String = ""

            If ListID = "" Then
                strResult = strResult & "To update an ItemDiscount record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                strResult = strResult & "To update an ItemDiscount record, you have to provide a valid EditSequence."
            End If

            Return strResult

        Catch ex As System.Exception

            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemDiscount: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemDiscount", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the child elements of an add request into gXmlBuilder in a fixed order and returns ""
    ''' on success. An element is emitted only when its field is non-empty, so the order of the If
    ''' blocks is the order of the output.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                ' The BarCode aggregate is opened when any of its three fields is set, and inside
                ' it each child is still written only if filled, so a lone AllowOverride yields a
                ' BarCode holding just that element.
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                'ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    ' For every reference, ListID takes precedence over FullName: with ListID
                    ' filled only ListID is sent, and FullName is sent only when ListID is empty,
                    ' so a reference never carries both.
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                'ParentRef
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                ' Sublevel				not part of ADD
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If DiscountRate <> "" Then
                    ' Decimal.Parse follows the current culture and throws on text that is not a
                    ' number. The exception lands in the Catch below, and elements already written
                    ' to gXmlBuilder in this call are not removed here.
                    .CreateElement("DiscountRate", .QBFormatPrice(Decimal.Parse(DiscountRate)))
                Else
                    ' The percent value is converted with CDec, which also follows the current
                    ' culture, and is then formatted with the same QBFormatPrice as the flat rate.
                    If DiscountRatePercent <> "" Then .CreateElement("DiscountRatePercent", .QBFormatPrice(CDec(DiscountRatePercent)))
                End If
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                'ApplyAccountRefToExistingTxns Only for ModRq

                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' IncludeRetElement Not used, defaults to all
            End With

            ' An empty string signals success; the request body itself is held in gXmlBuilder, not
            ' in the return value.
            Return ""
        Catch ex As System.Exception
            ' The error text names the method as BuildXmlAddRq, without the underscore, so log
            ' searches must use that spelling.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemDiscount: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemDiscount", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Mirrors BuildXml_AddRq but begins with ListID and EditSequence and ends with
    ''' ApplyAccountRefToExistingTxns; ExternalGUID is not written. Here an empty ListID or
    ''' EditSequence is simply skipped rather than rejected, so CheckBeforeSend_ModRq should run
    ''' first.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                'ListID
                If ListID <> "" Then .CreateElement("ListID", ListID)
                'EditSequence
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                'Name
                If Name <> "" Then .CreateElement("Name", Name)
                'Barcode {BarCodeValue, AssignEvenIfUsed, AllowOverride}
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                'IsActive
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                'ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                'ParentRef
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                'ItemDesc
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                'SalesTaxCodeRef
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                'DiscountRate
                If DiscountRate <> "" Then
                    ' This follows the same rule as the add request: DiscountRate wins when both
                    ' rate fields are filled, and a non-numeric value raises an exception whose
                    ' message is returned.
                    .CreateElement("DiscountRate", .QBFormatPrice(Decimal.Parse(DiscountRate)))
                Else
                    If DiscountRatePercent <> "" Then .CreateElement("DiscountRatePercent", .QBFormatPrice(CDec(DiscountRatePercent)))
                End If

                'AccountRef
                If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If AccountRef_ListID <> "" Then .CreateElement("ListID", AccountRef_ListID)
                    If AccountRef_FullName <> "" And AccountRef_ListID = "" Then .CreateElement("FullName", AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If
                'ApplyAccountRefToExistingTxns Only for ModRq
                If ApplyAccountRefToExistingTxns <> "" Then .CreateElement("ApplyAccountRefToExistingTxns", .QBFormatBoolean(ApplyAccountRefToExistingTxns))
                ' IncludeRetElement  Not used, defaults to all
            End With

            Return ""

        Catch ex As System.Exception
            ' The error is written to glog and registered through NewError, both tagged with the
            ' ListID held in gIDKEYUpdating. Its message is then returned, so the caller sees a
            ' non-empty result.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemDiscount: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemDiscount", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

End Class
