''' <summary>
''' Holds one subtotal item record as string fields, loads them from a database row, checks them and
''' writes them as XML request elements. SetDataFromDB fills each field from the row, turning
''' database nulls into empty strings, and copies the ListID into the global gIDKEYUpdating so later
''' error messages name the record. The CheckBeforeSend methods return an empty string when the
''' fields an add or modify request needs are present, otherwise the joined messages. The BuildXml
''' methods append only non-empty fields to the shared gXmlBuilder and return an empty string on
''' success. Every method logs exceptions to glog and records them through NewError, and the
''' functions return the exception message.
''' </summary>
Public Class ItemSubtotal
    ''' <summary>
    ''' Every field is a string, and an empty string means no value, which is why the builders skip
    ''' empty fields.
    ''' </summary>
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public BarCodeValue As String = ""
    Public IsActive As String = ""
    Public ItemDesc As String = ""
    Public SpecialItemType As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' SetDataFromDB stores this lowercased, and no method in this class writes it to XML.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so a missing column raises an exception that is
    ''' logged, and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            'Primary key
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = CStr(dr("ListID"))
            End If
            ' This is set right after the key is read, so any later failure for this row is logged
            ' against this ListID.
            gIDKEYUpdating = ListID

            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = CStr(dr("TimeCreated"))
            End If

            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = CStr(dr("TimeModified"))
            End If

            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = CStr(dr("EditSequence"))
            End If

            If IsDBNull(dr("Name")) Then
                Name = ""
            Else
                Name = CStr(dr("Name"))
            End If

            If IsDBNull(dr("IsActive")) Then
                IsActive = ""
            Else
                IsActive = CStr(dr("IsActive"))
            End If
            If IsDBNull(dr("BarCodeValue")) Then
                BarCodeValue = ""
            Else
                BarCodeValue = CStr(dr("BarCodeValue"))
            End If


            If IsDBNull(dr("ItemDesc")) Then
                ItemDesc = ""
            Else
                ItemDesc = CStr(dr("ItemDesc"))
            End If
            If IsDBNull(dr("SpecialItemType")) Then
                SpecialItemType = ""
            Else
                SpecialItemType = CStr(dr("SpecialItemType"))
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = CStr(dr("ExternalGUID"))
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = CStr(dr("UserData"))
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' The value is lowercased, so for example "Add" and "ADD" are both stored as
                ' "add".
                Operation = CStr(LCase(dr("Operation")))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemSubtotal: " & gIDKEYUpdating, gMyName)
            NewError("ItemSubtotal", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    Function CheckBeforeSend_AddRq() As String
        Try
            Dim errors As String = ""
            ' Only Name is required for an add, and an empty result means the record can be sent.
            If Name = "" Then
                errors &= "To add an ItemSubtotal record, you need to enter a name."
            End If

            Return errors
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemSubtotal: " & gIDKEYUpdating, gMyName)
            NewError("ItemSubtotal", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    Function CheckBeforeSend_ModRq() As String
        Try
            Dim errors As String = ""
            ' Both checks always run, so a record missing both values gets the two messages joined
            ' with no separator between them.
            If ListID = "" Then
                errors &= "To update an ItemSubtotal record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errors &= "To update an ItemSubtotal record, you have to provide a valid EditSequence."
            End If

            Return errors
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemSubtotal: " & gIDKEYUpdating, gMyName)
            NewError("ItemSubtotal", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Elements are written in a fixed order at the builder's current position. SpecialItemType,
    ''' UserData, Operation and the timestamps are never written.
    ''' </summary>
    Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                ' BarCodeValue is wrapped in a BarCode aggregate that is opened and closed around
                ' that single element.
                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                ' IsActive is passed through QBFormatBoolean rather than written as stored.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
            End With

            ' An empty string signals success, matching the convention of the CheckBeforeSend
            ' methods.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemSubtotal: " & gIDKEYUpdating, gMyName)
            NewError("ItemSubtotal", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' ListID and EditSequence are written first, ahead of the editable fields. Unlike
                ' the add request, ExternalGUID is not sent.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If BarCodeValue <> "" Then
                    .OpenAggregateOnly("BarCode")
                    .CreateElement("BarCodeValue", BarCodeValue)
                    .EndAggregate("BarCode")
                End If
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ItemDesc <> "" Then .CreateElement("ItemDesc", ItemDesc)
            End With

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemSubtotal: " & gIDKEYUpdating, gMyName)
            NewError("ItemSubtotal", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
