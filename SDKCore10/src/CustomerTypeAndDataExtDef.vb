' Two record classes, CustomerType and DataExtDef, hold string fields read from a database row and
' write them as request elements through the shared gXmlBuilder. The expected sequence is:
' construct, call SetDataFromDB with a row, call a CheckBeforeSend method (an empty result means
' the record may be sent), then call the matching BuildXml method. The BuildXml methods write
' child elements straight into gXmlBuilder without an enclosing aggregate of their own. Each
' method other than the constructors catches its own exceptions and logs them through glog and
' NewError, and the functions return the exception message in place of their result.
Option Explicit On
Imports System
Imports DBController10
Imports IxlaTra

''' <summary>
''' Every field is a string, and an empty string means "not set": the check and build methods test
''' for "" rather than for Nothing.
''' </summary>
Public Class CustomerType
    Public ListID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public Name As String
    Public FullName As String
    ''' <summary>
    ''' Kept as raw text and passed through QBFormatBoolean only when the request is built.
    ''' </summary>
    Public IsActive As String
    Public ParentRef_ListID As String
    Public ParentRef_FullName As String
    Public Sublevel As String
    Public UserData As String
    Public Operation As String


    ''' <summary>
    ''' Starting every field at "" keeps the &lt;&gt; "" tests in BuildXml_AddRq from treating a
    ''' never-loaded field as data.
    ''' </summary>
    Public Sub New()
        ListID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        Name = ""
        FullName = ""
        IsActive = ""
        ParentRef_ListID = ""
        ParentRef_FullName = ""
        Sublevel = ""
        UserData = ""
        Operation = ""

    End Sub
    ''' <summary>
    ''' The parameter is late-bound, so any object whose Item lookup takes a column name will do. A
    ''' failing lookup jumps to the Catch block, which leaves that field and every later one at its
    ''' previous value.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("ListID")) Then
                ListID = ""
            Else
                ListID = dr.Item("ListID")
            End If

            ' Set as soon as ListID is known, so log entries raised later in this or other
            ' CustomerType methods carry this record's ListID. If reading ListID itself throws,
            ' the global keeps whatever earlier record set it.
            gIDKEYUpdating = ListID

            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr.Item("TimeCreated")
            End If
            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If
            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If
            If IsDBNull(dr.Item("Name")) Then
                Name = ""
            Else
                Name = dr.Item("Name")
            End If
            If IsDBNull(dr.Item("FullName")) Then
                FullName = ""
            Else
                FullName = dr.Item("FullName")
            End If
            If IsDBNull(dr.Item("IsActive")) Then
                IsActive = ""
            Else
                IsActive = dr.Item("IsActive")
            End If
            If IsDBNull(dr.Item("ParentRef_ListID")) Then
                ParentRef_ListID = ""
            Else
                ParentRef_ListID = dr.Item("ParentRef_ListID")
            End If
            If IsDBNull(dr.Item("ParentRef_FullName")) Then
                ParentRef_FullName = ""
            Else
                ParentRef_FullName = dr.Item("ParentRef_FullName")
            End If
            If IsDBNull(dr.Item("Sublevel")) Then
                Sublevel = ""
            Else
                Sublevel = dr.Item("Sublevel")
            End If
            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If
            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                ' Stored in lowercase, so a column value of "ADD" is held as "add".
                Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            ' Errors are only logged here; nothing is returned, so a caller cannot tell a partial
            ' load from a complete one.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CustomerType: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerType", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the concatenated problem messages; an empty string means the record passed. Only
    ''' Name is required, so a record with Name "Retail" returns "".
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim objResult As String
            objResult = ""
            If Name = "" Then objResult = objResult & "To add a CustomerType record, you need to enter a name."

            CheckBeforeSend_AddRq = objResult
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CustomerType: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerType", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Each element is written only when its field is non-empty, in the fixed order Name, IsActive,
    ''' ParentRef; changing the order changes the generated XML.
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
                ' The ParentRef aggregate is opened only when at least one parent field is set, so
                ' an empty ParentRef is never written.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then
                        .CreateElement("ListID", ParentRef_ListID)
                    End If
                    ' ListID wins over FullName. With both set, only ListID is written; with only
                    ' ParentRef_FullName = "Wholesale", FullName is written.
                    If ParentRef_FullName <> "" And ParentRef_ListID = "" Then
                        .CreateElement("FullName", ParentRef_FullName)
                    End If

                    .EndAggregate("ParentRef")
                End If
            End With
            ' An empty return signals success; the XML itself goes into gXmlBuilder, not into this
            ' string.
            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CustomerType: " & gIDKEYUpdating, gMyName, False)
            NewError("CustomerType", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            BuildXml_AddRq = ex.Message
        End Try
    End Function

End Class

''' <summary>
''' Like CustomerType, this class treats "" as unset, but OwnerID and DataExtType start with
''' non-empty defaults that the add-request builder relies on.
''' </summary>
Public Class DataExtDef
    Public DataExtID As String
    Public OwnerID As String
    Public DataExtName As String
    Public DataExtNewName As String
    Public DataExtType As String
    Public AssignToObject As String
    Public RemoveFromObject As String
    Public DataExtListRequire As String
    Public DataExtTxnRequire As String
    Public DataExtFormatString As String
    Public UserData As String
    Public Operation As String


    Public Sub New()
        DataExtID = ""
        ' SetDataFromDB never reads OwnerID or DataExtType, so after a load these keep their
        ' constructor values unless a caller assigns them directly.
        OwnerID = "0"
        DataExtName = ""
        DataExtNewName = ""
        DataExtType = "STR255TYPE"
        AssignToObject = ""
        RemoveFromObject = ""
        DataExtListRequire = ""
        DataExtTxnRequire = ""
        DataExtFormatString = ""
        UserData = ""
        Operation = ""

    End Sub
    ''' <summary>
    ''' Reads the same column set as the fields except OwnerID and DataExtType. A failing column
    ''' leaves it and all later fields at their prior values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr.Item("DataExtID")) Then
                DataExtID = ""
            Else
                DataExtID = dr.Item("DataExtID")
            End If

            If IsDBNull(dr.Item("DataExtName")) Then
                DataExtName = ""
            Else
                DataExtName = dr.Item("DataExtName")
            End If
            If IsDBNull(dr.Item("DataExtNewName")) Then
                DataExtNewName = ""
            Else
                DataExtNewName = dr.Item("DataExtNewName")
            End If
            If IsDBNull(dr.Item("AssignToObject")) Then
                AssignToObject = ""
            Else
                AssignToObject = dr.Item("AssignToObject")
            End If
            If IsDBNull(dr.Item("RemoveFromObject")) Then
                RemoveFromObject = ""
            Else
                RemoveFromObject = dr.Item("RemoveFromObject")
            End If
            If IsDBNull(dr.Item("DataExtListRequire")) Then
                DataExtListRequire = ""
            Else
                DataExtListRequire = dr.Item("DataExtListRequire")
            End If
            If IsDBNull(dr.Item("DataExtTxnRequire")) Then
                DataExtTxnRequire = ""
            Else
                DataExtTxnRequire = dr.Item("DataExtTxnRequire")
            End If
            If IsDBNull(dr.Item("DataExtFormatString")) Then
                DataExtFormatString = ""
            Else
                DataExtFormatString = dr.Item("DataExtFormatString")
            End If
            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If
            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                Operation = LCase(dr.Item("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DataExtDef", gMyName, False)
            ' An empty key is passed because this class has no identifier global like
            ' gIDKEYUpdating.
            NewError("DataExtDef", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' The messages are joined without separators. With the constructor defaults in place, only the
    ''' DataExtName test can fail unless a caller blanks OwnerID or DataExtType.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim objResult As String
            objResult = ""
            If DataExtName = "" Then objResult = objResult & "To add a DataExtDef record, you need to enter a DataExtName."
            If OwnerID = "" Then objResult = objResult & "To add a DataExtDef record, you need to enter an OwnerID."
            If DataExtType = "" Then objResult = objResult & "To add a DataExtDef record, you need to enter a DataExtType."

            CheckBeforeSend_AddRq = objResult
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DataExtDef", gMyName, False)
            NewError("DataExtDef", "CheckBeforeSend_AddRq", ex.Message, "")
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Only DataExtName is checked, because the modify request identifies the definition by that
    ''' name.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim objResult As String
            objResult = ""
            If DataExtName = "" Then objResult = objResult & "To update a DataExtDef record, you have to provide a valid DataExtName."

            CheckBeforeSend_ModRq = objResult
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. DataExtDef", gMyName, False)
            NewError("DataExtDef", "CheckBeforeSend_ModRq", ex.Message, "")
            CheckBeforeSend_ModRq = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Unlike BuildXml_ModRq, this writes the literal "0" for OwnerID and "STR255TYPE" for
    ''' DataExtType whenever those fields are non-empty, so their actual contents do not reach the
    ''' XML. Being a Sub, it reports failure only through the logs.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                If OwnerID <> "" Then
                    .CreateElement("OwnerID", "0")
                End If
                If DataExtName <> "" Then
                    .CreateElement("DataExtName", DataExtName)
                End If
                If DataExtType <> "" Then
                    .CreateElement("DataExtType", "STR255TYPE")
                End If
                ' AssignToObject holds several targets joined by ":". For "Customer:Vendor", two
                ' AssignToObject elements are written; for "A::B", the empty middle piece is
                ' skipped and two are written; for "", Split yields one empty piece and nothing is
                ' written.
                Dim arAssignToObject() As String = Split(AssignToObject, ":")
                Dim arAssignToObjectx As String
                For Each arAssignToObjectx In arAssignToObject
                    If arAssignToObjectx <> "" And arAssignToObjectx <> ":" Then .CreateElement("AssignToObject", arAssignToObjectx)
                Next

                ' The two boolean flags go through QBFormatBoolean, while the format string is
                ' passed as is.
                If DataExtListRequire <> "" Then .CreateElement("DataExtListRequire", .QBFormatBoolean(DataExtListRequire))
                If DataExtTxnRequire <> "" Then .CreateElement("DataExtTxnRequire", .QBFormatBoolean(DataExtTxnRequire))
                If DataExtFormatString <> "" Then .CreateElement("DataExtFormatString", DataExtFormatString)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DataExtDef", gMyName, False)
            NewError("DataExtDef", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' This builds the modify request. OwnerID is written with its real value here, and
    ''' DataExtNewName and RemoveFromObject appear only in this request; DataExtType is never
    ''' written.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                If OwnerID <> "" Then
                    .CreateElement("OwnerID", OwnerID)
                End If
                If DataExtName <> "" Then
                    .CreateElement("DataExtName", DataExtName)
                End If
                If DataExtNewName <> "" Then
                    .CreateElement("DataExtNewName", DataExtNewName)
                End If


                Dim arAssignToObject() As String = Split(AssignToObject, ":")
                Dim arAssignToObjectx As String
                For Each arAssignToObjectx In arAssignToObject
                    If arAssignToObjectx <> "" And arAssignToObjectx <> ":" Then .CreateElement("AssignToObject", arAssignToObjectx)
                Next

                ' Uses the same ":"-separated convention and empty-piece skipping as
                ' AssignToObject, so "Customer:Vendor" writes two RemoveFromObject elements after
                ' all AssignToObject elements.
                Dim arRemoveFromObject() As String = Split(RemoveFromObject, ":")
                Dim arRemoveFromObjectx As String
                For Each arRemoveFromObjectx In arRemoveFromObject
                    If arRemoveFromObjectx <> "" And arRemoveFromObjectx <> ":" Then .CreateElement("RemoveFromObject", arRemoveFromObjectx)
                Next

                ' The flags and format string follow the assignment lists, matching their position
                ' in the add request.
                If DataExtListRequire <> "" Then .CreateElement("DataExtListRequire", .QBFormatBoolean(DataExtListRequire))
                If DataExtTxnRequire <> "" Then .CreateElement("DataExtTxnRequire", .QBFormatBoolean(DataExtTxnRequire))
                If DataExtFormatString <> "" Then .CreateElement("DataExtFormatString", DataExtFormatString)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. DataExtDef", gMyName, False)
            NewError("DataExtDef", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
