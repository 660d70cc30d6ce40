' Defines StandardTerms and Template. StandardTerms loads a standard terms record from a database
' row, checks it and writes its fields as XML elements through the shared gXmlBuilder. Template is
' a plain holder of template list fields. For StandardTerms the order is SetDataFromDB, which also
' sets the global gIDKEYUpdating to the record's ListID, then CheckBeforeSend_AddRq, then
' BuildXml_AddRq. The two functions return "" on success and message text otherwise, and every
' method logs failures through glog and NewError instead of throwing.
Imports SDKDB10.SDKCallBackRoutines
Imports SDKDB10.SDKRequests

Public Class StandardTerms

    Public Const TableNameDB As String = "standardterms"
    Public Const TableNameQB As String = "StandardTerms"
    ''' <summary>
    ''' Enumeration value for this table; none of the methods below use it.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.StandardTerms

    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public StdDueDays As String
    Public StdDiscountDays As String
    Public DiscountPct As String
    Public UserData As String
    Public Operation As String

    Public Sub New()

        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        StdDueDays = ""
        StdDiscountDays = ""
        DiscountPct = ""
        UserData = ""
        Operation = ""

    End Sub

    ''' <summary>
    ''' Each null column becomes ""; a missing column throws to the Catch, leaving the fields after
    ''' it unchanged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) = True Then
                ListID = ""
            Else : ListID = dr("ListID")
            End If
            ' Set right after ListID is read, so error messages from here and from the check and
            ' build methods name this record's ListID; it stays set after the method returns.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) = True Then
                TimeCreated = ""
            Else : TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) = True Then
                TimeModified = ""
            Else : TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) = True Then
                EditSequence = ""
            Else : EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("Name")) = True Then
                Name = ""
            Else : Name = dr("Name")
            End If
            If IsDBNull(dr("IsActive")) = True Then
                IsActive = ""
            Else : IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("StdDueDays")) = True Then
                StdDueDays = ""
            Else : StdDueDays = dr("StdDueDays")
            End If
            If IsDBNull(dr("StdDiscountDays")) = True Then
                StdDiscountDays = ""
            Else : StdDiscountDays = dr("StdDiscountDays")
            End If
            If IsDBNull(dr("DiscountPct")) = True Then
                DiscountPct = ""
            Else : DiscountPct = dr("DiscountPct")
            End If
            If IsDBNull(dr("UserData")) = True Then
                UserData = ""
            Else : UserData = dr("UserData")
            End If
            ' Operation is stored lowercased, so "ADD" in the row is held as "add".
            If IsDBNull(dr("Operation")) = True Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. StandardTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent and the reasons otherwise; only an empty Name fails
    ''' the check, and an exception returns its message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim _r As String = ""
            If Name = "" Then _r &= "To add a Date Standard Term record, you need to enter a name."
            CheckBeforeSend_AddRq = _r
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. StandardTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes only child elements and opens no aggregate of its own, unlike
    ''' ShipToAddressRet.BuildXml_AddRq; each field holding "" is omitted.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If StdDueDays <> "" Then .CreateElement("StdDueDays", StdDueDays)
                If StdDiscountDays <> "" Then .CreateElement("StdDiscountDays", StdDiscountDays)
                ' DiscountPct must parse as a Decimal: "2.5" gives 2.5 for QBFormatDecimal, while
                ' "abc" throws, so the function returns the exception message and the elements
                ' written before it stay in gXmlBuilder.
                If DiscountPct <> "" Then .CreateElement("DiscountPct", .QBFormatDecimal(Decimal.Parse(DiscountPct)))
            End With
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. StandardTerms: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            BuildXml_AddRq = ex.Message
        End Try
    End Function
End Class

''' <summary>
''' Holds template list fields as strings, each "" until set; it has no loading or XML methods of
''' its own.
''' </summary>
Public Class Template

    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public TemplateType As String
    Public UserData As String


    Public Sub New()

        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        TemplateType = ""
        UserData = ""

    End Sub

End Class
