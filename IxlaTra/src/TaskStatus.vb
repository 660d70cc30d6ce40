''' <summary>
''' Holds one task's run record, including the tables still not run; SetTablesNotRun keeps the
''' caller's list reference, not a copy.
''' </summary>
Public Class TaskStatus
    Public TaskName As String
    Public LastRun As String = ""
    Public LastRunStatus As String = "it has't run yet"
    Public NextRun As String = ""
    Public RunCompleted As Boolean = False
    Public TablesNotRun As New List(Of String)

    Public Sub SetTablesNotRun(ByVal _tables As List(Of String))
        TablesNotRun = _tables
    End Sub
End Class
