' Holds one ship-method record as strings, loaded from a database row with SetDataFromDB, checked
' with CheckBeforeSend_AddRq, and written as Name and IsActive elements through the shared
' gXmlBuilder. SetDataFromDB also puts the ListID into the global gIDKEYUpdating, which all three
' methods add to their error log entries, so it should run first.
Imports Enumerations
Imports SDKDB10

Public Class ShipMethod

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Each DBNull column becomes "", which the later checks and the XML builder treat as not set.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            ' Set before the other columns are read, so an error in any later column is logged
            ' with this record's ID; the global keeps the value after the method returns.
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
            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr("IsActive")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Lowercased, so "ADD" in the database is stored as "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ShipMethod: " & gIDKEYUpdating, gMyName)
            NewError("ShipMethod", "SetDataFromDB", ex.Message, gIDKEYUpdating)

        End Try
    End Sub

    ''' <summary>
    ''' An empty return means ready to send; otherwise it holds the missing-name message or an
    ''' exception message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim MissingElement As String = ""

            If Name = "" Then
                MissingElement += "To add a ShipMethod record, you need to enter a name."
            End If
            Return MissingElement
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ShipMethod: " & gIDKEYUpdating, gMyName)
            NewError("ShipMethod", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Unlike SetCredit, this opens and closes no aggregate of its own and writes only Name and
    ''' IsActive, each only when not "".
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Name <> "" Then _
                    .CreateElement("Name", Name)
                If IsActive <> "" Then _
                    .CreateElement("IsActive", .QBFormatBoolean(IsActive))

            End With

            ' "" means success; on an exception the message is returned instead.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ShipMethod: " & gIDKEYUpdating, gMyName)
            NewError("ShipMethod", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
