''' <summary>
''' Two classes hold child records of a parent QuickBooks object, contacts and notes, linked to the
''' parent by PARENT_IDKEY and ordered by SeqNum. SetDataFromDB copies one database row into the
''' public fields, with a null column becoming "" or -1. The BuildXml methods then read those fields
''' and append one aggregate to the shared gXmlBuilder, so they should run after the fields are
''' filled. A failure is logged through glog and reported with NewError rather than thrown, so
''' callers get no exception and must check the error record. Each builder writes nothing when a
''' required field is empty, leaving the surrounding request unchanged.
''' </summary>
Public Class AdditionalContact
    'The info associated with this object 
    'is for DB, QB and Connector purposes

    Public ContactName As String = ""
    Public ContactValue As String = ""
    Public Const TableNameQB As String = "AdditionalContactRef"
    Public Const TableNameDB As String = "additionalcontactret"
    Public PARENT_IDKEY As String = "" 'CompanyRet, CustomerRet
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Columns are read in order. If one is missing or fails to convert, the outer Catch stops the
    ''' load, so fields read earlier hold new values and later ones keep their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        'dr is a DataRow of type sdkdb10.AdditionalContact.vb
        Try
            If IsDBNull(dr("ContactName")) Then
                ContactName = ""
            Else
                ContactName = dr("ContactName")
            End If

            If IsDBNull(dr("ContactValue")) Then
                ContactValue = ""
            Else
                ContactValue = dr("ContactValue")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' SeqNum has its own Try so that a bad sequence value is only logged and does not
            ' reach NewError. SeqNum then keeps its prior value, which is -1 on a new object.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' The row value is parsed as an integer. For example, "3" gives 3, while "3.5"
                    ' or "abc" throws, is logged and leaves SeqNum unchanged.
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_AddRq()
        Try

            ' Both name and value are required. If either is empty, no AdditionalContactRef
            ' element is written at all, not even a partial one.
            If ContactName = "" Or ContactValue = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "")
                .CreateElement("ContactName", ContactName)
                ' Only the add request passes ContactValue through DeleteSpecialCharacters. The
                ' name is written as stored.
                .CreateElement("ContactValue", DeleteSpecialCharacters(ContactValue))
            
                .EndAggregate(TableNameQB)
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_AddRq. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_ModRq()
        Try
            If ContactName = "" Or ContactValue = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "")
                .CreateElement("ContactName", ContactName)
                ' Here ContactValue is written exactly as loaded, without the
                ' DeleteSpecialCharacters step used by the add request.
                .CreateElement("ContactValue", ContactValue)
                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. AdditionalContact", gMyName, False)
            NewError("AdditionalContact", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
Public Class AdditionalNotesRet
    'The info associated with this object 
    'is for DB, QB and Connector purposes

    Public NoteID As String = ""
    Public DateNote As String = ""
    Public Notes As String = ""
    Public PARENT_IDKEY As String = "" 
    Public SeqNum As Integer = -1
    ''' <summary>
    ''' The aggregates below use the element names AdditionalNotes and AdditionalNotesMod. This
    ''' constant only labels errors passed to NewError.
    ''' </summary>
    Public Const TableNameQB As String = "AdditionalNotesRet"
    Public Const TableNameDB As String = "additionalnotesret" 

    Public Sub SetDataFromDB(ByRef dr As Object)
        'dr is a DataRow
        Try
            If IsDBNull(dr("NoteID")) Then
                NoteID = ""
            Else
                NoteID = dr("NoteID")
            End If

            If IsDBNull(dr("DateNote")) Then
                DateNote = ""
            Else
                ' DateNote is kept as the row's value in string form. It is never written by
                ' either builder.
                DateNote = dr("DateNote")
            End If

            If IsDBNull(dr("Notes")) Then
                Notes = ""
            Else
                Notes = dr("Notes")
            End If

            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' This parse works like the one in AdditionalContact. A value that fails to
                    ' parse is logged only, and SeqNum stays at its previous value.
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. AdditionalNotesRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_AddRq()
        Try
            'We barely use this class so don't implement add/mod
            'We Just want to be able to sync from DB => NoteID already exists in QB
            If Notes = "" Then Exit Sub
           
            With gXmlBuilder
                .OpenAggregateOnly("AdditionalNotes", "", "", "")
                .CreateElement("Note", Notes)

                .EndAggregate("AdditionalNotes")
            End With

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_AddRq. AdditionalNotesRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_ModRq()
        Try
            'We barely use this class so don't implement add/mod
            'We Just want to be able to sync from DB => NoteID already exists in QB
            If Notes = "" Or NoteID = "" Then Exit Sub

            With gXmlBuilder
                .OpenAggregateOnly("AdditionalNotesMod", "", "", "")
                .CreateElement("NoteID", NoteID)
                .CreateElement("Note", Notes)
                .EndAggregate("AdditionalNotesMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message + ". Method: BuildXml_ModRq. AdditionalNotesRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
