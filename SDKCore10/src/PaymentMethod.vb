''' <summary>
''' Holds one payment method record as strings, loads it from a database row, checks it and writes
''' it as XML for an add request. SetDataFromDB should run first, since it stores the record's
''' ListID in the shared gIDKEYUpdating that every method's error log uses. CheckBeforeSend_AddRq
''' and BuildXml_AddRq both return an empty string on success and the exception message on failure.
''' BuildXml_AddRq writes into the shared gXmlBuilder rather than returning XML. Each failure is
''' logged through glog and NewError.
''' </summary>
Public Class PaymentMethod

    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public IsActive As String
    Public PaymentMethodType As String
    Public UserData As String
    Public Operation As String

    ''' <summary>
    ''' Every field starts as an empty string, because the other methods treat "" as "no value".
    ''' </summary>
    Public Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        IsActive = ""
        PaymentMethodType = ""
        UserData = ""
        Operation = ""
    End Sub
    ''' <summary>
    ''' Each column that is DBNull becomes "". If a column is missing or fails to convert, later
    ''' fields keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try


            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If

            ' This is set right after ListID, so a failure on any later column is logged under
            ' this record's ID.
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

            If IsDBNull(dr("PaymentMethodType")) Then
                PaymentMethodType = ""
            Else
                PaymentMethodType = dr("PaymentMethodType")
            End If

            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else : Operation = LCase(dr("Operation"))
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("PaymentMethod", "SetDataFromDB", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
    ''' <summary>
    ''' Name is the only field checked. An empty result means the record may be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim s As String = ""

            If Name = "" Then s &= "To add a PaymentMethod record, you need to enter a name."

            Return s

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("PaymentMethod", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Only non-empty fields become elements, in the order Name, IsActive, PaymentMethodType.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder

                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If PaymentMethodType <> "" Then .CreateElement("PaymentMethodType", PaymentMethodType)

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. PaymentMethod: " & gIDKEYUpdating, gMyName, False)
            NewError("PaymentMethod", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
