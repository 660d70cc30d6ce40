' Holds one inventory site as plain strings, fills it from a database row, checks it and writes
' its fields as XML elements into the shared gXmlBuilder for an add or modify request. A caller
' loads the object with SetDataFromDB, runs the matching CheckBeforeSend method and, when that
' returns an empty string, calls the matching BuildXml method. Every method reports failure by
' logging through glog and NewError, tagged with gIDKEYUpdating, and the string-returning ones
' also return the exception message, so an empty string means success throughout. An empty field
' means "not set" and produces no XML element.
Imports SDKDB10

Public Class InventorySite
    ''' <summary>
    ''' Every field is a String that defaults to "", and "" is the only value the builders treat as
    ''' absent; a value of a single space would still be written out.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' IsActive is kept as text and converted only when written, through QBFormatBoolean in both
    ''' builders; IsDefaultSite, by contrast, is loaded but written by neither builder.
    ''' </summary>
    Public IsActive As String = ""
    Public ParentSiteRef_ListID As String = ""
    Public ParentSiteRef_FullName As String = ""
    Public IsDefaultSite As String = ""
    Public SiteDesc As String = ""
    Public Contact As String = ""
    Public Phone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public SiteAddress_Addr1 As String = ""
    Public SiteAddress_Addr2 As String = ""
    Public SiteAddress_Addr3 As String = ""
    Public SiteAddress_Addr4 As String = ""
    Public SiteAddress_Addr5 As String = ""
    Public SiteAddress_City As String = ""
    Public SiteAddress_State As String = ""
    Public SiteAddress_PostalCode As String = ""
    Public SiteAddress_Country As String = ""
    ''' <summary>
    ''' The SiteAddressBlock fields, like TimeCreated, TimeModified and UserData, are filled by
    ''' SetDataFromDB and written by neither builder.
    ''' </summary>
    Public SiteAddressBlock_Addr1 As String = ""
    Public SiteAddressBlock_Addr2 As String = ""
    Public SiteAddressBlock_Addr3 As String = ""
    Public SiteAddressBlock_Addr4 As String = ""
    Public SiteAddressBlock_Addr5 As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Operation is held lower-cased by SetDataFromDB, so a row value such as "Add" is stored as
    ''' "add".
    ''' </summary>
    Public Operation As String = ""
    ''' <summary>
    ''' Copies each named column of dr into the matching field, turning DBNull into "". Because dr
    ''' is a late-bound Object, any row-like object that can be indexed by column name works. A
    ''' missing column or a value that cannot become a String throws and stops the copy at that
    ''' column. Earlier fields keep their new values, later ones keep their previous values, and the
    ''' error is only logged, not rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after ListID so that a failure on any later column, here or in the
            ' other methods, is logged against this record's ListID. If reading ListID itself
            ' fails, the log carries whatever key was set before.
            gIDKEYUpdating = Me.ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ParentSiteRef_ListID")) Then ParentSiteRef_ListID = "" Else ParentSiteRef_ListID = dr("ParentSiteRef_ListID")
            If IsDBNull(dr("ParentSiteRef_FullName")) Then ParentSiteRef_FullName = "" Else ParentSiteRef_FullName = dr("ParentSiteRef_FullName")
            If IsDBNull(dr("IsDefaultSite")) Then IsDefaultSite = "" Else IsDefaultSite = dr("IsDefaultSite")
            If IsDBNull(dr("SiteDesc")) Then SiteDesc = "" Else SiteDesc = dr("SiteDesc")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("SiteAddress_Addr1")) Then SiteAddress_Addr1 = "" Else SiteAddress_Addr1 = dr("SiteAddress_Addr1")
            If IsDBNull(dr("SiteAddress_Addr2")) Then SiteAddress_Addr2 = "" Else SiteAddress_Addr2 = dr("SiteAddress_Addr2")
            If IsDBNull(dr("SiteAddress_Addr3")) Then SiteAddress_Addr3 = "" Else SiteAddress_Addr3 = dr("SiteAddress_Addr3")
            If IsDBNull(dr("SiteAddress_Addr4")) Then SiteAddress_Addr4 = "" Else SiteAddress_Addr4 = dr("SiteAddress_Addr4")
            If IsDBNull(dr("SiteAddress_Addr5")) Then SiteAddress_Addr5 = "" Else SiteAddress_Addr5 = dr("SiteAddress_Addr5")
            If IsDBNull(dr("SiteAddress_City")) Then SiteAddress_City = "" Else SiteAddress_City = dr("SiteAddress_City")
            If IsDBNull(dr("SiteAddress_State")) Then SiteAddress_State = "" Else SiteAddress_State = dr("SiteAddress_State")
            If IsDBNull(dr("SiteAddress_PostalCode")) Then SiteAddress_PostalCode = "" Else SiteAddress_PostalCode = dr("SiteAddress_PostalCode")
            If IsDBNull(dr("SiteAddress_Country")) Then SiteAddress_Country = "" Else SiteAddress_Country = dr("SiteAddress_Country")
            If IsDBNull(dr("SiteAddressBlock_Addr1")) Then SiteAddressBlock_Addr1 = "" Else SiteAddressBlock_Addr1 = dr("SiteAddressBlock_Addr1")
            If IsDBNull(dr("SiteAddressBlock_Addr2")) Then SiteAddressBlock_Addr2 = "" Else SiteAddressBlock_Addr2 = dr("SiteAddressBlock_Addr2")
            If IsDBNull(dr("SiteAddressBlock_Addr3")) Then SiteAddressBlock_Addr3 = "" Else SiteAddressBlock_Addr3 = dr("SiteAddressBlock_Addr3")
            If IsDBNull(dr("SiteAddressBlock_Addr4")) Then SiteAddressBlock_Addr4 = "" Else SiteAddressBlock_Addr4 = dr("SiteAddressBlock_Addr4")
            If IsDBNull(dr("SiteAddressBlock_Addr5")) Then SiteAddressBlock_Addr5 = "" Else SiteAddressBlock_Addr5 = dr("SiteAddressBlock_Addr5")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")

            ' Only this column is passed through LCase, so "MOD" becomes "mod"; every other column
            ' is copied unchanged.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' The error is swallowed after logging, so this Sub gives the caller no signal and the
            ' caller must not assume every field was loaded.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Returns "" when the record may be added and a message otherwise; Name is the only field
    ''' required for an add.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim str As String = ""
            If Me.Name = "" Then str &= "To add an InventorySite record, you need to enter a name."
            Return str
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Both checks run independently and their messages are joined with no separator, so a record
    ''' missing both ListID and EditSequence gets the two sentences back to back in one string.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim str As String = ""
            If Me.ListID = "" Then str &= "To update an InventorySite record, you have to provide a valid ListID."
            If Me.EditSequence = "" Then str &= "To update an InventorySite record, you have to provide a valid EditSequence."
            Return str
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Appends this record's child elements to gXmlBuilder without opening or closing the
    ''' surrounding request element, so the caller must open that element before the call and close
    ''' it afterwards. The return value is "" on success or the exception message.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' Elements are written in the order of these calls, which fixes their order in the
                ' XML; reordering the lines changes the output order.
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                ' The ParentSiteRef aggregate is opened only when at least one of its two fields
                ' is set, so no empty aggregate is written.
                If Me.ParentSiteRef_ListID <> "" Or Me.ParentSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentSiteRef", "", "", "")
                    If Me.ParentSiteRef_ListID <> "" Then .CreateElement("ListID", Me.ParentSiteRef_ListID)
                    ' ListID wins over FullName: with both set, only ListID is written, and
                    ' FullName is written only when ListID is "". For example,
                    ' ParentSiteRef_FullName "Main" with no ListID gives a ParentSiteRef that
                    ' holds just FullName "Main".
                    If Me.ParentSiteRef_FullName <> "" And Me.ParentSiteRef_ListID = "" Then .CreateElement("FullName", Me.ParentSiteRef_FullName)
                    .EndAggregate("ParentSiteRef")
                End If
                If Me.SiteDesc <> "" Then .CreateElement("SiteDesc", Me.SiteDesc)
                If Me.Contact <> "" Then .CreateElement("Contact", Me.Contact)
                If Me.Phone <> "" Then .CreateElement("Phone", Me.Phone)
                If Me.Fax <> "" Then .CreateElement("Fax", Me.Fax)
                If Me.Email <> "" Then .CreateElement("Email", Me.Email)
                ' Any one of the nine address fields opens SiteAddress. Inside it the elements
                ' follow the order Addr1 to Addr5, City, State, PostalCode, Country, whatever the
                ' order tested here. For example, only City "Denver" gives a SiteAddress with City
                ' alone.
                If Me.SiteAddress_Addr1 <> "" Or Me.SiteAddress_Addr2 <> "" Or Me.SiteAddress_Addr3 <> "" Or Me.SiteAddress_Addr4 <> "" Or Me.SiteAddress_Addr5 <> "" Or Me.SiteAddress_City <> "" Or Me.SiteAddress_Country <> "" Or Me.SiteAddress_PostalCode <> "" Or Me.SiteAddress_State <> "" Then
                    .OpenAggregateOnly("SiteAddress", "", "", "")
                    If Me.SiteAddress_Addr1 <> "" Then .CreateElement("Addr1", Me.SiteAddress_Addr1)
                    If Me.SiteAddress_Addr2 <> "" Then .CreateElement("Addr2", Me.SiteAddress_Addr2)
                    If Me.SiteAddress_Addr3 <> "" Then .CreateElement("Addr3", Me.SiteAddress_Addr3)
                    If Me.SiteAddress_Addr4 <> "" Then .CreateElement("Addr4", Me.SiteAddress_Addr4)
                    If Me.SiteAddress_Addr5 <> "" Then .CreateElement("Addr5", Me.SiteAddress_Addr5)
                    If Me.SiteAddress_City <> "" Then .CreateElement("City", Me.SiteAddress_City)
                    If Me.SiteAddress_State <> "" Then .CreateElement("State", Me.SiteAddress_State)
                    If Me.SiteAddress_PostalCode <> "" Then .CreateElement("PostalCode", Me.SiteAddress_PostalCode)
                    If Me.SiteAddress_Country <> "" Then .CreateElement("Country", Me.SiteAddress_Country)
                    ' If a CreateElement call inside the aggregate throws, control jumps to Catch
                    ' and this EndAggregate is not reached.
                    .EndAggregate("SiteAddress")
                End If

            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Uses the same element layout as BuildXml_AddRq, except that ListID and EditSequence come
    ''' first. Fields left as "" are omitted, so this request cannot set a field to empty, only
    ''' leave it out.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' These two are written only when present, so this method does not enforce them;
                ' CheckBeforeSend_ModRq is what rejects a record that lacks either one.
                If Me.ListID <> "" Then .CreateElement("ListID", Me.ListID)
                If Me.EditSequence <> "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Me.Name <> "" Then .CreateElement("Name", Me.Name)
                If Me.IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Me.ParentSiteRef_ListID <> "" Or Me.ParentSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentSiteRef", "", "", "")
                    If Me.ParentSiteRef_ListID <> "" Then .CreateElement("ListID", Me.ParentSiteRef_ListID)
                    If Me.ParentSiteRef_FullName <> "" And Me.ParentSiteRef_ListID = "" Then .CreateElement("FullName", Me.ParentSiteRef_FullName)
                    .EndAggregate("ParentSiteRef")
                End If
                If Me.SiteDesc <> "" Then .CreateElement("SiteDesc", Me.SiteDesc)
                If Me.Contact <> "" Then .CreateElement("Contact", Me.Contact)
                If Me.Phone <> "" Then .CreateElement("Phone", Me.Phone)
                If Me.Fax <> "" Then .CreateElement("Fax", Me.Fax)
                If Me.Email <> "" Then .CreateElement("Email", Me.Email)
                If Me.SiteAddress_Addr1 <> "" Or Me.SiteAddress_Addr2 <> "" Or Me.SiteAddress_Addr3 <> "" Or Me.SiteAddress_Addr4 <> "" Or Me.SiteAddress_Addr5 <> "" Or Me.SiteAddress_City <> "" Or Me.SiteAddress_Country <> "" Or Me.SiteAddress_PostalCode <> "" Or Me.SiteAddress_State <> "" Then
                    .OpenAggregateOnly("SiteAddress", "", "", "")
                    If Me.SiteAddress_Addr1 <> "" Then .CreateElement("Addr1", Me.SiteAddress_Addr1)
                    If Me.SiteAddress_Addr2 <> "" Then .CreateElement("Addr2", Me.SiteAddress_Addr2)
                    If Me.SiteAddress_Addr3 <> "" Then .CreateElement("Addr3", Me.SiteAddress_Addr3)
                    If Me.SiteAddress_Addr4 <> "" Then .CreateElement("Addr4", Me.SiteAddress_Addr4)
                    If Me.SiteAddress_Addr5 <> "" Then .CreateElement("Addr5", Me.SiteAddress_Addr5)
                    If Me.SiteAddress_City <> "" Then .CreateElement("City", Me.SiteAddress_City)
                    If Me.SiteAddress_State <> "" Then .CreateElement("State", Me.SiteAddress_State)
                    If Me.SiteAddress_PostalCode <> "" Then .CreateElement("PostalCode", Me.SiteAddress_PostalCode)
                    If Me.SiteAddress_Country <> "" Then .CreateElement("Country", Me.SiteAddress_Country)
                    .EndAggregate("SiteAddress")
                End If

            End With
            ' "" signals success to the caller, the same convention the CheckBeforeSend methods
            ' use.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. InventorySite: " & gIDKEYUpdating, gMyName, False)
            NewError("InventorySite", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
