Imports Enumerations
Imports SDKDB
''' <summary>
''' Holds one sales tax code record as strings, where "" means no value; the builders below skip any
''' field left as "".
''' </summary>
Public Class SalesTaxCode
    '-----------------------------------------------------------------------------------
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Paired with ListID as the two values CheckBeforeSend_ModRq requires; BuildXml_ModRq writes
    ''' both of them ahead of every other field.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' IsActive and IsTaxable stay as the database text and are only turned into the request's
    ''' boolean form by QBFormatBoolean when a builder writes them.
    ''' </summary>
    Public IsActive As String = ""
    Public IsTaxable As String = ""
    Public Desc As String = ""
    Public ItemPurchaseTaxRef_ListID As String = ""
    Public ItemPurchaseTaxRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    '------------------------------------------------------------------------
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Each column is copied the same way: a database null becomes "" and any other value is
        ' converted to String on assignment, because dr is late-bound as Object. If any step
        ' throws, the Catch logs it and the Sub returns normally. Fields read before the failure
        ' then hold the new row's values, while the rest keep whatever they held before.
        Try

            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set first so that errors logged by any later step name this record. If reading
            ' ListID itself fails, the key of the previous record is logged.
            gIDKEYUpdating = ListID

            ' TimeCreated and TimeModified are kept as the text the database returns; no date
            ' parsing or formatting happens here.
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

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("IsTaxable")) Then
                IsTaxable = ""
            Else
                IsTaxable = dr("IsTaxable")
            End If

            '-----------
            Select Case gDatabaseSchema.DbType
                ' The description column name depends on the database: SQL Server, PostgreSQL and
                ' Azure read Desc, while MySQL and Oracle read Description. For a DbType not
                ' listed, no case runs and Desc keeps its previous value.
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.PostgreSQL
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select
            '-----------


            If IsDBNull(dr("ItemPurchaseTaxRef_ListID")) Then
                ItemPurchaseTaxRef_ListID = ""
            Else
                ItemPurchaseTaxRef_ListID = dr("ItemPurchaseTaxRef_ListID")
            End If

            If IsDBNull(dr("ItemPurchaseTaxRef_FullName")) Then
                ItemPurchaseTaxRef_FullName = ""
            Else
                ItemPurchaseTaxRef_FullName = dr("ItemPurchaseTaxRef_FullName")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If

            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Stored lowercased, so comparisons against it need lowercase values.
                Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            ' The error is logged and passed to NewError under the record key, then swallowed, so
            ' the caller of this Sub gets no return value or exception showing that loading
            ' stopped partway.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesTaxCode: " & gIDKEYUpdating, gMyName)
            NewError("SalesTaxCode", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    '----------------------------------------------------------------------------
    Public Function CheckBeforeSend_AddRq() As String
        ' Checks only the fields an add needs. Messages are appended with no separator, so with
        ' Name and IsTaxable both empty the result is the two sentences run together. An empty
        ' result means the record passed.
        Try
            Dim errMsg As String = ""

            If Name = "" Then
                errMsg = errMsg & "To add a SalesTaxCode record, you need to enter a name."
            End If

            ' Only emptiness is tested here; whatever text IsTaxable holds is left to
            ' QBFormatBoolean when the request is built.
            If IsTaxable = "" Then
                errMsg = errMsg & "To add a SalesTaxCode record, you need to enter IsTaxable value."
            End If

            Return errMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesTaxCode: " & gIDKEYUpdating, gMyName)
            NewError("SalesTaxCode", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' An exception also yields a non-empty string, so a caller that treats any non-empty
            ' result as a failure stops in this case too.
            Return ex.Message
        End Try
    End Function

    '-------------------------------------------------------------------------------------
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errMsg As String = ""
            ' Both keys are checked independently, so both messages appear when both are empty. No
            ' other field is required, since BuildXml_ModRq sends only the fields that are filled.
            If ListID = "" Then
                errMsg = errMsg & "To update a SalesTaxCode record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errMsg = errMsg & "To update a SalesTaxCode record, you have to provide a valid EditSequence."
            End If
            Return errMsg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. SalesTaxCode: " & gIDKEYUpdating, gMyName)
            NewError("SalesTaxCode", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    '-----------------------------------------------------------------------------------
    Public Function BuildXml_AddRq() As String
        ' Writes the child elements into the shared gXmlBuilder in the outline's order, because
        ' each call emits its element in sequence. The enclosing SalesTaxCodeAddRq and
        ' SalesTaxCodeAdd elements are not written in this method. Returns "" on success or the
        ' exception message on failure. It does no validation of its own; CheckBeforeSend_AddRq is
        ' the check for Name and IsTaxable.
        Try
            'ADD FUNCTION
            With gXmlBuilder

                '<SalesTaxCodeAddRq>
                '<SalesTaxCodeAdd><Name></Name>
                '<IsActive></IsActive>
                '<IsTaxable></IsTaxable>
                '<Desc></Desc>
                '<ItemPurchaseTaxRef><ListID></ListID>
                '<FullName></FullName></ItemPurchaseTaxRef>
                '<ItemSalesTaxRef><ListID></ListID>
                '<FullName></FullName></ItemSalesTaxRef></SalesTaxCodeAdd>
                '</SalesTaxCodeAddRq>


                If Name <> "" Then .CreateElement("Name", Name)
                ' Only non-empty fields become elements, so for an add a field left as "" is
                ' simply absent from the request.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If IsTaxable <> "" Then .CreateElement("IsTaxable", .QBFormatBoolean(IsTaxable))

                If Desc <> "" Then
                    If Desc <> "" Then .CreateElement("Desc", Desc)
                End If

                ' The reference aggregate is opened only when it will hold at least one child, so
                ' no empty element is sent.
                If ItemPurchaseTaxRef_ListID <> "" Or ItemPurchaseTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemPurchaseTaxRef", "", "", "")
                    If ItemPurchaseTaxRef_ListID <> "" Then .CreateElement("ListID", ItemPurchaseTaxRef_ListID)
                    ' ListID takes priority, so only one of ListID and FullName is ever sent. With
                    ' both filled, FullName is dropped.
                    If ItemPurchaseTaxRef_FullName <> "" And ItemPurchaseTaxRef_ListID = "" Then .CreateElement("FullName", ItemPurchaseTaxRef_FullName)
                    .EndAggregate("ItemPurchaseTaxRef")
                End If

                ' Worked case: ItemSalesTaxRef_ListID empty and ItemSalesTaxRef_FullName filled
                ' gives an ItemSalesTaxRef holding only FullName. With both empty, no
                ' ItemSalesTaxRef is written at all.
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
            End With

            ' Success is signalled by "", the same convention the CheckBeforeSend functions use,
            ' so callers can test every step the same way.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesTaxCode: " & gIDKEYUpdating, gMyName)
            NewError("SalesTaxCode", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    '-------------------------------------------------------------------
    Public Function BuildXml_ModRq() As String
        ' Like BuildXml_AddRq, it writes only the inner fields into gXmlBuilder and returns "" or
        ' the exception message. It does not validate; CheckBeforeSend_ModRq is the check that
        ' ListID and EditSequence are present.
        Try
            With gXmlBuilder
                '<SalesTaxCodeModRq>
                '<SalesTaxCodeMod>
                '<ListID></ListID>
                '<EditSequence></EditSequence>
                '<Name></Name>
                '<IsActive></IsActive>
                '<IsTaxable></IsTaxable>
                '<Desc></Desc>
                '<ItemPurchaseTaxRef><ListID></ListID>
                '<FullName></FullName></ItemPurchaseTaxRef>
                '<ItemSalesTaxRef><ListID></ListID>
                '<FullName></FullName></ItemSalesTaxRef></SalesTaxCodeMod>
                '</SalesTaxCodeModRq>

                If ListID <> "" Then .CreateElement("ListID", ListID)
                ' EditSequence goes right after ListID, following the outline's element order,
                ' since elements come out in the order of these calls.
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' Because empty fields are omitted, an update can change a value but can never
                ' clear it to empty.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If IsTaxable <> "" Then .CreateElement("IsTaxable", .QBFormatBoolean(IsTaxable))
                If Desc <> "" Then .CreateElement("Desc", Desc)

                ' Same rule as in the add request: ListID wins over FullName inside each
                ' reference.
                If ItemPurchaseTaxRef_ListID <> "" Or ItemPurchaseTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemPurchaseTaxRef", "", "", "")
                    If ItemPurchaseTaxRef_ListID <> "" Then .CreateElement("ListID", ItemPurchaseTaxRef_ListID)
                    If ItemPurchaseTaxRef_FullName <> "" And ItemPurchaseTaxRef_ListID = "" Then .CreateElement("FullName", ItemPurchaseTaxRef_FullName)
                    .EndAggregate("ItemPurchaseTaxRef")
                End If

                ' Each reference aggregate is built independently. The purchase and sales
                ' references can therefore use different identifiers, for instance ListID in one
                ' and FullName in the other.
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesTaxCode: " & gIDKEYUpdating, gMyName)
            NewError("SalesTaxCode", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the other methods, the error is recorded against gIDKEYUpdating. That holds
            ' whatever key was last assigned to it, which SetDataFromDB sets to the ListID it
            ' reads, not necessarily this object's ListID.
            Return ex.Message
        End Try
    End Function


End Class
