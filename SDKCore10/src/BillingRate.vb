''' <summary>
'''  BillingRate supports the following QB methods: Add, Query - BillingRateQueryRq (not implemented), Mod(not implemented), and Delete(not implemented).
'''  For information about the QB methods you can view the QB online help.
''' </summary>
'''<reference>https://developer-static.intuit.com/qbsdk-current/common/newosr/index.html</reference> 
Public Class BillingRate
    Public billingRatePerItemRetList As New List(Of BillingRatePerItemRet)
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BillingRateType As String = ""
    Public FixedBillingRate As String = ""
    Public UserData As String = ""
    Public Operation As String = "" 'This can have One of the following values: Add, Mod, Del, OK, Error

    ''' <summary>
    ''' Copies each column of the data row into the field of the same name and turns DBNull into an
    ''' empty string. If a column is missing or a conversion fails, copying stops there and later
    ''' fields keep their previous values. The error is logged and recorded through NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            'ListID can be in two possible values: TxnID (32chars) or ListID-EditSequence (maximum 24chars+13chars+1char(dash)=38chars)
            'Therefore, data is corrupted or worse, the key can be duplicate
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = CStr(dr("ListID"))
            End If
            ' The global key is set before the other columns are read, so any error raised later
            ' in this or another method names this record.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = CStr(dr("TimeCreated"))
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = CStr(dr("TimeModified"))
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = CStr(dr("EditSequence"))
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = CStr(dr("Name"))
            End If

            If IsDBNull(dr("BillingRateType")) Then
                BillingRateType = ""
            Else
                BillingRateType = CStr(dr("BillingRateType"))
            End If

            If IsDBNull(dr("FixedBillingRate")) Then
                FixedBillingRate = ""
            Else
                FixedBillingRate = CStr(dr("FixedBillingRate"))
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = CStr(dr("UserData"))
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Stored in lower case, so "Add" and "ADD" both become "add", and any comparison
                ' against Operation must use lower-case values.
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Builds up the validation messages for an add request, where an empty result means the record
    ''' may be sent. Each child BillingRatePerItemRet appends its own messages to the same string
    ''' through ByRef, so the messages are run together without separators.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try

            Dim BeforeSend As String
            BeforeSend = ""

            If Name = "" Then BeforeSend &= "To add an BillingRate record, you need to enter a BillingRate."

            For Each obj As BillingRatePerItemRet In billingRatePerItemRetList
                obj.CheckBeforeSend_AddRq(BeforeSend)
            Next

            Return BeforeSend
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)

            ' On an exception the message is returned, so callers see a non-empty string exactly
            ' as they would for a failed validation.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes elements into the shared gXmlBuilder instead of returning XML, and returns "" on
    ''' success or the exception message on failure. A fixed rate and per-item rates are exclusive
    ''' here: when FixedBillingRate has a value, the per-item list is ignored entirely.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If FixedBillingRate <> "" Then
                    ' Name is written only in the fixed-rate branch, and the per-item branch emits
                    ' no Name element.
                    If Name <> "" Then .CreateElement("Name", Name)
                    ' FixedBillingRate is held as text and parsed here, so "12.5" becomes 12.5
                    ' before QBFormatPrice. Non-numeric text throws, which the Catch below logs
                    ' and returns.
                    .CreateElement("FixedBillingRate", .QBFormatPrice(Decimal.Parse(FixedBillingRate)))
                Else
                    If billingRatePerItemRetList.Count > 0 Then
                        ' Sorting happens only when the global flag is set; otherwise the child
                        ' aggregates are written in the order the list was filled.
                        If gSortRecordsBySeqNum Then SortBillingRatePerItemRetBySeqNum()
                        For Each obj As BillingRatePerItemRet In billingRatePerItemRetList
                            obj.BuildXml_AddRq()
                        Next
                    End If
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try
    End Function

    'Sort BillingRatePerItemRetList By SeqNum
    Private Sub SortBillingRatePerItemRetBySeqNum()
        ' Rebuilds the list in ascending SeqNum order, with records whose SeqNum is -1 (no
        ' sequence captured) moved to the end. For example, SeqNums 3, -1, 1 become 1, 3, -1.
        Try
            Dim sorted As New List(Of BillingRatePerItemRet)

            sorted = billingRatePerItemRetList.OrderBy(Function(BillingRatePerItemRet) BillingRatePerItemRet.SeqNum).ToList

            ' The field gets a new list object instead of being cleared, so any other reference to
            ' the old list still sees the original order.
            billingRatePerItemRetList = New List(Of BillingRatePerItemRet)

            For Each item In sorted
                If item.SeqNum <> -1 Then
                    billingRatePerItemRetList.Add(item)
                End If
            Next
            ' A second pass appends the unnumbered records. OrderBy is stable, so these keep their
            ' relative order from the original list.
            For Each item In sorted
                If item.SeqNum = -1 Then
                    billingRatePerItemRetList.Add(item)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortBillingRatePerItemRetBySeqNum. BillingRate: " & gIDKEYUpdating, gMyName, False)
            NewError("BillingRate", "SortBillingRatePerItemRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
