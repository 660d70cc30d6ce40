''' <summary>
''' Holds one sales tax payment check as strings, where an empty string means "not set". The
''' builders skip every empty field, and the XML is written into the shared gXmlBuilder rather than
''' returned.
''' </summary>
Public Class SalesTaxPaymentCheck
  ''' <summary>
  ''' Line items for the add request. BuildXml_AddRq writes them after the header elements, and
  ''' BuildXml_ModRq never writes them.
  ''' </summary>
  Public salesTaxPaymentCheckLineRetList As New List(Of SalesTaxPaymentCheckLineRet)

  'RS
  Public TxnID As String = ""
  ''' <summary>
  ''' TimeCreated, TimeModified, TxnNumber, Amount and UserData are loaded but never written by
  ''' either builder.
  ''' </summary>
  Public TimeCreated As String = ""
  Public TimeModified As String = ""
  Public EditSequence As String = ""
  Public TxnNumber As String = ""
  ''' <summary>
  ''' When both ListID and FullName are set, only ListID is sent.
  ''' </summary>
  Public PayeeEntityRef_ListID As String = "" 'specify ListID or FullName
  Public PayeeEntityRef_FullName As String = "" 'specify ListID or FullName
  Public TxnDate As String = ""
  Public BankAccountRef_ListID As String = "" 'specify ListID or FullName
  Public BankAccountRef_FullName As String = "" 'specify ListID or FullName
  Public Amount As String = ""
  Public RefNumber As String = ""
  Public Memo As String = ""
  Public Address_Addr1 As String = ""
  Public Address_Addr2 As String = ""
  Public Address_Addr3 As String = ""
  Public Address_Addr4 As String = ""
  Public Address_Addr5 As String = ""
  Public Address_City As String = ""
  Public Address_State As String = ""
  Public Address_PostalCode As String = ""
  Public Address_Country As String = ""
  Public Address_Note As String = ""
  Public IsToBePrinted As String = ""
  Public ExternalGUID As String = ""
  Public UserData As String = ""
  'RS

  'for control
  Public Operation As String = ""

  ''' <summary>
  ''' A missing column throws, and the exception is caught, so fields read before the failure hold
  ''' the new row's values while later fields keep their previous ones. Non-string column values go
  ''' through VB's implicit conversion to String.
  ''' </summary>
  Public Sub SetDataFromDB(ByRef dr As Object)
    Try
      ' gIDKEYUpdating is set first so that every error logged afterwards, including one from a
      ' later column in this row, names this TxnID.
      If IsDBNull(dr("TxnID")) Then : TxnID = "" : Else : TxnID = dr("TxnID") : End If : gIDKEYUpdating = TxnID
      If IsDBNull(dr("TimeCreated")) Then : TimeCreated = "" : Else : TimeCreated = dr("TimeCreated") : End If
      If IsDBNull(dr("TimeModified")) Then : TimeModified = "" : Else : TimeModified = dr("TimeModified") : End If
      If IsDBNull(dr("EditSequence")) Then : EditSequence = "" : Else : EditSequence = dr("EditSequence") : End If
      If IsDBNull(dr("TxnNumber")) Then : TxnNumber = "" : Else : TxnNumber = dr("TxnNumber") : End If
      If IsDBNull(dr("PayeeEntityRef_ListID")) Then : PayeeEntityRef_ListID = "" : Else : PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID") : End If
      If IsDBNull(dr("PayeeEntityRef_FullName")) Then : PayeeEntityRef_FullName = "" : Else : PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName") : End If
      If IsDBNull(dr("TxnDate")) Then : TxnDate = "" : Else : TxnDate = dr("TxnDate") : End If
      If IsDBNull(dr("BankAccountRef_ListID")) Then : BankAccountRef_ListID = "" : Else : BankAccountRef_ListID = dr("BankAccountRef_ListID") : End If
      If IsDBNull(dr("BankAccountRef_FullName")) Then : BankAccountRef_FullName = "" : Else : BankAccountRef_FullName = dr("BankAccountRef_FullName") : End If
      If IsDBNull(dr("Amount")) Then : Amount = "" : Else : Amount = dr("Amount") : End If
      If IsDBNull(dr("RefNumber")) Then : RefNumber = "" : Else : RefNumber = dr("RefNumber") : End If
      If IsDBNull(dr("Memo")) Then : Memo = "" : Else : Memo = dr("Memo") : End If
      If IsDBNull(dr("Address_Addr1")) Then : Address_Addr1 = "" : Else : Address_Addr1 = dr("Address_Addr1") : End If
      If IsDBNull(dr("Address_Addr2")) Then : Address_Addr2 = "" : Else : Address_Addr2 = dr("Address_Addr2") : End If
      If IsDBNull(dr("Address_Addr3")) Then : Address_Addr3 = "" : Else : Address_Addr3 = dr("Address_Addr3") : End If
      If IsDBNull(dr("Address_Addr4")) Then : Address_Addr4 = "" : Else : Address_Addr4 = dr("Address_Addr4") : End If
      If IsDBNull(dr("Address_Addr5")) Then : Address_Addr5 = "" : Else : Address_Addr5 = dr("Address_Addr5") : End If
      If IsDBNull(dr("Address_City")) Then : Address_City = "" : Else : Address_City = dr("Address_City") : End If
      If IsDBNull(dr("Address_State")) Then : Address_State = "" : Else : Address_State = dr("Address_State") : End If
      If IsDBNull(dr("Address_PostalCode")) Then : Address_PostalCode = "" : Else : Address_PostalCode = dr("Address_PostalCode") : End If
      If IsDBNull(dr("Address_Country")) Then : Address_Country = "" : Else : Address_Country = dr("Address_Country") : End If
      If IsDBNull(dr("Address_Note")) Then : Address_Note = "" : Else : Address_Note = dr("Address_Note") : End If
      If IsDBNull(dr("IsToBePrinted")) Then : IsToBePrinted = "" : Else : IsToBePrinted = dr("IsToBePrinted") : End If
      If IsDBNull(dr("ExternalGUID")) Then : ExternalGUID = "" : Else : ExternalGUID = dr("ExternalGUID") : End If
      If IsDBNull(dr("UserData")) Then : UserData = "" : Else : UserData = dr("UserData") : End If
      ' Operation is lowercased here, so callers must compare it against lowercase values.
      If IsDBNull(dr("Operation")) Then : Operation = "" : Else : Operation = LCase(dr("Operation")) : End If
    Catch ex As Exception
      ' The sub returns normally after logging, so the caller cannot tell a partial load from a
      ' full one.
      glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "SetDataFromDB", ex.Message, gIDKEYUpdating)
    End Try
  End Sub

  Public Function CheckBeforeSend_AddRq() As String
    Try
      Dim s As String = ""
      ' Messages are appended with no separator. A missing payee and a missing date come back as
      ' two sentences run together. An empty result means the record may be sent.
      If PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "" Then s &= "To add a SalesTaxPaymentCheck, you need to enter a PayeeEntityRef ListID or FullName."
      If TxnDate = "" Then s &= "To add a SalesTaxPaymentCheck, you need to enter a TxnDate."
      ' A check with no line items is refused for an add, but a modify has no such rule.
      If salesTaxPaymentCheckLineRetList.Count = 0 Then s &= "To add a SalesTaxPaymentCheck, you need to enter at least one SalesTaxPaymentCheckLineRet."
      CheckBeforeSend_AddRq = s
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
      ' The exception text is returned, so any non-empty result is treated as a failure, as with a
      ' validation message.
      CheckBeforeSend_AddRq = ex.Message
    End Try
  End Function

  Public Function CheckBeforeSend_ModRq() As String
    Try
      Dim s As String = ""
      ' A modify needs TxnID and EditSequence to identify the record and the version being
      ' changed. Payee and lines are not checked because BuildXml_ModRq never sends them.
      If TxnID = "" Then s &= "To update a SalesTaxPaymentCheck record, you have to provide a valid TxnID."
      If EditSequence = "" Then s &= "To update a SalesTaxPaymentCheck record, you have to provide a valid EditSequence."
      If TxnDate = "" Then s &= "To update a SalesTaxPaymentCheck record, you have to provide a valid TxnDate."
      CheckBeforeSend_ModRq = s
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
      CheckBeforeSend_ModRq = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Elements are written in call order, so the order of these blocks is the order of the elements
  ''' in the request.
  ''' </summary>
  Public Function BuildXml_AddRq() As String
    Try
      With gXmlBuilder
        'If PayeeEntityRef is present then continue to build the subrecord elements
        If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
          'The  Aggregate opening tag for PayeeEntityRef will be created and inserted automatically if any of the subrecord elements is to be created
          .OpenAggregateOnly("PayeeEntityRef")
          'create subrecord element as was specified in documentation
          If PayeeEntityRef_ListID <> "" Then .CreateElement("ListID", PayeeEntityRef_ListID)
          'if PayeeEntityRef_ListID specified then ignore the PayeeEntityRef_FullName
          If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then .CreateElement("FullName", PayeeEntityRef_FullName)
          'close the  Aggregate tag for PayeeEntityRef
          .EndAggregate("PayeeEntityRef")
        End If
        'create element as was specified in documentation
        If TxnDate <> "" Then
          ' If QBFormatDate cannot format the date and returns empty, TxnDate is left out silently
          ' and no error is raised.
          If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
        End If
        'If BankAccountRef is present then continue to build the subrecord elements
        If BankAccountRef_ListID <> "" Or BankAccountRef_FullName <> "" Then
          'The  Aggregate opening tag for BankAccountRef will be created and inserted automatically if any of the subrecord elements is to be created
          .OpenAggregateOnly("BankAccountRef")
          'create subrecord element as was specified in documentation
          If BankAccountRef_ListID <> "" Then .CreateElement("ListID", BankAccountRef_ListID)
          'if BankAccountRef_ListID specified then ignore the BankAccountRef_FullName
          If BankAccountRef_FullName <> "" And BankAccountRef_ListID = "" Then .CreateElement("FullName", BankAccountRef_FullName)
          'close the  Aggregate tag for BankAccountRef
          .EndAggregate("BankAccountRef")
        End If
        ' IsToBePrinted and RefNumber are never both written. When printing is requested,
        ' RefNumber is dropped. Only an empty value or the exact text "False" skips printing. Any
        ' other value, including "false", goes to QBFormatBoolean.
        If IsToBePrinted <> "False" And IsToBePrinted <> "" Then
          'create element as was specified in documentation
          .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
        ElseIf RefNumber <> "" Then
          'create element as was specified in documentation
          .CreateElement("RefNumber", RefNumber)
        End If
        'create element as was specified in documentation
        If Memo <> "" Then .CreateElement("Memo", Memo)
        'If Address is present then continue to build the subrecord elements
        If Address_Addr1 <> "" Or Address_Addr2 <> "" Or Address_Addr3 <> "" Or Address_Addr4 <> "" Or Address_Addr5 <> "" Or Address_City <> "" Or Address_State <> "" Or Address_PostalCode <> "" Or Address_Country <> "" Or Address_Note <> "" Or Address_PostalCode <> "" Or Address_State <> "" Then
          'The  Aggregate opening tag for Address will be created and inserted automatically if any of the subrecord elements is to be created
          .OpenAggregateOnly("Address")
          'create subrecord element as was specified in documentation
          If Address_Addr1 <> "" Then .CreateElement("Addr1", Address_Addr1)
          'create subrecord element as was specified in documentation
          If Address_Addr2 <> "" Then .CreateElement("Addr2", Address_Addr2)
          'create subrecord element as was specified in documentation
          If Address_Addr3 <> "" Then .CreateElement("Addr3", Address_Addr3)
          'create subrecord element as was specified in documentation
          If Address_Addr4 <> "" Then .CreateElement("Addr4", Address_Addr4)
          'create subrecord element as was specified in documentation
          If Address_Addr5 <> "" Then .CreateElement("Addr5", Address_Addr5)
          'create subrecord element as was specified in documentation
          If Address_City <> "" Then .CreateElement("City", Address_City)
          'create subrecord element as was specified in documentation
          If Address_State <> "" Then .CreateElement("State", Address_State)
          'create subrecord element as was specified in documentation
          If Address_PostalCode <> "" Then .CreateElement("PostalCode", Address_PostalCode)
          'create subrecord element as was specified in documentation
          If Address_Country <> "" Then .CreateElement("Country", Address_Country)
          'create subrecord element as was specified in documentation
          If Address_Note <> "" Then .CreateElement("Note", Address_Note)
          'close the  Aggregate tag for Address
          .EndAggregate("Address")
        End If
        'create element as was specified in documentation
        If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
        'Sort list of SalesTaxPaymentCheckLineRet in sequence before creating xml
        If gSortRecordsBySeqNum = True Then SortSalesTaxPaymentCheckLineRetBySeqNum()
        'Now call the build xml for its Line records, if any
        For Each a As SalesTaxPaymentCheckLineRet In salesTaxPaymentCheckLineRetList
          'create element as was specified by the line items
          a.BuildXml_AddRq()
        Next
      End With
      ' An empty return means success. The request body is the content now held in gXmlBuilder.
      BuildXml_AddRq = ""
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
      ' A failure can leave gXmlBuilder holding a partly built request, for example an opened
      ' aggregate with no matching end.
      BuildXml_AddRq = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Writes only the elements a modify may change. PayeeEntityRef, ExternalGUID and the line items
  ''' are never included here.
  ''' </summary>
  Public Function BuildXml_ModRq() As String
    Try
      With gXmlBuilder
        'create element as was specified in documentation
        If TxnID <> "" Then .CreateElement("TxnID", TxnID)
        'create element as was specified in documentation
        If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
        'create element as was specified in documentation
        If TxnDate <> "" Then
          ' As in the add request, a date that QBFormatDate rejects is dropped rather than
          ' reported.
          If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
        End If
        'If BankAccountRef is present then continue to build the subrecord elements
        If BankAccountRef_ListID <> "" Or BankAccountRef_FullName <> "" Then
          'The  Aggregate opening tag for BankAccountRef will be created and inserted automatically if any of the subrecord elements is to be created
          .OpenAggregateOnly("BankAccountRef")
          'create subrecord element as was specified in documentation
          If BankAccountRef_ListID <> "" Then .CreateElement("ListID", BankAccountRef_ListID)
          'if BankAccountRef_ListID specified then ignore the BankAccountRef_FullName
          If BankAccountRef_FullName <> "" And BankAccountRef_ListID = "" Then .CreateElement("FullName", BankAccountRef_FullName)
          'close the  Aggregate tag for BankAccountRef
          .EndAggregate("BankAccountRef")
        End If
        ' The same rule as the add request applies: printing takes precedence over RefNumber.
        If IsToBePrinted <> "False" And IsToBePrinted <> "" Then
          'create element as was specified in documentation
          .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
        ElseIf RefNumber <> "" Then
          'create element as was specified in documentation
          .CreateElement("RefNumber", RefNumber)
        End If
        'create element as was specified in documentation
        If Memo <> "" Then .CreateElement("Memo", Memo)
        'If Address is present then continue to build the subrecord elements
        If Address_Addr1 <> "" Or Address_Addr2 <> "" Or Address_Addr3 <> "" Or Address_Addr4 <> "" Or Address_Addr5 <> "" Or Address_City <> "" Or Address_State <> "" Or Address_PostalCode <> "" Or Address_Country <> "" Or Address_Note <> "" Or Address_PostalCode <> "" Or Address_State <> "" Then
          'The  Aggregate opening tag for Address will be created and inserted automatically if any of the subrecord elements is to be created
          .OpenAggregateOnly("Address")
          'create subrecord element as was specified in documentation
          If Address_Addr1 <> "" Then .CreateElement("Addr1", Address_Addr1)
          'create subrecord element as was specified in documentation
          If Address_Addr2 <> "" Then .CreateElement("Addr2", Address_Addr2)
          'create subrecord element as was specified in documentation
          If Address_Addr3 <> "" Then .CreateElement("Addr3", Address_Addr3)
          'create subrecord element as was specified in documentation
          If Address_Addr4 <> "" Then .CreateElement("Addr4", Address_Addr4)
          'create subrecord element as was specified in documentation
          If Address_Addr5 <> "" Then .CreateElement("Addr5", Address_Addr5)
          'create subrecord element as was specified in documentation
          If Address_City <> "" Then .CreateElement("City", Address_City)
          'create subrecord element as was specified in documentation
          If Address_State <> "" Then .CreateElement("State", Address_State)
          'create subrecord element as was specified in documentation
          If Address_PostalCode <> "" Then .CreateElement("PostalCode", Address_PostalCode)
          'create subrecord element as was specified in documentation
          If Address_Country <> "" Then .CreateElement("Country", Address_Country)
          'create subrecord element as was specified in documentation
          If Address_Note <> "" Then .CreateElement("Note", Address_Note)
          'close the  Aggregate tag for Address
          .EndAggregate("Address")
        End If
      End With
      ' An empty return means success, and the content is left in gXmlBuilder.
      BuildXml_ModRq = ""
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
      BuildXml_ModRq = ex.Message
    End Try
  End Function

  ''' <summary>
  ''' Puts lines with a real sequence first, in ascending SeqNum. It then appends every line whose
  ''' SeqNum is -1 or whose TxnLineID is "-1". For example, SeqNums 3, -1, 1 become 1, 3, -1, and a
  ''' line with SeqNum 2 but TxnLineID "-1" still goes last.
  ''' </summary>
  Private Sub SortSalesTaxPaymentCheckLineRetBySeqNum()
    Try
      Dim tmpList As New List(Of SalesTaxPaymentCheckLineRet)
      ' OrderBy is a stable sort, so lines with equal SeqNum keep their original relative order.
      ' The same holds among the appended -1 lines.
      tmpList = salesTaxPaymentCheckLineRetList.OrderBy(Function(SalesTaxPaymentCheckLineRet) SalesTaxPaymentCheckLineRet.SeqNum).ToList()
      ' The field now points to a new list. Any outside reference to the old list keeps the old,
      ' unsorted order and does not see later changes.
      salesTaxPaymentCheckLineRetList = New List(Of SalesTaxPaymentCheckLineRet)
      For Each lineRet As SalesTaxPaymentCheckLineRet In tmpList
        ' This test and the one below are exact complements, so each line is added exactly once
        ' and none are lost or duplicated.
        If lineRet.SeqNum <> -1 And lineRet.TxnLineID <> "-1" Then salesTaxPaymentCheckLineRetList.Add(lineRet)
      Next
      For Each lineRet As SalesTaxPaymentCheckLineRet In tmpList
        If lineRet.SeqNum = -1 Or lineRet.TxnLineID = "-1" Then salesTaxPaymentCheckLineRetList.Add(lineRet)
      Next
    Catch ex As Exception
      glog.LogEntry(gError, ex.Message & ". Method: SortSalesTaxPaymentCheckLineRetBySeqNum. SalesTaxPaymentCheck: " & gIDKEYUpdating, gMyName)
      NewError("SalesTaxPaymentCheck", "SortSalesTaxPaymentCheckLineRetBySeqNum", ex.Message, gIDKEYUpdating)
    End Try
  End Sub

End Class
