''' <summary>
''' Holds one per-item entry of a price level as text fields, loads it from a database row, checks
''' it and writes it into the shared gXmlBuilder as a PriceLevelPerItem aggregate. The usual path is
''' SetDataFromDB or direct field assignment, then a CheckBeforeSend method that appends problems to
''' a caller's string, then the matching BuildXml method. The Add and Mod variants apply the same
''' rules and emit the same elements; only message wording and log text differ. Failures are logged
''' through glog and reported through NewError instead of being thrown.
''' </summary>
Public Class PriceLevelPerItemRet

    ''' <summary>
    ''' Passed as the table name to NewError whenever a method here catches an exception.
    ''' </summary>
    Public Const TableNameQB As String = "PriceLevelPerItemRet"
    Public Const TableNameDB As String = "pricelevelperitemret"

    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    ''' <summary>
    ''' Amounts are kept as text, and an empty string means not set; the BuildXml methods run
    ''' Decimal.Parse on any non-empty value, so these must hold numeric text when filled.
    ''' </summary>
    Public CustomPrice As String = ""
    Public CustomPricePercent As String = ""
    Public AdjustPercentage As String = ""
    Public AdjustRelativeTo As String = ""
    'Parent class
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number, both before loading and when the column is DB null.
    ''' </summary>
    Public SeqNum As Integer = -1


    ''' <summary>
    ''' dr is read late-bound by column name, so any object with a string-keyed default indexer
    ''' works. A missing column throws into the outer Catch, so fields read before it are updated
    ''' and the rest keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If

            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If


            If IsDBNull(dr("CustomPrice")) Then
                CustomPrice = ""
            Else
                CustomPrice = dr("CustomPrice")
            End If

            If IsDBNull(dr("CustomPricePercent")) Then
                CustomPricePercent = ""
            Else
                CustomPricePercent = dr("CustomPricePercent")
            End If

            If IsDBNull(dr("AdjustPercentage")) Then
                AdjustPercentage = ""
            Else
                AdjustPercentage = dr("AdjustPercentage")
            End If

            If IsDBNull(dr("AdjustRelativeTo")) Then
                AdjustRelativeTo = ""
            Else
                AdjustRelativeTo = dr("AdjustRelativeTo")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' A separate Try means a bad SeqNum is only logged, not passed to NewError, and SeqNum
            ' keeps its previous value.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' CStr first lets both numeric and text columns work, e.g. 7 becomes "7" and
                    ' then 7; a value like "3.0" fails Integer.Parse.
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Messages are appended with no separator and BeforeSend is never cleared here, so two
    ''' failures produce two sentences run together after any earlier text.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend &= "To add a PriceLevelPerItemRet record, you need to enter the ItemRef ListID or FullName."
            End If

            ' This passes when CustomPrice or CustomPricePercent is set, or when both Adjust fields
            ' are set. One Adjust field alone is not enough.
            If CustomPrice = "" And CustomPricePercent = "" Then
                ' Example: with no custom values, AdjustPercentage "10" and AdjustRelativeTo ""
                ' fail this test and add the message.
                If AdjustPercentage = "" Or AdjustRelativeTo = "" Then
                    BeforeSend &= "To add a PriceLevelPerItemRet record, you need to enter the AdjustPercentage and AdjustRelativeTo."
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PriceLevelPerItemRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same two rules as CheckBeforeSend_AddRq, with update wording.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then
                BeforeSend &= "To update a PriceLevelPerItemRet record, you need to enter the ItemRef ListID or FullName."
            End If

            If CustomPrice = "" And CustomPricePercent = "" Then
                If AdjustPercentage = "" Or AdjustRelativeTo = "" Then
                    BeforeSend &= "To update a PriceLevelPerItemRet record, you need to enter the AdjustPercentage and AdjustRelativeTo."
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. PriceLevelPerItemRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("PriceLevelPerItem", "", "", "")
                ' ItemRef is written only when one identifier is set, and ListID wins, so setting
                ' both sends only ListID.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                ' CustomPrice outranks CustomPricePercent, and either one suppresses the Adjust
                ' pair; e.g. CustomPrice "12.5" with AdjustPercentage "5" emits only CustomPrice.
                If CustomPrice <> "" Or CustomPricePercent <> "" Then
                    If CustomPrice <> "" Then
                        ' Decimal.Parse uses the current culture; if it throws, control jumps to
                        ' the Catch and EndAggregate for PriceLevelPerItem is not reached.
                        .CreateElement("CustomPrice", .QBFormatPrice(Decimal.Parse(CustomPrice)))
                    Else
                        If CustomPricePercent <> "" Then .CreateElement("CustomPricePercent", .QBFormatDecimal(Decimal.Parse(CustomPricePercent)))
                    End If
                Else
                    ' Each Adjust field is written on its own, so if validation was skipped a lone
                    ' AdjustPercentage is still emitted.
                    If AdjustPercentage <> "" Then .CreateElement("AdjustPercentage", .QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                    If AdjustRelativeTo <> "" Then .CreateElement("AdjustRelativeTo", AdjustRelativeTo)
                End If
                .EndAggregate("PriceLevelPerItem")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Emits exactly the same elements, in the same order and priority, as BuildXml_AddRq.
    ''' </summary>
    Public Sub BuildXml_ModRq()

        Try
            With gXmlBuilder
                .OpenAggregateOnly("PriceLevelPerItem", "", "", "")
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If CustomPrice <> "" Or CustomPricePercent <> "" Then
                    If CustomPrice <> "" Then
                        .CreateElement("CustomPrice", .QBFormatPrice(Decimal.Parse(CustomPrice)))
                    Else
                        If CustomPricePercent <> "" Then .CreateElement("CustomPricePercent", .QBFormatDecimal(Decimal.Parse(CustomPricePercent)))
                    End If
                Else
                    If AdjustPercentage <> "" Then .CreateElement("AdjustPercentage", .QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                    If AdjustRelativeTo <> "" Then .CreateElement("AdjustRelativeTo", AdjustRelativeTo)
                End If
                .EndAggregate("PriceLevelPerItem")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. PriceLevelPerItemRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try

    End Sub

End Class
