''' <summary>
''' Holds one deleted list record as five text fields. PrintData joins them into one labelled line,
''' such as "ListDelType: Customer. ListID: L1. ...", with each value copied unchanged.
''' </summary>
Public Class ListDeletedRet
    Public Const TableNameQB As String = "ListDeletedRet"
    Public Const TableNameDB As String = "listdeleted"

#Region "Properties"
    Public ListDelType As String = "", ListID As String = "", TimeCreated As String = "", TimeDeleted As String = "", FullName As String = ""
#End Region

#Region "Functions"

    Public Function PrintData()
        Return "ListDelType: " & ListDelType & ". ListID: " & ListID & ". TimeCreated: " & TimeCreated & ". TimeDeleted: " & TimeDeleted & ". FullName: " & FullName
    End Function
#End Region
End Class
