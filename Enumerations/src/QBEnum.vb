''' <summary>
''' One coded option list: entries of code, label and internal name (the tag QuickBooks uses).
''' Entries are kept as given; codes need not be contiguous or in order, and text matches exactly.
''' </summary>
Public Class QBEnum

    Public enumType As EnumType

    Private ReadOnly mCodes As New List(Of Integer)
    Private ReadOnly mDescriptions As New List(Of String)
    Private ReadOnly mXmlTags As New List(Of String)

    Public Sub SetEnumValue(code As Integer, description As String, xmlTag As String)
        mCodes.Add(code)
        mDescriptions.Add(description)
        mXmlTags.Add(xmlTag)
    End Sub

    ''' <summary>
    ''' The label of the entry with this code, or "" when the list has no such code.
    ''' </summary>
    Public Function GetEnumDescriptionByCode(code As Integer) As String
        Dim i As Integer = mCodes.IndexOf(code)
        If i < 0 Then Return ""
        Return mDescriptions(i)
    End Function

    ''' <summary>
    ''' The internal name of the entry with this code, or "" when the list has no such code.
    ''' </summary>
    Public Function GetEnumXMLtagByCode(code As Integer) As String
        Dim i As Integer = mCodes.IndexOf(code)
        If i < 0 Then Return ""
        Return mXmlTags(i)
    End Function

    ''' <summary>
    ''' The code of the entry with this internal name. Throws ArgumentException when no entry has it.
    ''' </summary>
    Public Function GetEnumCodeByXmlTag(xmlTag As String) As Integer
        Dim i As Integer = mXmlTags.IndexOf(xmlTag)
        If i < 0 OrElse xmlTag = "" Then
            Throw New ArgumentException("No entry of list " & enumType.ToString() & " has the internal name '" & xmlTag & "'.")
        End If
        Return mCodes(i)
    End Function
End Class
