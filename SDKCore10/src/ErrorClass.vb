''' <summary>
''' Plain string fields describing one error, with error_table named as its database table.
''' </summary>
Public Class ErrorClass
    Public Const TableNameDB As String = "error_table"

    Public TimeCreated As String = ""
    Public IDKEY As String = ""
    Public TableName As String = ""
    Public FunctionFail As String = ""
    Public ErrorMessage As String = ""

End Class
