''' <summary>
''' Holds one account reference loaded from a database row and writes it out as a PrefillAccountRef
''' XML aggregate. SetDataFromDB fills the fields first, and BuildXml_AddRq then reads them and
''' appends to the shared gXmlBuilder.
''' </summary>
Public Class PrefillAccountRet

#Region "CUSTOM CODE"

#End Region

    ''' <summary>
    ''' Used as both the opening and the closing element name in BuildXml_AddRq.
    ''' </summary>
    Public Const TableNameQB As String = "PrefillAccountRef"
    Public Const TableNameDB As String = "prefillaccountret"

    Public ListID As String = "" 'IDTYPE
    Public FullName As String = "" 'STRTYPE
    ''' <summary>
    ''' Read from the row but never written into the XML.
    ''' </summary>
    Public PARENT_IDKEY As String = "" 'STRTYPE
    Public SeqNum As Integer = -1 'INTTYPE


    Public Sub SetDataFromDB(ByRef dr) 'TABLE QB: PrefillAccountRef
        Try
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            Try
                ' Has its own Try, so a bad SeqNum loses only that value. The text fields set
                ' above keep their values, and SeqNum keeps what it held before, which is -1 on a
                ' fresh object.
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try 'try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PrefillAccountRet", gMyName, False)
        End Try 'try
    End Sub 'SetDataFromDB


    Public Sub BuildXml_AddRq()
        Try
            ' Nothing is written when both values are empty. When both are set, both elements are
            ' written.
            If ListID <> "" Or FullName <> "" Then
                With gXmlBuilder
                    .OpenAggregateOnly(TableNameQB, "", "", "")
                    If ListID <> "" Then .CreateElement("ListID", ListID)
                    If FullName <> "" Then .CreateElement("FullName", FullName)
                    .EndAggregate(TableNameQB)
                End With 'gXmlBuilder
            End If 'ListID && FullName
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. PrefillAccountRet", gMyName, False) : NewError("PrefillAccountRet", "BuildXmlAddRq", ex.Message, "")
        End Try 'try
    End Sub 'BuildXml_AddRq

End Class 'PrefillAccountRet
