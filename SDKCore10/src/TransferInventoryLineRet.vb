''' <summary>
''' Holds one inventory-transfer line as text fields, fills them from a database row, and writes
''' them into the shared gXmlBuilder as an add line or a modify line. A row is read into the fields
''' by SetDataFromDB. For a modify, CheckBeforeSend_ModRq can report a missing TxnLineID before
''' BuildXml_ModRq writes the line. Empty text means "not set" everywhere, and both builders skip
''' unset fields. Each reference is written by ListID, or by FullName only when ListID is empty, and
''' a serial number takes precedence over a lot number. Every method catches its own exceptions,
''' logs them through glog and NewError, and does not rethrow, so callers carry on after a failure.
''' </summary>
Public Class TransferInventoryLineRet

    ''' <summary>
    ''' Passed as the source name to NewError in every catch block of this class.
    ''' </summary>
    Public Const TableNameQB As String = "TransferInventoryLineRet"
    Public Const TableNameDB As String = "transferinventorylineret"

    ''' <summary>
    ''' The builders treat "" as absent. Any field left at "" produces no element.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    ''' <summary>
    ''' Kept as text. It is parsed to Decimal only inside the two builders.
    ''' </summary>
    Public QuantityTransferred As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public FromInvSiteLocRef_ListID As String = ""
    Public FromInvSiteLocRef_FullName As String = ""
    Public ToInvSiteLocRef_ListID As String = ""
    Public ToInvSiteLocRef_FullName As String = ""

    '
    ' DBFields
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number". SetDataFromDB sets -1 on DBNull, and neither builder reads
    ''' SeqNum or PARENT_IDKEY.
    ''' </summary>
    Public SeqNum As Integer = -1

    '---------------------------------------------------------------------
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is late-bound and indexed by column name. A missing column or a failed conversion
        ' jumps to the outer catch, so fields assigned before that column keep their new values
        ' and later fields keep whatever they held before.
        Try
            '------------------------------DB field
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            '------------------------------
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            '------------------------------
            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            '------------------------------
            If IsDBNull(dr("QuantityTransferred")) Then
                QuantityTransferred = ""
            Else
                QuantityTransferred = (dr("QuantityTransferred"))
            End If
            '------------------------------
            If IsDBNull(dr("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = (dr("SerialNumber"))
            End If
            '------------------------------
            If IsDBNull(dr("LotNumber")) Then
                LotNumber = ""
            Else
                LotNumber = (dr("LotNumber"))
            End If
            '------------------------------
            If IsDBNull(dr("FromInvSiteLocRef_ListID")) Then
                FromInvSiteLocRef_ListID = ""
            Else
                FromInvSiteLocRef_ListID = dr("FromInvSiteLocRef_ListID")
            End If
            '------------------------------

            If IsDBNull(dr("FromInvSiteLocRef_FullName")) Then
                FromInvSiteLocRef_FullName = ""
            Else
                FromInvSiteLocRef_FullName = dr("FromInvSiteLocRef_FullName")
            End If
            '------------------------------
            If IsDBNull(dr("ToInvSiteLocRef_ListID")) Then
            ToInvSiteLocRef_ListID = ""
            Else
            ToInvSiteLocRef_ListID = dr("ToInvSiteLocRef_ListID")
            End If
            '------------------------------

            If IsDBNull(dr("ToInvSiteLocRef_FullName")) Then
            ToInvSiteLocRef_FullName = ""
            Else
            ToInvSiteLocRef_FullName = dr("ToInvSiteLocRef_FullName")
            End If
            '------------------------------
            ' DB Fields
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            '------------------------------
            Try
                ' This conversion has its own Try, so a bad SeqNum is only logged. SeqNum then
                ' keeps its earlier value and NewError is not called. For example, a value whose
                ' text is 12 gives 12, but 12.5 throws and is only logged.
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName)
            End Try
            '------------------------------

        Catch ex As Exception
            ' Reached for any column other than SeqNum that fails. The error is recorded with
            ' NewError as well as logged, but the remaining columns are not read.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TransferInventoryLineRet", gMyName)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub

    '---------------------------------------------------------------------
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        ' The result is reported by appending to BeforeSend rather than returning a value, so
        ' BeforeSend is unchanged when this line passes. Only TxnLineID is checked, and messages
        ' are appended with no separator.
        Try

            '-------------------------------
            If TxnLineID = "" Then
                BeforeSend &= "To update a TransferInventoryLine record, you have to provide a valid TxnLineID."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. TransferInventoryLineRet", gMyName)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message)
        End Try
    End Sub
    '---------------------------------------------------------------------
    Public Sub BuildXml_AddRq()
        Try

            With gXmlBuilder

                ' quantityToSend stays 0 when the field is empty. In that case it is never
                ' written, because the element below repeats the same emptiness check.
                Dim quantityToSend As Decimal = 0
                If QuantityTransferred <> "" Then
                    quantityToSend = Decimal.Parse(QuantityTransferred)
                End If

                .OpenAggregateOnly("TransferInventoryLineAdd")

                ' The ItemRef aggregate appears if either field is set. If ListID is "A" and
                ' FullName is "B", only ListID A is written. If ListID is "" and FullName is "B",
                ' only FullName B is written.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then

                    .OpenAggregateOnly("ItemRef")

                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                    End If
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                    End If

                    .EndAggregate("ItemRef")

                End If

                ' Same ListID-over-FullName rule as ItemRef, applied to the source site location.
                If FromInvSiteLocRef_ListID <> "" Or FromInvSiteLocRef_FullName <> "" Then

                    .OpenAggregateOnly("FromInventorySiteLocationRef")

                    If FromInvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", FromInvSiteLocRef_ListID)
                    End If
                    If FromInvSiteLocRef_FullName <> "" And FromInvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", FromInvSiteLocRef_FullName)
                    End If

                    .EndAggregate("FromInventorySiteLocationRef")

                End If

                ' Same rule again, applied to the destination site location.
                If ToInvSiteLocRef_ListID <> "" Or ToInvSiteLocRef_FullName <> "" Then

                    .OpenAggregateOnly("ToInventorySiteLocationRef")

                    If ToInvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", ToInvSiteLocRef_ListID)
                    End If
                    If ToInvSiteLocRef_FullName <> "" And ToInvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", ToInvSiteLocRef_FullName)
                    End If

                    .EndAggregate("ToInventorySiteLocationRef")

                End If

                If QuantityTransferred <> "" Then
                    ' The field QuantityTransferred is sent as QuantityToTransfer. Decimal.Parse
                    ' uses the current culture. Text that isn't a decimal throws before the line is
                    ' opened, and the catch logs it; none of the line is written.
                    .CreateElement("QuantityToTransfer", .QBFormatDecimal(quantityToSend))
                End If

                ' Serial and lot are mutually exclusive here. If both are set, only SerialNumber
                ' is written, and LotNumber is written only when SerialNumber is empty.
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                Else
                    If LotNumber <> "" Then
                        .CreateElement("LotNumber", LotNumber)
                    End If
                End If

                .EndAggregate("TransferInventoryLineAdd")

            End With

        Catch ex As Exception
            ' The error is logged and recorded but not rethrown, so the caller goes on to build
            ' the rest of its request.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. TransferInventoryLineRet", gMyName)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------------------
    Public Sub BuildXml_ModRq()
        Try

            With gXmlBuilder

                ' Parsed before anything is written, matching the add request.
                Dim quantityToSend As Decimal = 0
                If QuantityTransferred <> "" Then
                    quantityToSend = Decimal.Parse(QuantityTransferred)
                End If

                ' Differs from the add line only in the aggregate name and in TxnLineID being
                ' written first.
                .OpenAggregateOnly("TransferInventoryLineMod")

                ' Skipped silently when empty. CheckBeforeSend_ModRq is the step that reports an
                ' empty TxnLineID, so it has to run before this call for that message to appear.
                If TxnLineID <> "" Then
                    .CreateElement("TxnLineID", TxnLineID)
                End If

                ' ListID takes precedence over FullName, exactly as in BuildXml_AddRq.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then

                    .OpenAggregateOnly("ItemRef")

                    If ItemRef_ListID <> "" Then
                        .CreateElement("ListID", ItemRef_ListID)
                    End If
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then
                        .CreateElement("FullName", ItemRef_FullName)
                    End If

                    .EndAggregate("ItemRef")

                End If

                ' Source site location reference, using the same ListID-first rule.
                If FromInvSiteLocRef_ListID <> "" Or FromInvSiteLocRef_FullName <> "" Then

                    .OpenAggregateOnly("FromInventorySiteLocationRef")

                    If FromInvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", FromInvSiteLocRef_ListID)
                    End If
                    If FromInvSiteLocRef_FullName <> "" And FromInvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", FromInvSiteLocRef_FullName)
                    End If

                    .EndAggregate("FromInventorySiteLocationRef")

                End If

                ' Destination site location reference, using the same ListID-first rule.
                If ToInvSiteLocRef_ListID <> "" Or ToInvSiteLocRef_FullName <> "" Then

                    .OpenAggregateOnly("ToInventorySiteLocationRef")

                    If ToInvSiteLocRef_ListID <> "" Then
                        .CreateElement("ListID", ToInvSiteLocRef_ListID)
                    End If
                    If ToInvSiteLocRef_FullName <> "" And ToInvSiteLocRef_ListID = "" Then
                        .CreateElement("FullName", ToInvSiteLocRef_FullName)
                    End If

                    .EndAggregate("ToInventorySiteLocationRef")

                End If


                If QuantityTransferred <> "" Then
                    ' Same parsing as in the add request: a non-decimal quantity throws before the
                    ' line is opened, so none of this line is written.
                    .CreateElement("QuantityToTransfer", .QBFormatDecimal(quantityToSend))
                End If

                ' Serial number wins over lot number, as in the add line.
                If SerialNumber <> "" Then
                    .CreateElement("SerialNumber", SerialNumber)
                Else
                    If LotNumber <> "" Then
                        .CreateElement("LotNumber", LotNumber)
                    End If
                End If

                .EndAggregate("TransferInventoryLineMod")

            End With

        Catch ex As Exception
            ' Logged and recorded with NewError, then swallowed like the other handlers.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. TransferInventoryLineRet", gMyName)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message)
        End Try
    End Sub


End Class
