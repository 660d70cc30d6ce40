' Holds one item-group line of a transaction and moves it between a database row and request XML.
' SetDataFromDB copies columns into the public string fields, turning DBNull into "" (or -1 for
' SeqNum). The two BuildXml methods then append an ItemGroupLine aggregate to the shared
' gXmlBuilder, treating "" as "not set". The add form also emits the fifteen custom fields as
' data-extension lines through the global gCustomFieldList, while the modify form leaves them out.
' Every method catches its own exceptions, logs them and records them with NewError instead of
' throwing, so callers see a partly filled object or partly written XML rather than an error.
Imports Enumerations

Public Class ItemGroupLineRet

    ''' <summary>
    ''' Created empty for every instance, so code that appends item lines needs no null check.
    ''' </summary>
    Public itemLineRetList As List(Of ItemLineRet) = New List(Of ItemLineRet)

    ''' <summary>
    ''' Used as the XML aggregate name opened and closed by both builders, and as the source name
    ''' passed to NewError from them.
    ''' </summary>
    Public Const TableNameQB As String = "ItemGroupLine"
    Public Const TableNameDB As String = "itemgrouplineret"

    ''' <summary>
    ''' "" is the default and also what SetDataFromDB stores for DBNull, and both builders skip
    ''' empty values, so an empty string consistently means the value is absent.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Kept as text even though it is numeric; the builders convert it with Decimal.Parse only when
    ''' it is non-empty.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public TotalAmount As String = ""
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
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number". It is both the default and the value stored for a DBNull
    ''' column.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so any row object exposing these columns works.
    ''' A missing column throws into the outer handler, and every field after that column keeps its
    ''' previous value.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try

            ' Each column follows the same pattern: DBNull becomes "", and anything else is
            ' converted to String by late binding on assignment.
            If IsDBNull(dr("TxnLineID")) Then
                Me.TxnLineID = ""
            Else
                Me.TxnLineID = dr("TxnLineID")
            End If

            If IsDBNull(dr("ItemRef_ListID")) Then
                Me.ItemRef_ListID = ""
            Else
                Me.ItemRef_ListID = dr("ItemRef_ListID")
            End If

            If IsDBNull(dr("ItemRef_FullName")) Then
                Me.ItemRef_FullName = ""
            Else
                Me.ItemRef_FullName = dr("ItemRef_FullName")
            End If


            If IsDBNull(dr("ItemGroupRef_ListID")) Then
                Me.ItemGroupRef_ListID = ""
            Else
                Me.ItemGroupRef_ListID = dr("ItemGroupRef_ListID")
            End If
            If IsDBNull(dr("ItemGroupRef_FullName")) Then
                Me.ItemGroupRef_FullName = ""
            Else
                Me.ItemGroupRef_FullName = dr("ItemGroupRef_FullName")
            End If

            ' MySQL and Oracle read the text from "Description"; Access and both SQL Server types
            ' read "Desc". Any other DbType leaves Desc unchanged, so a new database type needs
            ' its own case here.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL

                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Description")
                    End If

                Case DatabaseType.SQLServer

                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If

                Case DatabaseType.Azure

                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If

                Case DatabaseType.Access

                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Desc")
                    End If

                Case DatabaseType.Oracle

                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = dr("Description")
                    End If

            End Select

            ' Copied as text, so a numeric column value such as 2.5 arrives in its string form.
            ' BuildXml later parses it back to a Decimal.
            If IsDBNull(dr("Quantity")) Then
                Me.Quantity = ""
            Else
                Me.Quantity = dr("Quantity")
            End If

            If IsDBNull(dr("UnitOfMeasure")) Then
                Me.UnitOfMeasure = ""
            Else
                Me.UnitOfMeasure = dr("UnitOfMeasure")
            End If

            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then
                Me.OverrideUOMSetRef_ListID = ""
            Else
                Me.OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            End If

            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then
                Me.OverrideUOMSetRef_FullName = ""
            Else
                Me.OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            End If

            If IsDBNull(dr("TotalAmount")) Then
                Me.TotalAmount = ""
            Else
                Me.TotalAmount = dr("TotalAmount")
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

            ' The value is only stored here; neither builder in this class writes it to XML.
            If IsDBNull(dr("PARENT_IDKEY")) Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = dr("PARENT_IDKEY")
            End If


            ' A separate Try means a bad SeqNum is only logged, without NewError. SeqNum then
            ' keeps whatever value it had before, -1 on a fresh object, and the rest of the row
            ' has already been copied.
            Try

                If IsDBNull(dr("SeqNum")) Then
                    Me.SeqNum = -1
                Else
                    ' A value such as "3" gives 3. Text with a fraction, such as "3.5", or a
                    ' number outside the Integer range throws into the inner handler.
                    Me.SeqNum = Integer.Parse(dr("SeqNum"))
                End If

            Catch ex1 As Exception
                glog.LogEntry(gError, ex1.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception

            ' The error is logged and recorded but not rethrown, so the caller continues with
            ' whatever fields were set before the failure.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemGroupLineRet", gMyName, False)
            NewError("ItemGroupLineRet", "SetDataFromDB", ex.Message, "")

        End Try

    End Sub

    ''' <summary>
    ''' Writes a complete ItemGroupLine aggregate for an add request: ItemRef, then Quantity, then
    ''' UnitOfMeasure, then one data-extension line per custom field. Desc, TotalAmount and the
    ''' group reference are never written.
    ''' </summary>
    Public Sub BuildXml_AddRq()

        Try

            With gXmlBuilder

                .OpenAggregateOnly(ItemGroupLineRet.TableNameQB, "", "", "")

                ' ItemRef
                If Me.ItemRef_ListID <> "" Or Me.ItemRef_FullName <> "" Then

                    .OpenAggregateOnly("ItemRef", "", "", "")

                    If Me.ItemRef_ListID <> "" Then
                        .CreateElement("ListID", Me.ItemRef_ListID)
                    End If

                    If Me.ItemRef_FullName <> "" And Me.ItemRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemRef_FullName)
                    End If

                    .EndAggregate("ItemRef")

                End If

                ' Quantity
                If Me.Quantity <> "" Then
                    ' Decimal.Parse follows the current culture, and non-numeric text throws. The
                    ' handler then logs the error, and neither the later elements nor the closing
                    ' EndAggregate are written.
                    .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Me.Quantity)))
                End If

                ' UnitOfMeasure
                If Me.UnitOfMeasure <> "" Then
                    .CreateElement("UnitOfMeasure", Me.UnitOfMeasure)
                End If

                ' The loop below reads gCustomFieldList, which is global, so this call must come
                ' first and refill it for this line before the list is read.
                CustomFieldsListMaker(Me.CustomField1, Me.CustomField2, Me.CustomField3, Me.CustomField4, Me.CustomField5,
                                      Me.CustomField6, Me.CustomField7, Me.CustomField8, Me.CustomField9, Me.CustomField10,
                                      Me.CustomField11, Me.CustomField12, Me.CustomField13, Me.CustomField14, Me.CustomField15)

                ' position counts from 1 for BuildDataExtAddLineRet while the list is zero-based,
                ' hence position - 1. For example, three entries give calls with positions 1, 2
                ' and 3 for indexes 0, 1 and 2. An empty list skips the loop.
                For position As Integer = 1 To gCustomFieldList.Count
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next

                ' Must pair with the opening call above. Every optional element between them is
                ' conditional, so an object with all fields empty still produces an empty
                ' ItemGroupLine aggregate.
                .EndAggregate(ItemGroupLineRet.TableNameQB)

            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemGroupLine", gMyName, False)
            NewError(ItemGroupLineRet.TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same ItemRef, Quantity and UnitOfMeasure logic as BuildXml_AddRq, but no custom-field data
    ''' extensions are written, so changing those values needs a separate path.
    ''' </summary>
    Public Sub BuildXml_ModRq()

        Try

            With gXmlBuilder

                .OpenAggregateOnly(ItemGroupLineRet.TableNameQB, "", "", "")

                ' ItemRef
                If Me.ItemRef_ListID <> "" Or Me.ItemRef_FullName <> "" Then

                    .OpenAggregateOnly("ItemRef", "", "", "")

                    If Me.ItemRef_ListID <> "" Then
                        .CreateElement("ListID", Me.ItemRef_ListID)
                    End If

                    ' FullName is used only as a fallback when no ListID is present, matching the
                    ' add request.
                    If Me.ItemRef_FullName <> "" And Me.ItemRef_ListID = "" Then
                        .CreateElement("FullName", Me.ItemRef_FullName)
                    End If

                    .EndAggregate("ItemRef")

                End If

                ' Subject to the same culture-dependent Decimal.Parse as the add request. A parse
                ' failure skips UnitOfMeasure and the closing aggregate.
                If Me.Quantity <> "" Then
                    .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Me.Quantity)))
                End If

                If Me.UnitOfMeasure <> "" Then
                    .CreateElement("UnitOfMeasure", Me.UnitOfMeasure)
                End If

                .EndAggregate(ItemGroupLineRet.TableNameQB)

            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemGroupLine", gMyName, False)
            NewError(ItemGroupLineRet.TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True as soon as any of the fifteen custom fields is non-empty, checking them in
    ''' numeric order. A field holding only spaces counts as data, because only an exact "" is
    ''' treated as empty.
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean

        If Me.CustomField1 <> "" Then Return True
        If Me.CustomField2 <> "" Then Return True
        If Me.CustomField3 <> "" Then Return True
        If Me.CustomField4 <> "" Then Return True
        If Me.CustomField5 <> "" Then Return True
        If Me.CustomField6 <> "" Then Return True
        If Me.CustomField7 <> "" Then Return True
        If Me.CustomField8 <> "" Then Return True
        If Me.CustomField9 <> "" Then Return True
        If Me.CustomField10 <> "" Then Return True
        If Me.CustomField11 <> "" Then Return True
        If Me.CustomField12 <> "" Then Return True
        If Me.CustomField13 <> "" Then Return True
        If Me.CustomField14 <> "" Then Return True
        If Me.CustomField15 <> "" Then Return True

        ' Reached only when all fifteen fields are "", for example on a fresh object or after a
        ' row where every custom column was DBNull.
        Return False

    End Function


End Class
