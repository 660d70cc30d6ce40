' Holds one sales cost line as strings plus a sequence number, and loads it from a database row;
' the line has an item reference, description, quantity and amount. SetDataFromDB maps null
' columns to empty strings and chooses how to read Description by the global
' gDatabaseSchema.DbType. Failures are logged through glog and reported through NewError under
' TableNameQB.
Imports Enumerations

Public Class SalesCostLineRet
    ''' <summary>
    ''' Nothing after construction until a caller assigns a list.
    ''' </summary>
    Public SalesCostLineRetList As List(Of SalesCostLineRet)
    Public Const TableNameQB As String = "SalesCostLineRet"
    Public Const TableNameDB As String = "salescostlineret"
    Public TxnLineID As String
    Public ItemRef_ListID As String
    Public ItemRef_FullName As String
    Public Description As String
    Public Quantity As String
    Public Amount As String
    Public PARENT_IDKEY As String
    Public SeqNum As Integer
    Sub New()
        TxnLineID = ""
        ItemRef_ListID = ""
        ItemRef_FullName = ""
        Description = ""
        Quantity = ""
        Amount = ""
        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Fields are filled in a fixed order, and an exception stops the sequence. Fields before the
    ''' failure hold new values and those after it keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("ItemRef_ListID")) = True Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            If IsDBNull(dr("ItemRef_FullName")) = True Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            ' All five listed databases read the same Description column in the same way. Only a
            ' DbType outside these five skips the block and leaves Description unchanged, for
            ' example still empty on a fresh object.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) = True Then
                        Description = ""
                    Else
                        Description = dr("Description")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Description")) = True Then
                        Description = ""
                    Else
                        Description = dr("Description")
                    End If
                Case DatabaseType.PervasiveSQL
                    If IsDBNull(dr("Description")) = True Then
                        Description = ""
                    Else
                        Description = dr("Description")
                    End If
                Case DatabaseType.SQLBase
                    If IsDBNull(dr("Description")) = True Then
                        Description = ""
                    Else
                        Description = dr("Description")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) = True Then
                        Description = ""
                    Else
                        Description = dr("Description")
                    End If
            End Select
            ' Quantity and Amount are stored as the row's values converted to text, with no
            ' numeric checks.
            If IsDBNull(dr("Quantity")) = True Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            ' The inner Try keeps a SeqNum parse failure out of NewError: the failure is only
            ' logged, and SeqNum keeps its prior value, which is -1 if nothing was loaded before.
            Try
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesCostLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
