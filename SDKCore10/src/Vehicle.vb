Imports Enumerations

'#################################################################################################################
'Vehicle Class: Vehicle list element
'->The Vehicle element is an out of the box list in QB,
'so it can not be customized. It represents a vehicle used in business
'#################################################################################################################
''' <summary>
''' Moves one vehicle between a database row and add or modify requests. Every field is a string,
''' and an empty string means no value.
''' </summary>
Public Class Vehicle


    '#################################################################################################################
    'Data variables
    '#################################################################################################################
    Public ListID As String = ""              'IDKEY field
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public Desc As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    '#################################################################################################################
    'Name: SetDataFromDB
    'Parameters:
    'IN:    dr -> database record containing the data
    'Description: Load the structure with data from the database record
    '#################################################################################################################
    Public Sub SetDataFromDB(ByRef dr As Object)

        'Load data into environment variables
        Try
            'Generic QB list fields
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after ListID, so an error on any later column is logged against this
            ' vehicle. If reading ListID itself fails, the previous record's key is reported
            ' instead.
            gIDKEYUpdating = Me.ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")

            'Specific QB list fields
            Select Case gDatabaseSchema.DbType
                ' The description column is Desc for SQLServer and Azure but Description for
                ' MySQL, Oracle and Xml. A database kind not listed here leaves Desc unchanged.
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case DatabaseType.Xml
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select

            If IsDBNull(dr("UserData"))     Then UserData = ""     Else UserData = dr("UserData")
            ' Operation is kept in lower case, whatever case the row holds.
            If IsDBNull(dr("Operation"))    Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' The error is logged and recorded but not rethrown. Fields read before the failure
            ' keep their new values, the rest keep their old ones, and the caller gets no return
            ' value to tell.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    '#########################################################################################################################
    'Name: CheckBeforeSend_AddRq
    'Parameters:
    'Out: "" if the content is OK, the validation or error message otherwise
    'Description: Validates AddRq message content
    '#########################################################################################################################
    Public Function CheckBeforeSend_AddRq() As String
        Dim sMSG As String
        Try
            sMSG = ""


            'validate REQUIRED fields      

            'Name can not be empty
            If Me.Name = "" Then sMSG = sMSG + "To add a Vehicle record, you need to enter a name."

            Return sMSG

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text keeps the rule that any non-empty result means the
            ' record is not ready to send.
            Return ex.Message
        End Try

    End Function

    '#########################################################################################################################
    'Name: CheckBeforeSend_ModRq
    'Parameters:
    'Out: "" if the content is OK, the validation or error message otherwise
    'Description: Validates ModRq message content
    '#########################################################################################################################
    Public Function CheckBeforeSend_ModRq() As String
        Dim sMSG As String
        Try
            sMSG = ""


            'validate REQUIRED fields      
            If Me.ListID = "" Then sMSG = sMSG + "To update a Vehicle record, you have to provide a valid ListID."
            ' If both ListID and EditSequence are empty, the two messages are joined with no space
            ' between them.
            If Me.EditSequence = "" Then sMSG = sMSG + "To update a Vehicle record, you have to provide a valid EditSequence."

            Return sMSG

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    '#################################################################################################################
    'Name: BuildXml_AddRq
    'Parameters:
    'OUT: "" if the xml was built correctly, the error message otherwise
    'Description: Build Add Request XML
    '#################################################################################################################
    Public Function BuildXml_AddRq() As String

        Try
            ' Only child elements are added to the shared gXmlBuilder; the enclosing request
            ' element is left to the caller.
            With gXmlBuilder           'Shortcut to avoid writing this everywhere.
                'The following fields are required.
                If Not Me.Name = "" Then .CreateElement("Name", Me.Name)

                If Not Me.IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                If Not Me.Desc = "" Then .CreateElement("Desc", Me.Desc)

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function            'BuildXmlAddRq


    '#################################################################################################################
    'Name: BuildXml_ModRq
    'Parameters:
    'OUT: "" if the xml was built correctly, the error message otherwise
    'Description: Build Modify Request XML
    '#################################################################################################################
    Public Function BuildXml_ModRq() As String

        Try
            With gXmlBuilder           'Shortcut to avoid writing this everywhere.
                'The following fields are required.
                If Not Me.ListID = "" Then .CreateElement("ListID", Me.ListID)
                ' ListID and EditSequence are written ahead of the other fields; keep them first
                ' when adding elements.
                If Not Me.EditSequence = "" Then .CreateElement("EditSequence", Me.EditSequence)
                If Not Me.Name = "" Then .CreateElement("Name", Me.Name)

                If Not Me.IsActive = "" Then .CreateElement("IsActive", .QBFormatBoolean(Me.IsActive))
                ' Empty fields are skipped rather than sent empty, so a modify request cannot set
                ' Desc or IsActive to an empty value.
                If Not Me.Desc = "" Then .CreateElement("Desc", Me.Desc)

            End With

            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Vehicle: " & gIDKEYUpdating, gMyName, False)
            NewError("Vehicle", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

End Class
