' Defines the delegate signatures for Invoices: one takes no parameters, two take sent and total
' integer counts, and two take one string.
Partial Public Class Invoices
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

End Class
