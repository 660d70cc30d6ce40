' Holds one vendor type record as plain strings, copies it from a database row, checks it and
' writes it out as XML elements. SetDataFromDB fills every field, turning database nulls into
' empty strings. CheckBeforeSend_AddRq returns collected error text, where empty means ready.
' BuildXml_AddRq appends elements to the shared gXmlBuilder. All three methods log failures
' against gIDKEYUpdating, which only SetDataFromDB sets, so it should run first for errors to name
' this record. Option Strict Off lets the late-bound row and its Object values be assigned
' straight to these String fields.
Option Strict Off
Imports SDKDB10

Public Class VendorType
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
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Columns are read by name in order, so a missing column throws here and the remaining fields
    ''' keep their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            '----Identifier.
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set as soon as ListID is known, so a failure later in this or the other methods is
            ' logged against this record.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = dr("Name")
            End If

            If IsDBNull(dr("FullName")) Then
                FullName = ""
            Else
                FullName = dr("FullName")
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If

            If IsDBNull(dr("ParentRef_ListID")) Then
                ParentRef_ListID = ""
            Else
                ParentRef_ListID = dr("ParentRef_ListID")
            End If
            If IsDBNull(dr("ParentRef_FullName")) Then
                ParentRef_FullName = ""
            Else
                ParentRef_FullName = dr("ParentRef_FullName")
            End If

            If IsDBNull(dr("Sublevel")) Then
                Sublevel = ""
            Else
                Sublevel = dr("Sublevel")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Only Operation is normalised, so "ADD" and "Add" are both stored as "add".
                Operation = LCase(dr("Operation"))
            End If


        Catch ex As Exception
            ' The error is logged and recorded but not rethrown, so the caller gets no signal from
            ' this Sub.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Public Function CheckBeforeSend_AddRq() As String
        'Returns a string with all the errors in it. So, if string = "" = no errors and good to send.
        Try
            Dim err As String = ""

            '----Name is mandatory.
            If Name = "" Then
                ' Messages are joined with no separator, and Name is the only field checked.
                err = err & "To add a VendorType record, you need to enter a name."
            End If


            Return err

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes the result non-empty, so a failed check reads as
            ' a failure rather than as ready to send.
            Return ex.Message
        End Try
    End Function

#Region "BuildingXML"
    ''' <summary>
    ''' Builds no XML string of its own: it appends Name, IsActive and ParentRef in that order to
    ''' gXmlBuilder and skips empty fields. It returns "" on success or the exception message on
    ''' failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Name <> "" Then
                    .CreateElement("Name", Name)
                End If

                If IsActive <> "" Then
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                End If

                ' ParentRef is opened when either reference field is set.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then
                        .CreateElement("ListID", ParentRef_ListID)
                    End If
                    ' At most one child is written, with ListID taking priority: ListID "X" plus
                    ' FullName "A" writes only ListID.
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then
                        .CreateElement("FullName", ParentRef_FullName)
                    End If
                    .EndAggregate("ParentRef")
                End If
            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. VendorType: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region

End Class
