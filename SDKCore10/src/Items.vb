''' <summary>
''' Holds one item record as seven public string fields, plus two fixed table names; the constructor
''' starts every field as an empty string, never Nothing.
''' </summary>
Public Class Items

#Region "Constants"
    Public Const TableNameQB As String = "Item"
    Public Const TableNameDB As String = "items"

#End Region

#Region "Public Properties"
    Public ListID, FullName, TableName, BarCodeValue, ExternalGUID, UserData, Operation As String
#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
        ListID = ""
        FullName = ""
        ' TableName starts empty and does not take the value of either constant.
        TableName = ""
        BarCodeValue = ""
        ExternalGUID = ""
        UserData = ""
        Operation = ""
    End Sub

#End Region

End Class
