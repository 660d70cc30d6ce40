''' <summary>
''' Holds one FIFO consumed line and loads it from a database row; the line ties a transaction and
''' an item to a quantity, cost and amount. SetDataFromDB replaces null columns with empty strings,
''' parses SeqNum as an integer, and logs and reports failures under TableNameQB.
''' </summary>
Public Class FifoConsumedLineRet
    ''' <summary>
    ''' Spelled with upper-case FIFO, unlike the class; it is Nothing until a caller assigns a list.
    ''' </summary>
    Public FIFOConsumedLineRetList As List(Of FifoConsumedLineRet)
    ''' <summary>
    ''' Differs in case from the class name; this string, not the class name, identifies the table
    ''' in NewError reports.
    ''' </summary>
    Public Const TableNameQB As String = "FIFOConsumedLineRet"
    Public Const TableNameDB As String = "fifoconsumedlineret"
    Public TxnLineID As String
    Public TxnID As String
    Public ItemRef_ListID As String
    Public ItemRef_FullName As String
    Public Quantity As String
    Public Cost As String
    Public Amount As String
    Public PARENT_IDKEY As String
    Public SeqNum As Integer
    Sub New()
        TxnLineID = ""
        TxnID = ""
        ItemRef_ListID = ""
        ItemRef_FullName = ""
        Quantity = ""
        Cost = ""
        Amount = ""
        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Columns are read in declaration order. If one throws, the rest keep their previous values
    ''' and the error goes to glog and NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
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
            If IsDBNull(dr("Quantity")) = True Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("Cost")) = True Then
                Cost = ""
            Else
                Cost = dr("Cost")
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
            ' SeqNum stays -1 when the column is null; a value that Integer.Parse rejects is only
            ' logged and leaves SeqNum as it was.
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. FIFOConsumedLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
