''' <summary>
''' Holds one rate-history child row: rate, effective date, parent key and sequence number. It is
''' loaded from a database row, where nulls become empty strings and a null SeqNum becomes -1.
''' </summary>
Public Class RateHistory
    Public Const TableNameQB As String = "RateHistory"
    Public Const TableNameDB As String = "ratehistory"
    Public Rate As String
    Public EffectiveDate As String
    Public PARENT_IDKEY As String
    Public SeqNum As Integer

    Public Sub New()
        Rate = ""
        EffectiveDate = ""
        PARENT_IDKEY = ""
        ' -1 means "no sequence number", the same value a null SeqNum column loads as.
        SeqNum = -1
    End Sub

    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("EffectiveDate")) Then EffectiveDate = "" Else EffectiveDate = dr("EffectiveDate")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            ' A SeqNum that fails to parse is only logged. Loading still counts as done, SeqNum
            ' keeps its prior value, and NewError is not called for it.
            Try
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. RateHistory", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try

    End Sub
End Class
