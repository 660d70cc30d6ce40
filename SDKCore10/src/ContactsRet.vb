''' <summary>
''' Represents one contact with a list of up to five additional contacts, filled from a database row
''' and written out as XML request fragments. SetDataFromDB copies the scalar columns the same way
''' as the other row classes, mapping DBNull to "" and SeqNum to -1, and does not touch
''' additionalContactList. CheckBeforeSend_ModRq collects messages for missing required fields into
''' a caller-owned string. BuildXml_AddRq and BuildXml_ModRq append a Contacts or ContactsMod
''' aggregate to the shared gXmlBuilder, optionally sorting the children by SeqNum and letting each
''' child write itself. Both builders return silently when required fields are empty, so the check
''' method is the only shown way to learn why nothing was written.
''' </summary>
Public Class ContactsRet
    Public Const TableNameQB As String = "ContactsRet"
    Public Const TableNameDB As String = "contactsret"

    ''' <summary>
    ''' Children are written by both builders. Sorting replaces this list with a new ordered list
    ''' instead of reordering it in place.
    ''' </summary>
    Public additionalContactList As New List(Of AdditionalContact)

    '*****Mandatory*******
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""

    Public Contact As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public JobTitle As String = ""

    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1 'DB Row

    ''' <summary>
    ''' A missing column throws into the outer Catch and skips every later field, as in the other
    ''' row classes.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            'ListID
            If IsDBNull(dr("ListID")) Then
                ListID = ""
            Else
                ListID = dr("ListID")
            End If
            'TimeCreated
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            'TimeModified
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            'EditSequence
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            'Contact
            If IsDBNull(dr("Contact")) Then
                Contact = ""
            Else
                Contact = dr("Contact")
            End If
            'Salutation
            If IsDBNull(dr("Salutation")) Then
                Salutation = ""
            Else
                Salutation = dr("Salutation")
            End If
            'FirstName
            If IsDBNull(dr("FirstName")) Then
                FirstName = ""
            Else
                FirstName = dr("FirstName")
            End If
            'MiddleName
            If IsDBNull(dr("MiddleName")) Then
                MiddleName = ""
            Else
                MiddleName = dr("MiddleName")
            End If
            'LastName
            If IsDBNull(dr("LastName")) Then
                LastName = ""
            Else
                LastName = dr("LastName")
            End If

            'JobTitle
            If IsDBNull(dr("JobTitle")) Then
                JobTitle = ""
            Else
                JobTitle = dr("JobTitle")
            End If

            'PARENT_IDKEY 
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' An unparseable SeqNum is only logged, without NewError, and SeqNum keeps its prior
            ' value.
            Try
                'SeqNum
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ContactsRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Messages are appended with no separator and BeforeSend is never cleared. If ListID and
    ''' FirstName are both empty, two sentences are added back to back, so the caller should pass ""
    ''' and treat a still-empty string as passing.
    ''' </summary>
    Public Sub CheckBeforeSend_ModRq(ByRef BeforeSend As String)
        Try
            If ListID = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the ListID."
            End If

            If EditSequence = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the EditSequence."
            End If

            If FirstName = "" Then
                BeforeSend = BeforeSend & "To update a ContactsRet, you need to enter the FirstName."
            End If


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ContactsRet", gMyName, False)
            ' Appending the exception text keeps BeforeSend non-empty, so a failed check is never
            ' read as success.
            BeforeSend = BeforeSend & ex.Message
            NewError(TableNameQB, "CheckBeforeSend_ModRq", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_AddRq()


        Try
            ' For an add, FirstName is the only required field; without it nothing is written and
            ' no error is raised.
            If FirstName = "" Then Exit Sub

            ' Elements are appended to the shared builder in call order, so the order of these
            ' statements sets the element order inside Contacts.
            With gXmlBuilder

                .OpenAggregateOnly("Contacts", "", "", "")
                If Salutation <> "" Then .CreateElement(("Salutation"), Salutation)
                .CreateElement(("FirstName"), FirstName)
                If MiddleName <> "" Then .CreateElement(("MiddleName"), MiddleName)
                If LastName <> "" Then .CreateElement(("LastName"), LastName)
                If JobTitle <> "" Then .CreateElement(("JobTitle"), JobTitle)

                'child
                If gSortRecordsBySeqNum Then SortAdditionalContactRetBySeqNum()
                ' Zero to five children are written. With six or more, none are written, but
                ' Contacts is still closed below, so the parent is emitted without any children
                ' while the error is recorded.
                If additionalContactList.Count < 6 Then
                    For Each ff As AdditionalContact In additionalContactList
                        ff.BuildXml_AddRq()
                    Next
                Else
                    NewError("BuildXml_ModRq", "BuildXml_ModRq", "ContactsRet only supports 5 AdditionalContact. Youa re linking: " & additionalContactList.Count.ToString, "")
                    glog.LogEntry(gError, "ContactsRet only supports 5 AdditionalContact. Youa re linking: " & additionalContactList.Count.ToString & ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
                End If
                .EndAggregate("Contacts")

            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_AddRq", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_ModRq()


        Try
            ' These are the same three fields that CheckBeforeSend_ModRq reports on, so a failed
            ' check means this method writes nothing.
            If ListID = "" Or
                EditSequence = "" Or
                FirstName = "" Then
                Exit Sub
            End If

            With gXmlBuilder

                .OpenAggregateOnly("ContactsMod", "", "", "")
                ' After the guard above, ListID and EditSequence are never empty, so these two
                ' conditions always pass.
                If ListID <> "" Then .CreateElement(("ListID"), ListID)
                If EditSequence <> "" Then .CreateElement(("EditSequence"), EditSequence)
                If Salutation <> "" Then .CreateElement(("Salutation"), Salutation)
                .CreateElement(("FirstName"), FirstName)
                If MiddleName <> "" Then .CreateElement(("MiddleName"), MiddleName)
                If LastName <> "" Then .CreateElement(("LastName"), LastName)
                If JobTitle <> "" Then .CreateElement(("JobTitle"), JobTitle)

                'child
                If gSortRecordsBySeqNum Then SortAdditionalContactRetBySeqNum()
                If additionalContactList.Count < 6 Then
                    For Each ff As AdditionalContact In additionalContactList
                        ' The Mod request writes its children through their add builders, exactly
                        ' as the add path does.
                        ff.BuildXml_AddRq()
                    Next
                Else
                    NewError("BuildXml_ModRq", "BuildXml_ModRq", "ContactsRet only supports 5 AdditionalContact. Youa re linking: " & additionalContactList.Count.ToString, "")
                    glog.LogEntry(gError, "ContactsRet only supports 5 AdditionalContact. Youa re linking: " & additionalContactList.Count.ToString & ". Method: BuildXml_AddRq. ContactsRet", gMyName, False)
                End If
                .EndAggregate("ContactsMod")

            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ContactsRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

    Private Sub SortAdditionalContactRetBySeqNum()
        Try
            ' OrderBy is a stable sort: children with equal SeqNum keep their list order, and
            ' unset children (-1) come before any numbered ones.
            additionalContactList = additionalContactList.OrderBy(Function(AdditionalContact) AdditionalContact.SeqNum).ToList
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalContactRetBySeqNum. Customer", gMyName, False)
            NewError("Customer", "SortAdditionalContactRetBySeqNum", ex.Message, "")
        End Try
    End Sub
#End Region

End Class
