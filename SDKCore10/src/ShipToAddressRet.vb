' Holds one ship-to address as strings plus a parent key and a sequence number, fills them from a
' database row, and writes them as a ShipToAddress aggregate through the shared gXmlBuilder.
' SetDataFromDB puts row values into the fields and BuildXml_AddRq then reads them; both report
' failures through glog and NewError instead of throwing. An empty string means an absent value
' throughout: a null column becomes "", and a field holding "" is left out of the XML.
Imports SDKDB10.SDKRequests
Imports SDKDB10.SDKCallBackRoutines


Public Class ShipToAddressRet
    ''' <summary>
    ''' Element name used both to open and to close the aggregate in BuildXml_AddRq.
    ''' </summary>
    Public Const TableNameQB As String = "ShipToAddress"
    Public Const TableNameDB As String = "shiptoaddressret"

    Public Name As String
    Public Addr1 As String
    Public Addr2 As String
    Public Addr3 As String
    Public Addr4 As String
    Public Addr5 As String
    Public City As String
    Public State As String
    Public PostalCode As String
    Public Country As String
    Public Notes As String
    Public DefaultShipTo As String
    Public PARENT_IDKEY As String 'not a quickbooks field
    ''' <summary>
    ''' -1 means no sequence number is known; both the constructor and a null SeqNum column set it.
    ''' </summary>
    Public SeqNum As Integer 'not a quickbooks field

    Public Sub New()
        Name = ""
        Addr1 = ""
        Addr2 = ""
        Addr3 = ""
        Addr4 = ""
        Addr5 = ""
        City = ""
        State = ""
        PostalCode = ""
        Country = ""
        Notes = ""
        DefaultShipTo = ""

        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub

    ''' <summary>
    ''' Reads each column by name from a late-bound row, turning a null into "" (or -1 for SeqNum).
    ''' A missing column or failed conversion throws to the outer Catch, which logs and stops, so
    ''' fields read before it hold row values and the later ones keep what they had.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("Name")) = True Then
                Name = ""
            Else : Name = dr("Name")
            End If
            If IsDBNull(dr("Addr1")) = True Then
                Addr1 = ""
            Else : Addr1 = dr("Addr1")
            End If
            If IsDBNull(dr("Addr2")) = True Then
                Addr2 = ""
            Else : Addr2 = dr("Addr2")
            End If
            If IsDBNull(dr("Addr3")) = True Then
                Addr3 = ""
            Else : Addr3 = dr("Addr3")
            End If
            If IsDBNull(dr("Addr4")) = True Then
                Addr4 = ""
            Else : Addr4 = dr("Addr4")
            End If
            If IsDBNull(dr("Addr5")) = True Then
                Addr5 = ""
            Else : Addr5 = dr("Addr5")
            End If
            If IsDBNull(dr("City")) = True Then
                City = ""
            Else : City = dr("City")
            End If
            If IsDBNull(dr("State")) = True Then
                State = ""
            Else : State = dr("State")
            End If
            If IsDBNull(dr("PostalCode")) = True Then
                PostalCode = ""
            Else : PostalCode = dr("PostalCode")
            End If
            If IsDBNull(dr("Country")) = True Then
                Country = ""
            Else : Country = dr("Country")
            End If
            If IsDBNull(dr("Notes")) = True Then
                Notes = ""
            Else : Notes = dr("Notes")
            End If
            If IsDBNull(dr("DefaultShipTo")) = True Then
                DefaultShipTo = ""
            Else : DefaultShipTo = dr("DefaultShipTo")
            End If
            'not qb fields
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else : PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            ' SeqNum has its own Try, so a value that Integer.Parse rejects is only logged: SeqNum
            ' keeps its prior value and NewError is not called. Text such as "3" gives 3.
            Try
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else : SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ShipToAddressRet", gMyName, False)
            NewError("ShipToAddressRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' With _mod False an address without a Name writes nothing. With _mod True the name check is
    ''' skipped, so Name "" with City set still writes an aggregate that holds an empty Name
    ''' element.
    ''' </summary>
    Public Sub BuildXml_AddRq(Optional ByVal _mod As Boolean = False)
        Try
            If Name = "" And Not _mod Then Exit Sub
            ' An aggregate is written only when at least one address line, City, State,
            ' PostalCode, Country or Notes is non-empty; Name or DefaultShipTo by itself produces
            ' no output.
            With gXmlBuilder
                'Check to see if there is something to send
                If Addr1 <> "" Or
                        Addr2 <> "" Or
                        Addr3 <> "" Or
                        Addr4 <> "" Or
                        Addr5 <> "" Or
                        City <> "" Or
                        State <> "" Or
                        PostalCode <> "" Or
                        Country <> "" Or
                        Notes <> "" Or
                        PostalCode <> "" Or
                        State <> "" Then
                    .OpenAggregateOnly(TableNameQB, "", "", "")
                    .CreateElement("Name", Name)
                    If Addr1 <> "" Then .CreateElement("Addr1", Addr1)
                    If Addr2 <> "" Then .CreateElement("Addr2", Addr2)
                    If Addr3 <> "" Then .CreateElement("Addr3", Addr3)
                    If Addr4 <> "" Then .CreateElement("Addr4", Addr4)
                    If Addr5 <> "" Then .CreateElement("Addr5", Addr5)
                    If City <> "" Then .CreateElement("City", City)
                    If State <> "" Then .CreateElement("State", State)
                    If PostalCode <> "" Then .CreateElement("PostalCode", PostalCode)
                    If Country <> "" Then .CreateElement("Country", Country)
                    ' The Notes field is sent under the element name Note.
                    If Notes <> "" Then .CreateElement("Note", Notes)
                    ' DefaultShipTo text passes through QBFormatBoolean before it is written.
                    If DefaultShipTo <> "" Then .CreateElement("DefaultShipTo", .QBFormatBoolean(DefaultShipTo))
                    .EndAggregate(TableNameQB)
                End If
            End With
        Catch ex As Exception
            ' The error is logged and recorded, not rethrown, so the caller gets no signal and
            ' elements written before the failure stay in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ShipToAddressRet", gMyName, False)
            NewError("ShipToAddressRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

End Class
