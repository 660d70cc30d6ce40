''' <summary>
''' Plain data holder: every field is a public String defaulting to empty, alongside the constant
''' TableNameDB set to dataextret.
''' </summary>
Public Class DataExtRet
    Public Const TableNameDB As String = "dataextret"

    Public OwnerID As String = ""
    Public DataExtName As String = ""

    Public DataExtType As String = ""

    Public DataExtValue As String = ""

    Public PARENT_IDKEY As String = ""
    Public SeqNum As String = ""

    ' Not in QB
    Public LSData As String = ""

    ' New 20200318
    Public UserData As String = ""
End Class
