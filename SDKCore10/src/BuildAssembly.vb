''' <summary>
''' Holds one build-assembly transaction as text fields, loads them from a database row and writes
''' them as request XML elements. SetDataFromDB turns DBNull into empty strings, lowercases
''' Operation and stores TxnID in gIDKEYUpdating, which every error message here then quotes. The
''' CheckBeforeSend methods return joined messages, where an empty string means the record passed.
''' The BuildXml methods write child elements into the shared gXmlBuilder but never open or close
''' the enclosing request element. Each method catches its own exceptions, logs them and reports
''' them through NewError, and the functions return the exception message.
''' </summary>
Public Class BuildAssembly
    Public componentItemLineRetList As New List(Of ComponentItemLineRet)
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public ItemInvAssemblyRef_ListID As String = ""
    Public ItemInvAssemblyRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public IsPending As String = ""
    ''' <summary>
    ''' Kept as text until the XML is built, where Decimal.Parse converts it, so a non-numeric value
    ''' is only caught at that point.
    ''' </summary>
    Public QuantityToBuild As String = ""
    Public QuantityCanBuild As String = ""
    Public QuantityOnHand As String = ""
    Public QuantityOnSalesOrder As String = ""
    ''' <summary>
    ''' Can stay empty even after loading, because a failed read of its column is ignored.
    ''' </summary>
    Public MarkPendingIfRequired As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Columns are read by name through late binding on dr. If any read fails outside the inner
    ''' Try, the outer Catch ends the load, and the fields not yet reached keep whatever values they
    ''' had before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        'Set variables from Tables (Database)
        Try
            If IsDBNull(dr("TxnID")) Then _
      TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after TxnID so that errors later in this load, and in the other methods,
            ' name this transaction. If the TxnID read itself throws, the global still holds the
            ' key of the previous record.
            gIDKEYUpdating = Me.TxnID
            If IsDBNull(dr("TimeCreated")) Then _
      TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then _
      TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then _
      EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then _
      TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("ItemInvAssemblyRef_ListID")) Then _
      ItemInvAssemblyRef_ListID = "" Else ItemInvAssemblyRef_ListID = dr("ItemInvAssemblyRef_ListID")
            If IsDBNull(dr("ItemInvAssemblyRef_FullName")) Then _
      ItemInvAssemblyRef_FullName = "" Else ItemInvAssemblyRef_FullName = dr("ItemInvAssemblyRef_FullName")
            If IsDBNull(dr("InvSiteRef_ListID")) Then _
      InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then _
      InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then _
      InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then _
      InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("SerialNumber")) Then _
      SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) Then _
      LotNumber = "" Else LotNumber = dr("LotNumber")
            If IsDBNull(dr("TxnDate")) Then _
      TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then _
      RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("Memo")) Then _
      Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("IsPending")) Then _
      IsPending = "" Else IsPending = dr("IsPending")
            If IsDBNull(dr("QuantityToBuild")) Then _
      QuantityToBuild = "" Else QuantityToBuild = dr("QuantityToBuild")
            If IsDBNull(dr("QuantityCanBuild")) Then _
      QuantityCanBuild = "" Else QuantityCanBuild = dr("QuantityCanBuild")
            If IsDBNull(dr("QuantityOnHand")) Then _
      QuantityOnHand = "" Else QuantityOnHand = dr("QuantityOnHand")
            If IsDBNull(dr("QuantityOnSalesOrder")) Then _
      QuantityOnSalesOrder = "" Else QuantityOnSalesOrder = dr("QuantityOnSalesOrder")
            ' This read has its own Try so that a missing MarkPendingIfRequired column does not
            ' stop the load. Any error is swallowed, and the field keeps its previous value, which
            ' starts as an empty string.
            Try
                If IsDBNull(dr("MarkPendingIfRequired")) Then _
      MarkPendingIfRequired = "" Else MarkPendingIfRequired = dr("MarkPendingIfRequired")
            Catch ex As Exception

            End Try
            If IsDBNull(dr("ExternalGUID")) Then _
      ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then _
      UserData = "" Else UserData = dr("UserData")
            If IsDBNull(dr("Operation")) Then _
      Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. BuildAssembly: " + gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Only checks that values are present. A QuantityToBuild of "abc" passes here but makes
    ''' BuildXml_AddRq throw. Messages are joined with no separator, so if both checks fail the two
    ''' sentences run together.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim tmpError As String = ""
            If Me.ItemInvAssemblyRef_ListID = "" And Me.ItemInvAssemblyRef_FullName = "" Then
                tmpError += "To add a BuildAssembly, you need to enter a ItemInventoryAssemblyRef ListID or FullName."
            End If
            If Me.QuantityToBuild = "" Then
                tmpError += "To add a BuildAssembly, you need to enter a QuantityToBuild."
            End If
            Return tmpError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: CheckBeforeSend_AddRq. BuildAssembly: " + gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs both TxnID and EditSequence. Either one missing adds its message, and an
    ''' empty result means both are set.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim tmpError As String = ""
            If Me.TxnID = "" Then
                tmpError += "To update a BuildAssembly record, you have to provide a valid TxnID."
            End If
            If Me.EditSequence = "" Then
                tmpError += "To update a BuildAssembly record, you have to provide a valid EditSequence."
            End If
            Return tmpError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ".Method : CheckBeforeSend_ModRq. BuildAssembly: " + gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" on success. On an exception it returns the message, but any elements already
    ''' written to gXmlBuilder stay there.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
            If Me.ItemInvAssemblyRef_ListID <> "" Or Me.ItemInvAssemblyRef_FullName <> "" Then
                .OpenAggregateOnly("ItemInventoryAssemblyRef", "", "", "")
                ' ListID wins over FullName. If both are set, only ListID is written, and FullName
                ' is used only when ListID is empty. The same rule holds for the site and
                ' site-location references.
                If Me.ItemInvAssemblyRef_ListID <> "" Then .CreateElement("ListID", Me.ItemInvAssemblyRef_ListID)
                If Me.ItemInvAssemblyRef_FullName <> "" And Me.ItemInvAssemblyRef_ListID = "" Then .CreateElement("FullName", Me.ItemInvAssemblyRef_FullName)
                .EndAggregate("ItemInventoryAssemblyRef")
            End If
            ' Site and location references are written only when gQBVersion is above 9 and
            ' multi-location inventory is enabled. Otherwise these fields are dropped without any
            ' error.
            If gQBVersion > 9 Then
                Dim multiCompanies As Boolean = Preferences.IsMultiLocationInventoryEnabled
                If multiCompanies Then
                    If Me.InvSiteRef_ListID <> "" Or Me.InvSiteRef_FullName <> "" Then
                        .OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If Me.InvSiteRef_ListID <> "" Then .CreateElement("ListID", Me.InvSiteRef_ListID)
                        If Me.InvSiteRef_FullName <> "" And Me.InvSiteRef_ListID = "" Then .CreateElement("FullName", Me.InvSiteRef_FullName)
                        .EndAggregate("InventorySiteRef")
                    End If
                    If Me.InvSiteLocRef_ListID <> "" Or Me.InvSiteLocRef_FullName <> "" Then
                        .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                        If Me.InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", Me.InvSiteLocRef_ListID)
                        If Me.InvSiteLocRef_FullName <> "" And Me.InvSiteLocRef_ListID = "" Then .CreateElement("FullName", Me.InvSiteLocRef_FullName)
                        .EndAggregate("InventorySiteLocationRef")
                    End If
                End If
            End If
            ' SerialNumber takes priority. With serial "S1" and lot "L1", only SerialNumber is
            ' written, and LotNumber is used only when SerialNumber is empty.
            If Me.SerialNumber <> "" Then .CreateElement("SerialNumber", Me.SerialNumber) Else If Me.LotNumber <> "" Then .CreateElement("LotNumber", Me.LotNumber)
            ' QBFormatDate is called twice: once to test and once to write. If it returns an empty
            ' string, the TxnDate element is left out instead of being sent empty.
            If Me.TxnDate <> "" Then If .QBFormatDate(Me.TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(Me.TxnDate))
            If Me.RefNumber <> "" Then .CreateElement("RefNumber", Me.RefNumber)
            If Me.Memo <> "" Then .CreateElement("Memo", Me.Memo)
            ' Decimal.Parse uses the current culture, so the same text can parse differently on
            ' machines with different settings. A value it cannot parse throws and goes to the
            ' Catch below.
            If Me.QuantityToBuild <> "" Then .CreateElement("QuantityToBuild", .QBFormatDecimalTotal(Decimal.Parse(Me.QuantityToBuild)))
            ' QBFormatBoolean turns the stored text into the request's boolean form, and an empty
            ' value writes nothing.
            If Me.MarkPendingIfRequired <> "" Then .CreateElement("MarkPendingIfRequired", .QBFormatBoolean(Me.MarkPendingIfRequired))
            ' ExternalGUID is sent only when adding; BuildXml_ModRq does not write it.
            If Me.ExternalGUID <> "" Then .CreateElement("ExternalGUID", Me.ExternalGUID)
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXmlAddRq. BuildAssembly: " + gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Starts with TxnID and EditSequence, then the same optional fields as the add request. It
    ''' writes no ItemInventoryAssemblyRef, so this update never sends the assembly item, even when
    ''' its fields are set.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
            If Me.TxnID <> "" Then .CreateElement("TxnID", Me.TxnID)
            If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
            If gQBVersion > 9 Then
                Dim multiCompanies As Boolean = Preferences.IsMultiLocationInventoryEnabled
                If multiCompanies Then
                    If Me.InvSiteRef_ListID <> "" Or Me.InvSiteRef_FullName <> "" Then
                        .OpenAggregateOnly("InventorySiteRef", "", "", "")
                        If Me.InvSiteRef_ListID <> "" Then .CreateElement("ListID", Me.InvSiteRef_ListID)
                        If Me.InvSiteRef_FullName <> "" And Me.InvSiteRef_ListID = "" Then .CreateElement("FullName", Me.InvSiteRef_FullName)
                        .EndAggregate("InventorySiteRef")
                    End If
                    If Me.InvSiteLocRef_ListID <> "" Or Me.InvSiteLocRef_FullName <> "" Then
                        .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                        If Me.InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", Me.InvSiteLocRef_ListID)
                        If Me.InvSiteLocRef_FullName <> "" And Me.InvSiteLocRef_ListID = "" Then .CreateElement("FullName", Me.InvSiteLocRef_FullName)
                        .EndAggregate("InventorySiteLocationRef")
                    End If
                End If
            End If
            ' Same priority as in the add request: SerialNumber first, LotNumber only when the
            ' serial is empty.
            If Me.SerialNumber <> "" Then .CreateElement("SerialNumber", Me.SerialNumber) Else If Me.LotNumber <> "" Then .CreateElement("LotNumber", Me.LotNumber)
            If Me.TxnDate <> "" Then If .QBFormatDate(Me.TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(Me.TxnDate))
            If Me.RefNumber <> "" Then .CreateElement("RefNumber", Me.RefNumber)
            If Me.Memo <> "" Then .CreateElement("Memo", Me.Memo)
            ' Parsing happens here too, so an invalid QuantityToBuild fails the update in the same
            ' way it fails the add.
            If Me.QuantityToBuild <> "" Then .CreateElement("QuantityToBuild", .QBFormatDecimalTotal(Decimal.Parse(Me.QuantityToBuild)))
            If Me.MarkPendingIfRequired <> "" Then .CreateElement("MarkPendingIfRequired", .QBFormatBoolean(Me.MarkPendingIfRequired))
            End With
            ' An empty string tells the caller the elements were written without an exception.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. BuildAssembly: " + gIDKEYUpdating, gMyName, False)
            NewError("BuildAssembly", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
