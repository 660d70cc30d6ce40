''' <summary>
''' Holds one job type record as strings, loads it from a database row, checks it and writes it as
''' XML for an add request. SetDataFromDB fills the fields and sets the global gIDKEYUpdating to the
''' record's ListID. CheckBeforeSend_AddRq and BuildXml_AddRq then read those fields, so they rely
''' on that load having run first. Each method catches its own exceptions, logs them with
''' gIDKEYUpdating and records them through NewError instead of rethrowing. The two functions return
''' an empty string on success and a message otherwise.
''' </summary>
Public Class JobType
    'Maps to JobTypeRet
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    Public IsActive As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public Sublevel As String = ""
    'UserData here is not TimeModified.
    Public UserData As String = ""

    ''' <summary>
    ''' SetDataFromDB stores this in lowercase, so "ADD" in the row becomes "add".
    ''' </summary>
    Public Operation As String = ""

    Public Sub SetDataFromDB(ByRef dr As Object)
        'dr is MySql.Data.MySqlClient.MySqlDataReader or Oracle.ManagedDataAccess.Client.OracleDataReader
        Try
            ' A null column becomes an empty string, which BuildXml_AddRq treats as not set and
            ' leaves out.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' This is set before the other columns are read, so an error later in this load, or in
            ' the other methods, is logged under this record's ListID.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The load stops at the failing column, so fields after it keep their earlier values.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. JobType: " & gIDKEYUpdating, gMyName, False)
            NewError("JobType", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    'AddRq - Checks
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            ' An empty result means the record may be sent, and any text is the reason it may not.
            If Name = "" Then msg &= "To add a JobType record, you need to enter a name."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. JobType: " & gIDKEYUpdating, gMyName, False)
            NewError("JobType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    'AddRq - Build Xml
    Public Function BuildXml_AddRq() As String
        Try
            ' Elements are appended to the shared gXmlBuilder in this order, and no enclosing
            ' request aggregate is opened or closed here.
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                'ParentRef
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    ' When both are set, ListID wins: ListID "X" with FullName "A/B" gives a
                    ' ParentRef containing only ListID "X".
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. JobType: " & gIDKEYUpdating, gMyName, False)
            NewError("JobType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
