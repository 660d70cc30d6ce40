Imports Enumerations

''' <summary>
''' One table of the catalogue. TableNameDB and the fields come from CreateTableStatements; the
''' other values are set by QBTables.SetTableValues. The counts are kept by SDKCore10 during a run.
''' </summary>
Public Class QBTable
    Public TableNameDB As String = ""
    Public Name As String = ""
    Public TableNameQB As String = ""
    Public TableNameEnumValue As qbTableName
    Public SelectableVersion As Integer
    Public QBOEVersion As Integer
    Public IsAggregate As Boolean
    Public IsTxn As Boolean
    Public HasLineItems As Boolean
    Public HasLinkedTxns As Boolean
    Public HasDataExts As Boolean
    Public CanSelectChildren As Boolean
    Public IsShared As Boolean
    Public ParentName As String = ""
    Public ChildTables As New List(Of QBTable)
    Public InsertAllows As Boolean
    Public UpdateAllows As Boolean
    Public DeleteAllows As Boolean
    Public RefreshAllows As Boolean
    Public InsertCount As Integer
    Public UpdateCount As Integer
    Public DeleteCount As Integer
    Public RefreshCount As Integer
    Public InternationalSupport As qbEnumInternationalSupport
    Public ProductRequired As qbProductType

    Private fieldList As New List(Of QBField)

    ''' <summary>
    ''' The list itself, not a copy: LoadQBTables adds the fields through it.
    ''' </summary>
    Public Function GetFieldList() As List(Of QBField)
        Return fieldList
    End Function
End Class
