''' <summary>
''' Loads one item record from a database row into string fields, checks whether it is ready for an
''' add or a modify request, and writes its XML elements through the shared gXmlBuilder. Call
''' SetDataFromDB first, because it fills the fields and sets gIDKEYUpdating, which every method
''' here uses in its error log entries. Then run the matching CheckBeforeSend method and treat an
''' empty string as a pass before calling the matching BuildXml method. The builders enforce none of
''' the checks themselves. Every method catches its own exceptions, logs them through glog and
''' NewError, and never rethrows.
''' </summary>
Public Class ItemOtherCharge
    ''' <summary>
    ''' Child records the caller attaches before building. The two lists are exclusive in output:
    ''' BuildXml_AddRq and BuildXml_ModRq write this list only when salesOrPurchaseRetList is empty.
    ''' </summary>
    Public salesAndPurchaseRetList As New List(Of SalesAndPurchaseRet)
    ''' <summary>
    ''' Takes precedence in both builders. If both lists hold entries, only these children are
    ''' written and the entries in salesAndPurchaseRetList are silently left out.
    ''' </summary>
    Public salesOrPurchaseRetList As New List(Of SalesOrPurchaseRet)

    ''' <summary>
    ''' Every field is a String that starts as "". The builders treat "" as "not set" and skip the
    ''' element, so a field can't be sent as an explicitly empty value. Boolean flags are also kept
    ''' as text and pass through QBFormatBoolean when written.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    Public BarCodeValue As String = ""
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    Public IsActive As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public SpecialItemType As String = ""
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
    ''' Filled by SetDataFromDB in lower case, so a column value of "ADD" is stored as "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound, so any row object with an Item(name) accessor works. Each column maps
    ''' DBNull to "" and otherwise converts the value to String implicitly. If a column is missing
    ''' or a conversion fails, the exception is caught and logged. Fields assigned before the
    ''' failing column keep their new values, and the rest keep whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            'All these are from the DB record.
            If IsDBNull(dr.Item("ListID")) = True Then ListID = "" Else ListID = dr.Item("ListID")
            ' Set as soon as ListID is read, so a failure on any later column is logged with this
            ' record's ID. The value is global state: the check and build methods log whatever
            ' value it holds when they run, so loading another record in between changes which ID
            ' their errors report.
            gIDKEYUpdating = ListID

            If IsDBNull(dr.Item("TimeCreated")) = True Then TimeCreated = "" Else TimeCreated = dr.Item("TimeCreated")
            If IsDBNull(dr.Item("TimeModified")) = True Then TimeModified = "" Else TimeModified = dr.Item("TimeModified")
            If IsDBNull(dr.Item("EditSequence")) = True Then EditSequence = "" Else EditSequence = dr.Item("EditSequence")
            If IsDBNull(dr.Item("Name")) = True Then Name = "" Else Name = dr.Item("Name")
            If IsDBNull(dr.Item("FullName")) = True Then FullName = "" Else FullName = dr.Item("FullName")
            If IsDBNull(dr.Item("BarCodeValue")) = True Then BarCodeValue = "" Else BarCodeValue = dr.Item("BarCodeValue")
            If IsDBNull(dr.Item("AssignEvenIfUsed")) = True Then AssignEvenIfUsed = "" Else AssignEvenIfUsed = dr.Item("AssignEvenIfUsed")
            If IsDBNull(dr.Item("AllowOverride")) = True Then AllowOverride = "" Else AllowOverride = dr.Item("AllowOverride")
            If IsDBNull(dr.Item("IsActive")) = True Then IsActive = "" Else IsActive = dr.Item("IsActive")
            If IsDBNull(dr.Item("ClassRef_ListID")) = True Then ClassRef_ListID = "" Else ClassRef_ListID = dr.Item("ClassRef_ListID")
            If IsDBNull(dr.Item("ClassRef_FullName")) = True Then ClassRef_FullName = "" Else ClassRef_FullName = dr.Item("ClassRef_FullName")
            If IsDBNull(dr.Item("ParentRef_ListID")) = True Then ParentRef_ListID = "" Else ParentRef_ListID = dr.Item("ParentRef_ListID")
            If IsDBNull(dr.Item("ParentRef_FullName")) = True Then ParentRef_FullName = "" Else ParentRef_FullName = dr.Item("ParentRef_FullName")
            If IsDBNull(dr.Item("Sublevel")) = True Then Sublevel = "" Else Sublevel = dr.Item("Sublevel")
            If IsDBNull(dr.Item("IsTaxIncluded")) = True Then IsTaxIncluded = "" Else IsTaxIncluded = dr.Item("IsTaxIncluded")
            If IsDBNull(dr.Item("SalesTaxCodeRef_ListID")) = True Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr.Item("SalesTaxCodeRef_ListID")
            If IsDBNull(dr.Item("SalesTaxCodeRef_FullName")) = True Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr.Item("SalesTaxCodeRef_FullName")
            If IsDBNull(dr.Item("SpecialItemType")) = True Then SpecialItemType = "" Else SpecialItemType = dr.Item("SpecialItemType")

            If IsDBNull(dr.Item("CustomField1")) = True Then CustomField1 = "" Else CustomField1 = dr.Item("CustomField1")
            If IsDBNull(dr.Item("CustomField2")) = True Then CustomField2 = "" Else CustomField2 = dr.Item("CustomField2")
            If IsDBNull(dr.Item("CustomField3")) = True Then CustomField3 = "" Else CustomField3 = dr.Item("CustomField3")
            If IsDBNull(dr.Item("CustomField4")) = True Then CustomField4 = "" Else CustomField4 = dr.Item("CustomField4")
            If IsDBNull(dr.Item("CustomField5")) = True Then CustomField5 = "" Else CustomField5 = dr.Item("CustomField5")
            If IsDBNull(dr.Item("CustomField6")) = True Then CustomField6 = "" Else CustomField6 = dr.Item("CustomField6")
            If IsDBNull(dr.Item("CustomField7")) = True Then CustomField7 = "" Else CustomField7 = dr.Item("CustomField7")
            If IsDBNull(dr.Item("CustomField8")) = True Then CustomField8 = "" Else CustomField8 = dr.Item("CustomField8")
            If IsDBNull(dr.Item("CustomField9")) = True Then CustomField9 = "" Else CustomField9 = dr.Item("CustomField9")
            If IsDBNull(dr.Item("CustomField10")) = True Then CustomField10 = "" Else CustomField10 = dr.Item("CustomField10")
            If IsDBNull(dr.Item("CustomField11")) = True Then CustomField11 = "" Else CustomField11 = dr.Item("CustomField11")
            If IsDBNull(dr.Item("CustomField12")) = True Then CustomField12 = "" Else CustomField12 = dr.Item("CustomField12")
            If IsDBNull(dr.Item("CustomField13")) = True Then CustomField13 = "" Else CustomField13 = dr.Item("CustomField13")
            If IsDBNull(dr.Item("CustomField14")) = True Then CustomField14 = "" Else CustomField14 = dr.Item("CustomField14")
            If IsDBNull(dr.Item("CustomField15")) = True Then CustomField15 = "" Else CustomField15 = dr.Item("CustomField15")
            If IsDBNull(dr.Item("ExternalGUID")) = True Then ExternalGUID = "" Else ExternalGUID = dr.Item("ExternalGUID")
            If IsDBNull(dr.Item("UserData")) = True Then UserData = "" Else UserData = dr.Item("UserData")


            ' LCase normalises the value so later comparisons don't depend on the case stored in
            ' the database.
            If IsDBNull(dr.Item("Operation")) = True Then Operation = "" Else Operation = LCase(dr.Item("Operation"))


        Catch ex As Exception
            ' Errors are logged and recorded, but the Sub returns normally. The caller can't tell
            ' from the call itself that the load was incomplete.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemOtherCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemOtherCharge", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Returns all failed rules concatenated, or "" when the record may be sent. The messages are
    ''' joined with no separator. For example, an empty Name with both lists empty returns the name
    ''' message followed directly by the linking message. An exception returns its message, which is
    ''' also non-empty, so callers should treat any non-empty result as a failure.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errorList As String = ""
            If Name = "" Then
                errorList = errorList & "To add an ItemOtherCharge record, you need to enter a name."
            End If
            ' Fails only when both lists are empty. Having entries in both lists passes here, even
            ' though BuildXml_AddRq writes only the salesOrPurchaseRetList entries in that case.
            If salesOrPurchaseRetList.Count = 0 And salesAndPurchaseRetList.Count = 0 Then
                errorList = errorList & "You have to link either 1 SalesOrPurchase or 1 SalesAndPurchase. You are not linking either one."
            End If

            Return errorList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemOtherCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemOtherCharge", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Same contract as CheckBeforeSend_AddRq: "" means pass, anything else holds the concatenated
    ''' messages or an exception message. Unlike the add check, no link is required, so two empty
    ''' lists pass.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errorList As String = ""
            If ListID = "" Then
                errorList = errorList & "To update an ItemOtherCharge record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errorList = errorList & "To update an ItemOtherCharge record, you have to provide a valid EditSequence."
            End If
            ' Flags only the exact count of one in each list. Counts of 2 and 1, or 1 and 3, pass
            ' this test, and the builder then writes only the salesOrPurchaseRetList entries.
            If salesOrPurchaseRetList.Count = 1 And salesAndPurchaseRetList.Count = 1 Then
                errorList = errorList & "You can either link up 1 SalesOrPurchase or 1 SalesAndPurchase. You are linking 1 of each one."
            End If

            Return errorList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemOtherCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemOtherCharge", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes the add-request body into the shared gXmlBuilder in a fixed element order and returns
    ''' "" on success or the exception message on failure. It opens no outer request element itself,
    ''' so the caller must place it inside that element.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                'We create those elements to be added to 
                'an XML document.

                If Name <> "" Then .CreateElement("Name", Name) ' Max String 31 Required
                ' The BarCode aggregate is opened only when at least one of its three fields is
                ' set, so no empty BarCode element is produced. Each OpenAggregateOnly must stay
                ' paired with its EndAggregate inside the same If.
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue) 'Max String 50 Optional
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed)) 'Boolean Optional
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride)) 'Boolean Optional
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive)) 'Boolean Optional
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID) 'String Optional
                    ' ListID wins over FullName. With ClassRef_ListID "A" and ClassRef_FullName
                    ' "B", only ListID "A" is written. FullName is used only when the ListID is
                    ' empty.
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName) 'String Optional
                    .EndAggregate("ClassRef")
                End If
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID) 'String Optional
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName) 'String
                    .EndAggregate("ParentRef")
                End If
                ' A nested single-line If: IsTaxIncluded is written only when at least one of
                ' gQBAU, gQBCA or gQBUK is true and the field is non-empty. Otherwise the field is
                ' ignored even when set.
                If gQBAU Or gQBCA Or gQBUK Then If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded)) 'Boolean Optional
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID) 'String Optional
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName) 'String Optional
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' ExternalGUID is written only here. BuildXml_ModRq never writes it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID) 'Guid Optional

                ' The Else branch means sales-and-purchase children are written only when this
                ' list is empty. The string each child's BuildXml_AddRq returns is discarded, so a
                ' child's failure doesn't change this method's "" result.
                If salesOrPurchaseRetList.Count > 0 Then
                    For Each sopRet As SalesOrPurchaseRet In salesOrPurchaseRetList
                        sopRet.BuildXml_AddRq()
                    Next
                Else
                    If salesAndPurchaseRetList.Count > 0 Then
                        For Each sapRet As SalesAndPurchaseRet In salesAndPurchaseRetList
                            sapRet.BuildXml_AddRq()
                        Next
                    End If

                End If

            End With
            ' An empty string signals success to the caller, matching the convention of the
            ' CheckBeforeSend methods.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemOtherCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemOtherCharge", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Writes the modify-request body into gXmlBuilder. It starts with ListID and EditSequence,
    ''' then follows the same order and the same ListID-over-FullName rules as BuildXml_AddRq, but
    ''' without ExternalGUID. It returns "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                'We create those elements to be added to 
                'an XML document.

                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name) ' Max String 31 Required

                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue) 'Max String 50 Optional
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed)) 'Boolean Optional
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride)) 'Boolean Optional
                    .EndAggregate("BarCode")
                End If

                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive)) 'Boolean Optional


                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID) 'String Optional
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName) 'String Optional
                    .EndAggregate("ClassRef")
                End If
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID) 'String Optional
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName) 'String
                    .EndAggregate("ParentRef")
                End If
                ' Same country-flag gate as in BuildXml_AddRq. IsTaxIncluded is dropped unless
                ' gQBAU, gQBCA or gQBUK is true.
                If gQBAU Or gQBCA Or gQBUK Then If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded)) 'Boolean Optional
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID) 'String Optional
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName) 'String Optional
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' Same precedence as the add builder: sales-and-purchase children are written only
                ' when salesOrPurchaseRetList is empty. The results of the children's
                ' BuildXml_ModRq calls are discarded.
                If salesOrPurchaseRetList.Count > 0 Then
                    For Each sopRet As SalesOrPurchaseRet In salesOrPurchaseRetList
                        sopRet.BuildXml_ModRq()
                    Next
                Else
                    If salesAndPurchaseRetList.Count > 0 Then
                        For Each sapRet As SalesAndPurchaseRet In salesAndPurchaseRetList
                            sapRet.BuildXml_ModRq()
                        Next
                    End If
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemOtherCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemOtherCharge", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
