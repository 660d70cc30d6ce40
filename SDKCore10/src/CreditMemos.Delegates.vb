' Declares the delegate signatures CreditMemos uses for cancellation, sent-versus-total progress
' counts for records and child records, child table names and status text.
Partial Public Class CreditMemos

 Public Delegate Sub CancelEventEventHandler()
 Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
 Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
 Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
 Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

End Class
