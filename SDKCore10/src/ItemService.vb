''' <summary>
''' ItemService holds one service-item record as plain strings, loaded from a database row and
''' written out as XML elements for an add or a modify request. SetDataFromDB fills the fields and
''' sets the global gIDKEYUpdating, which every error message in the class then uses.
''' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq returns the validation messages joined together,
''' or "" when the record passes. BuildXml_AddRq or BuildXml_ModRq then appends the record's
''' elements to the shared gXmlBuilder and lets the child entries of one list write theirs. Every
''' method catches its own exceptions, logs them and calls NewError instead of rethrowing.
''' </summary>
Public Class ItemService
    'Response
    Public salesAndPurchaseRetList As New List(Of SalesAndPurchaseRet)
    Public salesOrPurchaseRetList As New List(Of SalesOrPurchaseRet)

    ''' <summary>
    ''' Every field is a string, and "" means "not set". The builders skip empty fields, so an empty
    ''' value is never sent and cannot be used to clear a value on the other side.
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
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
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
    ''' The row is late bound and read by column name, so each of the listed columns must exist in
    ''' it. A missing column raises an exception that the Catch handles. Fields assigned before the
    ''' failure keep their new values, and later fields keep whatever they held before. Non-null
    ''' values are converted to String on assignment, so a numeric Sublevel of 1 becomes "1".
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            ' This is set right after ListID so that any later error in this call, or in the check
            ' and build methods, is reported against this record. It is a global, so loading
            ' another record overwrites it.
            gIDKEYUpdating = ListID

            ' Each column follows the same pattern: a DBNull value becomes "", so the builders
            ' treat that field as not set.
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
                ' Operation is the only field that is normalized. It is lowercased, so a stored
                ' "ADD" becomes "add", while all other fields keep their stored case.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' Nothing is rethrown, so a caller learns of the failure only through this log entry
            ' and the NewError record. The object may be left holding a mix of new and earlier
            ' values.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemService: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemService", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    ''' <summary>
    ''' The messages are concatenated with no separator. An empty result means the record may be
    ''' sent as an add request, and any non-empty text, including an exception message, means it
    ''' should not be.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim e As String = ""
            ' Name is the only field an add request requires here. The other fields are written
            ' only when they are set.
            If Name = "" Then
                e = e & "To add an ItemService record, you need to enter a name."
            End If
            'you can never link a SalesOrPurchase and a SalesAndPurchase
            If salesOrPurchaseRetList.Count = 1 And salesAndPurchaseRetList.Count = 1 Then
                e = e & "You can either link up 1 SalesOrPurchase or 1 SalesAndPurchase. You are linking 1 of each one."
            End If
            Return e
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemService: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemService", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the contract that any non-empty result blocks
            ' sending.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A modify request needs ListID and EditSequence instead of Name. If both are empty, the
    ''' result is the two messages run together in that order.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim e As String = ""
            If ListID = "" Then
                e = e & "To update an ItemService record, you have to provide a valid ListID."
            End If
            ' EditSequence is checked only for being non-empty. Its value is passed through
            ' unchanged by BuildXml_ModRq.
            If EditSequence = "" Then
                e = e & "To update an ItemService record, you have to provide a valid EditSequence."
            End If
            'you can never link a SalesOrPurchase and a SalesAndPurchase
            If salesOrPurchaseRetList.Count = 1 And salesAndPurchaseRetList.Count = 1 Then
                e = e & "You can either link up 1 SalesOrPurchase or 1 SalesAndPurchase. You are linking 1 of each one."
            End If
            Return e

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemService: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemService", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Elements are appended to whatever is currently open in the shared gXmlBuilder, in the fixed
    ''' order below, so the caller must have the enclosing request open first. Returns "" on success
    ''' or the exception message on failure, and in that case the builder may hold a partly written
    ''' record.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)

                ' The BarCode aggregate is opened only if at least one of its three fields is set,
                ' so an empty aggregate is never written. The two flags go through QBFormatBoolean
                ' rather than being written as stored.
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                ' Each reference aggregate carries either ListID or FullName, never both. ListID
                ' takes precedence, so ListID "X" with FullName "Y" writes only ListID "X".
                ' FullName is used only when ListID is empty.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If

                If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                    If UnitOfMeasureSetRef_ListID <> "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                'Australian or Canadian or UK company...
                If gQBAU Or gQBCA Or gQBUK Then
                    ' IsTaxIncluded is written only when one of the three region flags is set.
                    ' Otherwise the field is ignored even if it holds a value.
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If

                ' This follows the same ListID-over-FullName rule as the other references.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' ExternalGUID is written only in the add request. BuildXml_ModRq never writes it.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

                ' Every entry of the chosen list writes its own add elements into the same
                ' builder, in list order. If salesOrPurchaseRetList has entries,
                ' salesAndPurchaseRetList is ignored entirely.
                If salesOrPurchaseRetList.Count > 0 Then
                    For Each salesOrPurchaseRet As SalesOrPurchaseRet In salesOrPurchaseRetList
                        salesOrPurchaseRet.BuildXml_AddRq()
                    Next
                ElseIf salesAndPurchaseRetList.Count > 0 Then
                    For Each salesAndPurchaseRet As SalesAndPurchaseRet In salesAndPurchaseRetList
                        salesAndPurchaseRet.BuildXml_AddRq()
                    Next
                End If

            End With
            ' An empty string tells the caller that building succeeded.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemService: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemService", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' This follows the same layout as BuildXml_AddRq, with ListID and EditSequence first.
    ''' ExternalGUID is left out, and at most one child entry is written. The result is "" on
    ''' success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder

                ' These two values are skipped when empty rather than rejected.
                ' CheckBeforeSend_ModRq is what reports them missing, so it should run before this
                ' method.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)

                ' The BarCode aggregate uses the same rules as in the add request: it is written
                ' only if some field is set, and its flags are formatted as booleans.
                If BarCodeValue <> "" Or AssignEvenIfUsed <> "" Or AllowOverride <> "" Then
                    .OpenAggregateOnly("BarCode", "", "", "")
                    If BarCodeValue <> "" Then .CreateElement("BarCodeValue", BarCodeValue)
                    If AssignEvenIfUsed <> "" Then .CreateElement("AssignEvenIfUsed", .QBFormatBoolean(AssignEvenIfUsed))
                    If AllowOverride <> "" Then .CreateElement("AllowOverride", .QBFormatBoolean(AllowOverride))
                    .EndAggregate("BarCode")
                End If
                ' IsActive is written only when set, so leaving it empty keeps the existing state
                ' rather than changing it.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                ' This follows the same ListID-over-FullName choice as in the add request.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If

                If UnitOfMeasureSetRef_ListID <> "" Or UnitOfMeasureSetRef_FullName <> "" Then
                    .OpenAggregateOnly("UnitOfMeasureSetRef", "", "", "")
                    If UnitOfMeasureSetRef_ListID <> "" Then .CreateElement("ListID", UnitOfMeasureSetRef_ListID)
                    If UnitOfMeasureSetRef_FullName <> "" And UnitOfMeasureSetRef_ListID = "" Then .CreateElement("FullName", UnitOfMeasureSetRef_FullName)
                    .EndAggregate("UnitOfMeasureSetRef")
                End If

                'Australian or Canadian or UK company...
                If gQBAU Or gQBCA Or gQBUK Then
                    ' This uses the same region gate as the add request, so IsTaxIncluded cannot
                    ' be changed for other companies.
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If

                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' Exit For stops after the first entry, so a modify request carries at most one
                ' child. A list of three writes only its first entry, whereas the add request
                ' writes all of them.
                If salesOrPurchaseRetList.Count > 0 Then
                    For Each salesOrPurchaseRet As SalesOrPurchaseRet In salesOrPurchaseRetList
                        salesOrPurchaseRet.BuildXml_ModRq()
                        Exit For
                    Next
                ElseIf salesAndPurchaseRetList.Count > 0 Then
                    For Each salesAndPurchaseRet As SalesAndPurchaseRet In salesAndPurchaseRetList
                        salesAndPurchaseRet.BuildXml_ModRq()
                        Exit For
                    Next
                End If

            End With


            Return ""
        Catch ex As Exception
            ' The logged method name matches the one passed to NewError here, which the add
            ' builder does not do for its own name.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemService: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemService", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
