' Loads one sales rep from a database row, checks that it has the fields an add or modify request
' needs, and writes those fields as XML elements into the shared gXmlBuilder. SetDataFromDB is
' meant to run first: it fills the public fields and sets gIDKEYUpdating, which every error log in
' the class then quotes. A CheckBeforeSend method returns an empty string when the record passes
' and message text when it fails. The matching BuildXml method returns an empty string on success
' and the exception message on failure.
Imports System.Data.OleDb
Imports SDKDB10

Imports Enumerations

Partial Public Class SalesReceipts
    ''' <summary>
    ''' Delegate signatures for reporting status text, sent-versus-total counts, cancellation, and
    ''' child table or record progress.
    ''' </summary>
    Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Delegate Sub CancelEventEventHandler()
    Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
End Class

Public Class SalesRep
    ''' <summary>
    ''' An empty string in any of these fields means "not supplied", and the BuildXml methods leave
    ''' that element out.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""

    Public Initial As String = ""
    Public IsActive As String = ""

    ''' <summary>
    ''' These start as the text "NULL" rather than empty; SetDataFromDB turns a DB null into "".
    ''' </summary>
    Public SalesRepEntityRef_ListID As String = "NULL"
    Public SalesRepEntityRef_FullName As String = "NULL"

    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' DR is late bound and read by column name, so every column named here must exist in the row.
    ''' An exception partway through keeps the fields already assigned and leaves the rest
    ''' unchanged.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef DR As Object)
        Try
            If IsDBNull(DR("ListID")) Then ListID = "" Else ListID = DR("ListID")
            ' Set right after ListID so any failure on a later column, or in the other methods, is
            ' logged against this record.
            gIDKEYUpdating = ListID
            If IsDBNull(DR("TimeCreated")) Then TimeCreated = "" Else TimeCreated = DR("TimeCreated")
            If IsDBNull(DR("TimeModified")) Then TimeModified = "" Else TimeModified = DR("TimeModified")
            If IsDBNull(DR("EditSequence")) Then EditSequence = "" Else EditSequence = DR("EditSequence")
            If IsDBNull(DR("Initial")) Then Initial = "" Else Initial = DR("Initial")
            If IsDBNull(DR("IsActive")) Then IsActive = "" Else IsActive = DR("IsActive")
            If IsDBNull(DR("SalesRepEntityRef_ListID")) Then
                SalesRepEntityRef_ListID = ""
            Else
                SalesRepEntityRef_ListID = DR("SalesRepEntityRef_ListID")
            End If
            If IsDBNull(DR("SalesRepEntityRef_FullName")) Then
                SalesRepEntityRef_FullName = ""
            Else
                SalesRepEntityRef_FullName = DR("SalesRepEntityRef_FullName")
            End If
            If IsDBNull(DR("UserData")) Then UserData = "" Else UserData = DR("UserData")
            ' Stored in lowercase, so a value of "Add" is kept as "add".
            If IsDBNull(DR("Operation")) Then Operation = "" Else Operation = LCase(DR("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesRep: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesRep", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    ''' <summary>
    ''' Messages are joined with no separator. A record missing both Initial and the entity
    ''' reference returns both sentences run together, and a non-empty result means the add should
    ''' not be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sRetStr As String = ""

            If Initial = "" Then sRetStr &= "To add a SalesRep record, you need to enter an Initial."

            ' Only one of the two identifiers is required.
            If SalesRepEntityRef_ListID = "" And SalesRepEntityRef_FullName = "" Then sRetStr &= "To add a SalesRep, you need to enter a SalesRepEntityRef ListID or FullName."

            Return sRetStr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesRep: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesRep", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A modify needs both the record's ListID and its current EditSequence; the other fields may
    ''' be empty.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sRetStr As String = ""

            If ListID = "" Then sRetStr &= "To update a SalesRep record, you have to provide a valid ListID."

            If EditSequence = "" Then sRetStr &= "To update a SalesRep record, you have to provide a valid EditSequence."

            Return sRetStr
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. SalesRep: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesRep", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to whatever gXmlBuilder currently has open and does not open or close the
    ''' request element itself.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Initial <> "" Then .CreateElement("Initial", Initial)
                ' The stored IsActive text passes through QBFormatBoolean rather than being
                ' written as is.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))

                If SalesRepEntityRef_ListID <> "" Or SalesRepEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepEntityRef", "", "", "")
                    If SalesRepEntityRef_ListID <> "" Then .CreateElement("ListID", SalesRepEntityRef_ListID)
                    ' ListID takes priority. With ListID "80000001" and FullName "Smith" both set,
                    ' only ListID is written, and FullName is used only when ListID is empty.
                    If SalesRepEntityRef_FullName <> "" And SalesRepEntityRef_ListID = "" Then .CreateElement("FullName", SalesRepEntityRef_FullName)
                    .EndAggregate("SalesRepEntityRef")
                End If

            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesRep: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesRep", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes ListID and EditSequence ahead of the editable fields, followed by the same fields and
    ''' reference rules as the add request.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder

                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Initial <> "" Then .CreateElement("Initial", Initial)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))


                If SalesRepEntityRef_ListID <> "" Or SalesRepEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepEntityRef", "", "", "")
                    If SalesRepEntityRef_ListID <> "" Then .CreateElement("ListID", SalesRepEntityRef_ListID)
                    ' As in the add request, FullName is sent only when the reference ListID is
                    ' empty.
                    If SalesRepEntityRef_FullName <> "" And SalesRepEntityRef_ListID = "" Then .CreateElement("FullName", SalesRepEntityRef_FullName)
                    .EndAggregate("SalesRepEntityRef")
                End If

            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesRep: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesRep", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
