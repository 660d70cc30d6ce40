Public Class VacationHours

    ''' <summary>
    ''' TableNameQB is the name on the QB side and TableNameDB the database table; don't swap them.
    ''' </summary>
    Public Const TableNameQB As String = "VacationHours"
    Public Const TableNameDB As String = "vacationhoursret"

    '=================================================
    ' Fields going into the database, and their types,
    ' are specified in DBEntities_10.xml
    ' ( using new datatype "PARENT_IDKEY" for it )
    '=================================================
    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1

End Class
