''' <summary>
''' Holds one payment item as strings, loads it from a database row, checks it and writes its fields
''' as child XML elements for an add or modify request. The expected order is SetDataFromDB, then
''' the matching CheckBeforeSend method, then the matching BuildXml method; the builders only append
''' to the shared gXmlBuilder and do not open or close an enclosing request element. SetDataFromDB
''' sets the shared gIDKEYUpdating to this record's ListID, and every method's error handler uses it
''' to label the log entry and the NewError record. The String-returning methods return "" on
''' success and a message otherwise, and none of them rethrows.
''' </summary>
Public Class ItemPayment
    ''' <summary>
    ''' Empty means the row had no ListID. CheckBeforeSend_ModRq requires it, and the builders give
    ''' it precedence over ClassRef_FullName.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required for a modify request: CheckBeforeSend_ModRq rejects an empty value, and
    ''' BuildXml_ModRq writes it right after ListID.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    ''' <summary>
    ''' Kept as text and converted with gXmlBuilder.QBFormatBoolean only when written. Empty leaves
    ''' the IsActive element out.
    ''' </summary>
    Public IsActive As String = ""
    ''' <summary>
    ''' Each _ListID/_FullName pair is one reference. The builders write a ListID when one is set
    ''' and fall back to FullName only when ListID is empty.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ItemDesc As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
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
    ''' Stored lowercased by SetDataFromDB. For example, a column value "Add" is kept as "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Reads each column by name from the late-bound dr and turns DBNull into "". Any other value
    ''' is converted to String by assignment. A missing column or a failed conversion throws, which
    ''' skips every later column, so those fields keep their earlier values. The error is only
    ''' logged, and the caller gets no signal from this Sub.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after ListID so a failure in any later column is logged under this
            ' record's ID. If reading ListID itself fails, the log shows the previous record's
            ' value.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("BarCodeValue")) Then BarCodeValue = "" Else BarCodeValue = dr("BarCodeValue")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("ItemDesc")) Then ItemDesc = "" Else ItemDesc = dr("ItemDesc")
            If IsDBNull(dr("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr("DepositToAccountRef_ListID")
            If IsDBNull(dr("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr("DepositToAccountRef_FullName")
            If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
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
            ' LCase runs only on non-null values, so a null Operation stays "".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The exception is logged and passed to NewError but not rethrown, so the object can
            ' be left partly filled.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Only Name is checked. For example, an empty Name returns the one message, and any non-empty
    ''' Name returns "".
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Dim tError As String
        Try
            tError = ""
            If Name = "" Then tError += "To add an ItemPayment record, you need to enter a name."
            Return tError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Both checks always run and their messages are joined with no separator. With ListID and
    ''' EditSequence both empty, the result is the two sentences run together. With both set, the
    ''' result is "".
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Dim tError As String
        Try
            tError = ""
            ' Only checks for a non-empty value. The code never checks that the ListID refers to
            ' an existing record.
            If ListID = "" Then tError += "To update an ItemPayment record, you have to provide a valid ListID."
            If EditSequence = "" Then tError += "To update an ItemPayment record, you have to provide a valid EditSequence."
            Return tError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes elements in a fixed order: Name, BarCode, IsActive, ClassRef, ItemDesc,
    ''' DepositToAccountRef, PaymentMethodRef, ExternalGUID. An empty field writes nothing, so a
    ''' record with only Name set produces a single Name element.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    ' BarCodeValue is not written on its own; it is wrapped in a BarCode aggregate
                    ' opened and closed around it.
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' The aggregate opens when either part is set, so it always gets exactly one
                ' child. With ClassRef_ListID "X1" and ClassRef_FullName "Sales", only ListID "X1"
                ' is written.
                If ((ClassRef_ListID <> "") Or (ClassRef_FullName <> "")) Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    ' FullName is used only when no ListID is present. Both are never sent in one
                    ' reference.
                    If (ClassRef_FullName <> "") And (ClassRef_ListID = "") Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                ' Follows the same ListID-over-FullName rule as ClassRef.
                If ((DepositToAccountRef_ListID <> "") Or (DepositToAccountRef_FullName <> "")) Then
                    .OpenAggregateOnly("DepositToAccountRef", "", "", "")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If (DepositToAccountRef_FullName <> "") And (DepositToAccountRef_ListID = "") Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If

                ' Follows the same ListID-over-FullName rule as ClassRef.
                If ((PaymentMethodRef_ListID <> "") Or (PaymentMethodRef_FullName <> "")) Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If (PaymentMethodRef_FullName <> "") And (PaymentMethodRef_ListID = "") Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If

                ' ExternalGUID is written only in the add request; BuildXml_ModRq has no matching
                ' element.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With
            ' "" tells the caller the elements were appended without error. On failure, the
            ' builder may already hold some of the elements, because nothing here removes them.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Starts with ListID and EditSequence, then uses the same order and reference rules as
    ''' BuildXml_AddRq from BarCode on. Name and ExternalGUID are not part of this request.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Still guarded even though CheckBeforeSend_ModRq requires both values. If the
                ' check is skipped and either is empty, the element is silently left out.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                ' An empty IsActive writes nothing, so the request carries no IsActive value for
                ' that case.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ((ClassRef_ListID <> "") Or (ClassRef_FullName <> "")) Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If (ClassRef_FullName <> "") And (ClassRef_ListID = "") Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                If ((DepositToAccountRef_ListID <> "") Or (DepositToAccountRef_FullName <> "")) Then
                    .OpenAggregateOnly("DepositToAccountRef", "", "", "")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If (DepositToAccountRef_FullName <> "") And (DepositToAccountRef_ListID = "") Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If

                If ((PaymentMethodRef_ListID <> "") Or (PaymentMethodRef_FullName <> "")) Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If (PaymentMethodRef_FullName <> "") And (PaymentMethodRef_ListID = "") Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If

            End With
            ' Returns "" for success, the same convention the other String-returning methods use.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemPayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemPayment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
