''' <summary>
''' One column of a table, as read from a line of CreateTableStatements. DataType holds the type
''' name in the resource's words (varchar, decimal, datetime, bit, int, text) and DataTypeLenght
''' the text after it up to "-", e.g. "50" or "15,5", or "" for a type without a length.
''' </summary>
Public Class QBField
    Public FieldName As String
    Public DataType As String
    Public DataTypeLenght As String
End Class
