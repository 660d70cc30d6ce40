' Delegate signatures for progress events: status text, sent-out-of-total counts for records and
' for child records, a cancel signal, and a child table name.
Imports SDKDB10.MainDB

Partial Public Class PurchaseOrders

    Public Delegate Sub StatusEventEventHandler(_Status As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
End Class
