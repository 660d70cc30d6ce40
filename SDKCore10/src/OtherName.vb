''' <summary>
''' Holds one OtherName record as strings and turns a database row into XML request elements for
''' adding or modifying that record. SetDataFromDB fills the fields from a row, turning nulls into
''' empty strings and copying ListID into the shared gIDKEYUpdating so later error reports name the
''' record. The CheckBeforeSend methods return an empty string when the record has what an add or a
''' modify needs, or concatenated messages otherwise. The BuildXml methods append elements for the
''' non-empty fields to the shared builder gXmlBuilder, so the fields must be loaded first and the
''' elements land wherever that builder currently is. Every method catches its own exceptions, logs
''' them with the current gIDKEYUpdating and reports them through NewError.
''' </summary>
Public Class OtherName

    ''' <summary>
    ''' An empty ListID fails CheckBeforeSend_ModRq and is left out of the modify XML.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required for a modify together with ListID; an empty value is reported by
    ''' CheckBeforeSend_ModRq and skipped by BuildXml_ModRq.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Kept as text from the row and passed through lb.QBFormatBoolean when written, not written as
    ''' it stands.
    ''' </summary>
    Public IsActive As String = ""
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    ''' <summary>
    ''' The ten fields from Addr1 to Note form one group: if any of them is non-empty, the build
    ''' methods wrap the non-empty ones in a single OtherNameAddress aggregate; if all are empty, no
    ''' aggregate is written.
    ''' </summary>
    Public OtherNameAddress_Addr1 As String = ""
    Public OtherNameAddress_Addr2 As String = ""
    Public OtherNameAddress_Addr3 As String = ""
    Public OtherNameAddress_Addr4 As String = ""
    Public OtherNameAddress_Addr5 As String = ""
    Public OtherNameAddress_City As String = ""
    Public OtherNameAddress_State As String = ""
    Public OtherNameAddress_PostalCode As String = ""
    Public OtherNameAddress_Country As String = ""
    Public OtherNameAddress_Note As String = ""
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    Public AccountNumber As String = ""
    Public Notes As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Stored in lowercase by SetDataFromDB, so a row value of "ADD" is held here as "add" and
    ''' comparisons against it need lowercase text.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late bound and indexed by column name, so a missing column throws and lands in the
    ''' Catch. Each DBNull becomes "" and every other value is converted to String on assignment.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after ListID so a failure on any later column is logged with this record's
            ' ListID; if reading ListID itself fails, the log still carries the previous record's
            ' value.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("CompanyName")) Then CompanyName = "" Else CompanyName = dr("CompanyName")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("Suffix")) Then Suffix = "" Else Suffix = dr("Suffix")
            If IsDBNull(dr("OtherNameAddress_Addr1")) Then OtherNameAddress_Addr1 = "" Else OtherNameAddress_Addr1 = dr("OtherNameAddress_Addr1")
            If IsDBNull(dr("OtherNameAddress_Addr2")) Then OtherNameAddress_Addr2 = "" Else OtherNameAddress_Addr2 = dr("OtherNameAddress_Addr2")
            If IsDBNull(dr("OtherNameAddress_Addr3")) Then OtherNameAddress_Addr3 = "" Else OtherNameAddress_Addr3 = dr("OtherNameAddress_Addr3")
            If IsDBNull(dr("OtherNameAddress_Addr4")) Then OtherNameAddress_Addr4 = "" Else OtherNameAddress_Addr4 = dr("OtherNameAddress_Addr4")
            If IsDBNull(dr("OtherNameAddress_Addr5")) Then OtherNameAddress_Addr5 = "" Else OtherNameAddress_Addr5 = dr("OtherNameAddress_Addr5")
            If IsDBNull(dr("OtherNameAddress_City")) Then OtherNameAddress_City = "" Else OtherNameAddress_City = dr("OtherNameAddress_City")
            If IsDBNull(dr("OtherNameAddress_State")) Then OtherNameAddress_State = "" Else OtherNameAddress_State = dr("OtherNameAddress_State")
            If IsDBNull(dr("OtherNameAddress_PostalCode")) Then OtherNameAddress_PostalCode = "" Else OtherNameAddress_PostalCode = dr("OtherNameAddress_PostalCode")
            If IsDBNull(dr("OtherNameAddress_Country")) Then OtherNameAddress_Country = "" Else OtherNameAddress_Country = dr("OtherNameAddress_Country")
            If IsDBNull(dr("OtherNameAddress_Note")) Then OtherNameAddress_Note = "" Else OtherNameAddress_Note = dr("OtherNameAddress_Note")
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("AltContact")) Then AltContact = "" Else AltContact = dr("AltContact")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Only this field is lowercased; every other column is copied with its case unchanged.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' The error is logged and reported, not rethrown. Fields read before the failing
            ' column already hold the new row's values while the rest keep their old ones, so the
            ' object can mix two records.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when an add may proceed, otherwise the message text; Name is the only field
    ''' checked.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String

        Try
            Dim ls As String = ""

            ' mandatory fields
            If Name = "" Then ls = ls & "To add an OtherName record, you need to enter a name."
            ' Still "" when Name is set, which callers read as passing.
            Return ls

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the rule that any non-empty result means the
            ' check did not pass.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' The two tests run independently and their messages are joined with no separator. An empty
    ''' ListID with EditSequence "abc" gives only the ListID message, while both empty give the two
    ''' sentences run together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ls As String = ""

            ' Only emptiness is tested; whether the ListID exists is not checked here.
            If ListID = "" Then ls = ls & "To update an OtherName record, you have to provide a valid ListID."
            If EditSequence = "" Then ls = ls & "To update an OtherName record, you have to provide a valid EditSequence."
            Return ls

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes child elements for an add in a fixed order; empty fields produce no element. It opens
    ''' no enclosing aggregate of its own, so the record's outer element is handled around this
    ''' call.
    ''' </summary>
    Public Function BuildXml_AddRq() As String

        Try
            ' lb refers to the shared builder, so these elements accumulate after whatever the
            ' builder already holds.
            Dim lb As XMLBLDR = gXmlBuilder

            If Name <> "" Then lb.CreateElement("Name", Name)
            ' The stored text is converted by the builder's QBFormatBoolean before it is written.
            If IsActive <> "" Then lb.CreateElement("IsActive", lb.QBFormatBoolean(IsActive))
            If CompanyName <> "" Then lb.CreateElement("CompanyName", CompanyName)
            If Salutation <> "" Then lb.CreateElement("Salutation", Salutation)
            If FirstName <> "" Then lb.CreateElement("FirstName", FirstName)
            If MiddleName <> "" Then lb.CreateElement("MiddleName", MiddleName)
            If LastName <> "" Then lb.CreateElement("LastName", LastName)
            ' Any single non-empty address field opens the aggregate. For example, City set to
            ' some text with the other nine fields empty yields an OtherNameAddress holding just a
            ' City element.
            If OtherNameAddress_Addr1 <> "" Or
                OtherNameAddress_Addr2 <> "" Or
                OtherNameAddress_Addr3 <> "" Or
                OtherNameAddress_Addr4 <> "" Or
                OtherNameAddress_Addr5 <> "" Or
                OtherNameAddress_City <> "" Or
                OtherNameAddress_Country <> "" Or
                OtherNameAddress_Note <> "" Or
                OtherNameAddress_PostalCode <> "" Or
                OtherNameAddress_State <> "" Then
                ' Every OpenAggregateOnly here is paired with the EndAggregate below inside the
                ' same If, so the aggregate is always closed before Phone is written.
                lb.OpenAggregateOnly("OtherNameAddress", "", "", "")
                If OtherNameAddress_Addr1 <> "" Then lb.CreateElement("Addr1", OtherNameAddress_Addr1)
                If OtherNameAddress_Addr2 <> "" Then lb.CreateElement("Addr2", OtherNameAddress_Addr2)
                If OtherNameAddress_Addr3 <> "" Then lb.CreateElement("Addr3", OtherNameAddress_Addr3)
                If OtherNameAddress_Addr4 <> "" Then lb.CreateElement("Addr4", OtherNameAddress_Addr4)
                If OtherNameAddress_Addr5 <> "" Then lb.CreateElement("Addr5", OtherNameAddress_Addr5)
                If OtherNameAddress_City <> "" Then lb.CreateElement("City", OtherNameAddress_City)
                If OtherNameAddress_State <> "" Then lb.CreateElement("State", OtherNameAddress_State)
                If OtherNameAddress_PostalCode <> "" Then lb.CreateElement("PostalCode", OtherNameAddress_PostalCode)
                If OtherNameAddress_Country <> "" Then lb.CreateElement("Country", OtherNameAddress_Country)
                If OtherNameAddress_Note <> "" Then lb.CreateElement("Note", OtherNameAddress_Note)
                ' Closing here keeps the contact and note elements outside the address aggregate.
                lb.EndAggregate("OtherNameAddress")
            End If

            If Phone <> "" Then lb.CreateElement("Phone", Phone)
            If AltPhone <> "" Then lb.CreateElement("AltPhone", AltPhone)
            If Fax <> "" Then lb.CreateElement("Fax", Fax)
            If Email <> "" Then lb.CreateElement("Email", Email)
            If Contact <> "" Then lb.CreateElement("Contact", Contact)
            If AltContact <> "" Then lb.CreateElement("AltContact", AltContact)
            If AccountNumber <> "" Then lb.CreateElement("AccountNumber", AccountNumber)
            If Notes <> "" Then lb.CreateElement("Notes", Notes)
            If ExternalGUID <> "" Then lb.CreateElement("ExternalGUID", ExternalGUID)

            ' Clears only the local reference; gXmlBuilder still holds the builder and everything
            ' written to it.
            lb = Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' On failure the exception text is returned, and elements written before the error
            ' stay in the shared builder.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Same layout as BuildXml_AddRq but led by ListID and EditSequence. It returns "" on success
    ''' and the exception text on failure. Empty ListID or EditSequence values are silently skipped
    ''' here, so CheckBeforeSend_ModRq is what reports them.
    ''' </summary>
    Public Function BuildXml_ModRq() As String

        Try

            Dim lb As XMLBLDR = gXmlBuilder

            ' ListID and EditSequence are written first, ahead of every other element.
            If ListID <> "" Then lb.CreateElement("ListID", ListID)
            If EditSequence <> "" Then lb.CreateElement("EditSequence", EditSequence)
            If Name <> "" Then lb.CreateElement("Name", Name)
            If IsActive <> "" Then lb.CreateElement("IsActive", lb.QBFormatBoolean(IsActive))
            If CompanyName <> "" Then lb.CreateElement("CompanyName", CompanyName)
            If Salutation <> "" Then lb.CreateElement("Salutation", Salutation)
            If FirstName <> "" Then lb.CreateElement("FirstName", FirstName)
            If MiddleName <> "" Then lb.CreateElement("MiddleName", MiddleName)
            If LastName <> "" Then lb.CreateElement("LastName", LastName)
            ' Same address rule as the add request: the aggregate appears only when at least one
            ' of the ten fields is non-empty.
            If OtherNameAddress_Addr1 <> "" Or
                OtherNameAddress_Addr2 <> "" Or
                OtherNameAddress_Addr3 <> "" Or
                OtherNameAddress_Addr4 <> "" Or
                OtherNameAddress_Addr5 <> "" Or
                OtherNameAddress_City <> "" Or
                OtherNameAddress_Country <> "" Or
                OtherNameAddress_Note <> "" Or
                OtherNameAddress_PostalCode <> "" Or
                OtherNameAddress_State <> "" Then
                ' The matching EndAggregate follows the Note element inside this If.
                lb.OpenAggregateOnly("OtherNameAddress", "", "", "")
                If OtherNameAddress_Addr1 <> "" Then lb.CreateElement("Addr1", OtherNameAddress_Addr1)
                If OtherNameAddress_Addr2 <> "" Then lb.CreateElement("Addr2", OtherNameAddress_Addr2)
                If OtherNameAddress_Addr3 <> "" Then lb.CreateElement("Addr3", OtherNameAddress_Addr3)
                If OtherNameAddress_Addr4 <> "" Then lb.CreateElement("Addr4", OtherNameAddress_Addr4)
                If OtherNameAddress_Addr5 <> "" Then lb.CreateElement("Addr5", OtherNameAddress_Addr5)
                If OtherNameAddress_City <> "" Then lb.CreateElement("City", OtherNameAddress_City)
                If OtherNameAddress_State <> "" Then lb.CreateElement("State", OtherNameAddress_State)
                If OtherNameAddress_PostalCode <> "" Then lb.CreateElement("PostalCode", OtherNameAddress_PostalCode)
                If OtherNameAddress_Country <> "" Then lb.CreateElement("Country", OtherNameAddress_Country)
                If OtherNameAddress_Note <> "" Then lb.CreateElement("Note", OtherNameAddress_Note)
                lb.EndAggregate("OtherNameAddress")
            End If

            If Phone <> "" Then lb.CreateElement("Phone", Phone)
            If AltPhone <> "" Then lb.CreateElement("AltPhone", AltPhone)
            If Fax <> "" Then lb.CreateElement("Fax", Fax)
            If Email <> "" Then lb.CreateElement("Email", Email)
            If Contact <> "" Then lb.CreateElement("Contact", Contact)
            If AltContact <> "" Then lb.CreateElement("AltContact", AltContact)
            If AccountNumber <> "" Then lb.CreateElement("AccountNumber", AccountNumber)
            If Notes <> "" Then lb.CreateElement("Notes", Notes)

            ' Releases only the local variable; the built elements remain in gXmlBuilder for the
            ' caller.
            lb = Nothing

            ' An empty result means the elements were written without error.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. OtherName: " & gIDKEYUpdating, gMyName, False)
            NewError("OtherName", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' A non-empty result signals failure, and any elements written before the exception
            ' remain in the shared builder.
            Return ex.Message
        End Try

    End Function

End Class
