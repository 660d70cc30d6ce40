' Holds one class-list record as strings, fills it from a database row, checks it, and writes its
' add or modify request fields into the shared gXmlBuilder. SetDataFromDB turns database nulls
' into empty strings, and the check and build methods then treat an empty string as "not
' supplied". The CheckBeforeSend and BuildXml methods return an empty string on success and a
' message otherwise. Every method catches its own exception, logs it through glog and NewError
' tagged with gIDKEYUpdating, and does not rethrow.
Imports System.Xml
Imports SDKDB10.MainDB

Public Class QBClass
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

    'Used to set variables from DB
    Public Sub SetDataFromDB(ByRef dr As Object)
        'Loads a data record into the class
        Try
            'load the class variables
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set as soon as ListID is read, so any error logged later, here or in the check and
            ' build methods, carries this record's ListID. If reading ListID itself fails, the
            ' previous record's key is still in place.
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
            ' Only Operation is lower-cased, so "Add" and "ADD" both load as "add".
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' An exception stops loading at the failing column, so every field after it keeps the
            ' value it held before this call.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the record can be added; Name is the only field this check
    ''' requires.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errortext As String = ""
            If Name = "" Then
                errortext &= "To add a Class record, you need to enter a name."
            End If
            Return errortext
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errortext As String = ""
            If ListID = "" Then
                ' Messages are appended with no separator, so with both ListID and EditSequence
                ' empty the result is the two sentences run together.
                errortext &= "To update a Class record, you have to provide a valid ListID."
            End If
            If EditSequence = "" Then
                errortext &= "To update a Class record, you have to provide a valid EditSequence."
            End If
            Return errortext
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Public Function BuildXml_AddRq() As String
        'Returns the Xml in the xml builder
        Try
            ' Appends to whatever element gXmlBuilder currently has open, in the fixed order Name,
            ' IsActive, ParentRef. Empty fields are skipped rather than written as empty elements.
            With gXmlBuilder
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    ' ListID wins over FullName. With ListID "A" and FullName "B", ParentRef holds
                    ' only <ListID>A</ListID>; FullName is written only when no parent ListID is
                    ' set.
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
            End With
            ' An empty return means success; the built XML stays in gXmlBuilder.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    Public Function BuildXml_ModRq() As String
        '     <Name >string[31]</Name> [OPTIONAL]
        '     <IsActive >boolean</IsActive > [OPTIONAL]
        '     <ParentRef >  [OPTIONAL]
        '          <ListID >IDTYPE</ListID >  [OPTIONAL]
        '          <FullName >string[999]</FullName >  [OPTIONAL]
        '     </ParentRef >  [OPTIONAL]
        'Returns the Xml in the xml builder
        Try
            With gXmlBuilder
                ' The identifiers come first, ahead of the same fields BuildXml_AddRq writes.
                ' Empty identifiers are silently skipped here, so only CheckBeforeSend_ModRq
                ' rejects a record that lacks them.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. QBClass: " & gIDKEYUpdating, gMyName, False)
            NewError("QBClass", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
End Class
