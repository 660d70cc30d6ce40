''' <summary>
'''  BillingRatePerItemRet supports the following QB methods: Add, Query - BillingRateQueryRq (not implemented), Mod(not implemented), and Delete(not implemented).
'''  For information about the QB methods you can view the QB online help.
''' </summary>
'''<reference>https://developer-static.intuit.com/qbsdk-current/common/newosr/jpg/bil_768045_1595732.gif</reference> 
Public Class BillingRatePerItemRet
    ''' <summary>
    ''' TableNameQB is also passed to NewError as the source name in every error this class reports.
    ''' </summary>
    Public Const TableNameQB As String = "BillingRatePerItemRet"
    Public Const TableNameDB As String = "billingrateperitemret"

    ''' <summary>
    ''' When both ItemRef fields are set, BuildXml_AddRq writes only the ListID.
    ''' </summary>
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    ''' <summary>
    ''' CustomRate and CustomRatePercent form one alternative, and AdjustPercentage with
    ''' AdjustBillingRateRelativeTo forms the other. BuildXml_AddRq writes the adjust pair only when
    ''' both custom fields are empty. Values are kept as text and parsed only when the XML is built.
    ''' </summary>
    Public CustomRate As String = ""
    Public CustomRatePercent As String = ""
    Public AdjustPercentage As String = ""
    Public AdjustBillingRateRelativeTo As String = ""

    'Helper fields
    Public PARENT_IDKEY As String = ""
    'Helper field to identify when the record was captured
    'It helps to put the records in the right order. Some QB processes depend on the order of the records
    Public SeqNum As Integer = -1 'Integer

    ''' <summary>
    ''' Reads one child row, turning DBNull into an empty string for text fields and -1 for SeqNum.
    ''' AdjustBillingRateRelativeTo is read last, after PARENT_IDKEY, so a missing PARENT_IDKEY
    ''' column leaves it at its previous value.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = CStr(dr("ItemRef_ListID"))
            End If

            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = CStr(dr("ItemRef_FullName"))
            End If

            If IsDBNull(dr("CustomRate")) Then
                CustomRate = ""
            Else
                CustomRate = CStr(dr("CustomRate"))
            End If

            If IsDBNull(dr("CustomRatePercent")) Then
                CustomRatePercent = ""
            Else
                CustomRatePercent = CStr(dr("CustomRatePercent"))
            End If

            If IsDBNull(dr("AdjustPercentage")) Then
                AdjustPercentage = ""
            Else
                AdjustPercentage = CStr(dr("AdjustPercentage"))
            End If

            ' The inner Try lets a bad SeqNum be only logged: SeqNum keeps its previous value (-1
            ' on a new object), the rest of the row is still read, and no NewError is raised.
            Try

                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' The value is parsed from its text form, so "7" gives 7, while "7.0" or an
                    ' empty string throws and is caught just below.
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If

            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try


            'items for reference and not for BuildXmlAddRq
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CStr(dr("PARENT_IDKEY"))
            End If

            If IsDBNull(dr("AdjustBillingRateRelativeTo")) Then
                AdjustBillingRateRelativeTo = ""
            Else
                AdjustBillingRateRelativeTo = CStr(dr("AdjustBillingRateRelativeTo"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillingRatePerItemRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Appends any problems to the caller's string and adds nothing when the record is valid. Only
    ''' the exception path inserts a line break before its message.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            '-----------------------------------------------------------------------------------------------------------
            'You need to enter a ItemRef ListID or FullName.
            If ItemRef_ListID = "" And ItemRef_FullName = "" Then BeforeSend &= "To add a BillingRatePerItemRet, you need to enter a ItemRef ListID or FullName."

            'You need to enter AdjustPercentage and AdjustBillingRateRelativeTo when CustomRate and CustomRatePercent are null
            If CustomRate = "" And CustomRatePercent = "" Then
                ' The message is added only when both adjust fields are empty, so a record with
                ' just one of AdjustPercentage or AdjustBillingRateRelativeTo passes this check.
                If AdjustPercentage = "" And AdjustBillingRateRelativeTo = "" Then BeforeSend &= "To add a BillingRatePerItemRet, you need to enter AdjustPercentage and AdjustBillingRateRelativeTo when CustomRate and CustomRatePercent are null."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillingRatePerItemRet", gMyName, False)
            ' A line break keeps the exception text apart from messages already collected.
            BeforeSend &= Environment.NewLine & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one BillingRatePerItem aggregate into the shared gXmlBuilder, in the position where
    ''' the parent BillingRate.BuildXml_AddRq calls it. Errors are logged and recorded but not
    ''' returned, so the parent's result stays "" even when this child fails.
    ''' </summary>
    Public Sub BuildXml_AddRq()

        Try
            With gXmlBuilder
                '------------------------------------------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------------------------------------------
                .OpenAggregateOnly("BillingRatePerItem", "", "", "")

                '------------------------------------------------------------------------------------------------------------------------------------
                'ItemRef
                '------------------------------------------------------------------------------------------------------------------------------------
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    ' The ItemRef aggregate is opened only when at least one reference field has a
                    ' value, so a record with neither field produces no ItemRef at all.
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                    End If

                    ' FullName is written only when ListID is empty, so ListID wins whenever both
                    ' are present.
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                    End If
                    .EndAggregate("ItemRef")
                End If

                ' At most one of the two custom values is written, with CustomRate preferred. A
                ' CustomRatePercent is dropped whenever CustomRate also has a value.
                If CustomRate <> "" Or CustomRatePercent <> "" Then
                    'OR.BillingRatePerItemAddOrAdjust
                    '------------------------------------------------------------------------------------------------------------------------------------
                    'CustomRate
                    '------------------------------------------------------------------------------------------------------------------------------------
                    If CustomRate <> "" Then
                        ' The rate is formatted as a price. For example, "40" is parsed to 40 and
                        ' passed through QBFormatPrice.
                        .CreateElement("CustomRate", .QBFormatPrice(Decimal.Parse(CustomRate)))
                    Else
                        '------------------------------------------------------------------------------------------------------------------------------------
                        'CustomRatePercent
                        '------------------------------------------------------------------------------------------------------------------------------------
                        If CustomRatePercent <> "" Then
                            ' A percentage uses decimal formatting rather than price formatting,
                            ' so "15" is parsed to 15 and passed through QBFormatDecimal.
                            .CreateElement("CustomRatePercent", .QBFormatDecimal(Decimal.Parse(CustomRatePercent)))
                        End If

                    End If
                Else
                    'OR.BillingRatePerItemAddOrAdjust
                    '------------------------------------------------------------------------------------------------------------------------------------
                    'AdjustPercentage
                    '------------------------------------------------------------------------------------------------------------------------------------
                    If AdjustPercentage <> "" Then
                        ' Each adjust field is written independently, so one can appear without
                        ' the other.
                        .CreateElement("AdjustPercentage", .QBFormatDecimal(Decimal.Parse(AdjustPercentage)))
                    End If
                    '------------------------------------------------------------------------------------------------------------------------------------
                    'AdjustBillingRateRelativeTo
                    '------------------------------------------------------------------------------------------------------------------------------------
                    If AdjustBillingRateRelativeTo <> "" Then
                        ' Passed through as stored, without parsing or formatting.
                        .CreateElement("AdjustBillingRateRelativeTo", AdjustBillingRateRelativeTo)
                    End If

                End If
                ' The aggregate is closed even when only the ItemRef, or nothing at all, was
                ' written inside it.
                .EndAggregate("BillingRatePerItem")

                '------------------------------------------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------------------------------------------

            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BillingRatePerItemRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub


End Class
