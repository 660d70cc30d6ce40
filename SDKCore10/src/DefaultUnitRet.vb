''' <summary>
''' Holds a default unit child record that is linked to its parent by PARENT_IDKEY and ordered by
''' SeqNum. It loads from a database row, adds its validation messages to the parent's message
''' string, and writes its own DefaultUnit aggregate into the shared builder. These methods are
''' Subs: a failed check shows up only in the caller's string, and a build failure is reported only
''' through the log and NewError.
''' </summary>
Public Class DefaultUnitRet
    Public Const TableNameQB As String = "DefaultUnit"
    Public Const TableNameDB As String = "defaultunitret"
    'Fields
    Public UnitUsedFor As String = ""
    Public Unit As String = ""

    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number, and it is also what a null SeqNum column gives.
    ''' </summary>
    Public SeqNum As Integer = -1

    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("UnitUsedFor")) Then UnitUsedFor = "" Else UnitUsedFor = dr("UnitUsedFor")
            If IsDBNull(dr("Unit")) Then Unit = "" Else Unit = dr("Unit")

            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' The inner Try logs a bad SeqNum without losing the fields already read, and SeqNum
            ' then keeps its previous value. For example "3" parses to 3, while "3.5" throws.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DefaultUnitRet", gMyName, False)
            NewError("DefaultUnitRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' ByRef lets each child record append its messages to one string owned by the parent check.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
            If UnitUsedFor = "" Then
                BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an UnitUsedFor."
            End If
            If Unit = "" Then
                BeforeSend &= "To add an UnitOfMeasureSet record, you need to enter an Unit."
            End If

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. DefaultUnitRet", gMyName, False)
            ' The exception text is appended so the caller's string becomes non-empty and the
            ' record fails the check.
            BeforeSend &= ex.Message
            NewError("DefaultUnitRet", "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    Public Sub BuildXml_AddRq()
        Try
            Dim gb As XMLBLDR = gXmlBuilder
            ' Open and close the agregate here, because we only have one agregate from the aggregate hierarchy available, and it is the same as a root agregate, it can figure out the END of that agregate
            gb.OpenAggregateOnly(TableNameQB, "", "", "")

            If UnitUsedFor <> "" Then gb.CreateElement("UnitUsedFor", UnitUsedFor)
            If Unit <> "" Then gb.CreateElement("Unit", Unit)
            ' The aggregate is closed even when both fields are empty, which yields an empty
            ' DefaultUnit aggregate.
            gb.EndAggregate(TableNameQB)
            gb = Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. DefaultUnitRet", gMyName, False)
            NewError("DefaultUnitRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
End Class
