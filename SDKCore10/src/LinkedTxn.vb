' Holds one linked-transaction record read from a database row, with TableNameQB and TableNameDB
' naming the record on each side. SetDataFromDB copies each column into a text field, storing
' DBNull as "". It parses SeqNum in its own Try, so a bad value there is only logged.
Option Explicit On
Public Class LinkedTxn
    Public Const TableNameQB As String = "LinkedTxn"
    Public Const TableNameDB As String = "linkedtxnret"

#Region "Properties"

    Public TxnID As String = ""
    Public TxnType As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public LinkType As String = ""
    Public Amount As String = ""


    ''' <summary>
    ''' PARENT_IDKEY is copied as read. A SeqNum of -1 means no value, both as the default and when
    ''' the column is DBNull.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1
#End Region

#Region "DB to QB"
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If

            If IsDBNull(dr("TxnType")) = True Then
                TxnType = ""
            Else
                TxnType = dr("TxnType")
            End If
            If IsDBNull(dr("TxnDate")) = True Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("RefNumber")) = True Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("LinkType")) = True Then
                LinkType = ""
            Else
                LinkType = dr("LinkType")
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
            ' The inner Try keeps a SeqNum failure from reaching NewError. The value is parsed as
            ' text, so 3 gives 3, while 3.5 throws, is logged, and leaves SeqNum at its previous
            ' value.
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
            ' This class sets no key, so NewError receives "" in place of an ID.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. LinkedTxn", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

#End Region

End Class
