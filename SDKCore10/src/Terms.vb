Public Class Terms
    ''' <summary>
    ''' String fields start empty, not Nothing.
    ''' </summary>
    Public ListID As String = ""
    Public Name As String = ""
    Public TableName As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Both term lists start empty and separate for each instance, so Add needs no null check.
    ''' </summary>
    Public dateDrivenTermsList As List(Of DateDrivenTerms) = new List(Of DateDrivenTerms)()
    Public standardTermsList As List(Of StandardTerms) = new List(Of StandardTerms)()
End Class
