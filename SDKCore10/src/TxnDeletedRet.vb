''' <summary>
''' Holds one deleted-transaction record as five string fields, which SetDataFromDB fills from a
''' database row and PrintData renders as a single line of text. Every field starts as an empty
''' string, so a record that was never loaded prints with blank values.
''' </summary>
Public Class TxnDeletedRet
#Region "Constructor"
    Public Sub New()
        TxnDelType = ""
        TxnID = ""
        TimeCreated = ""
        TimeDeleted = ""
        RefNumber = ""
    End Sub
#End Region
#Region "Constants"
    Public Const TableNameQB As String = "TxnDeletedRet"
    Public Const TableNameDB As String = "txndeleted"
#End Region

#Region "Member Fields"
    Public TxnDelType As String
    Public TxnID As String
    Public TimeCreated As String
    Public TimeDeleted As String
    Public RefNumber As String
#End Region

    ''' <summary>
    ''' Joins the five fields in a fixed order, each after its label and separated by ". ". For
    ''' example, with only TxnID set to "7", the result starts "TxnDelType: . TxnID: 7. TimeCreated:
    ''' ".
    ''' </summary>
    Public Function PrintData()
        Return "TxnDelType: " & TxnDelType &
            ". TxnID: " & TxnID &
            ". TimeCreated: " & TimeCreated &
            ". TimeDeleted: " & TimeDeleted &
            ". RefNumber: " & RefNumber
    End Function
    ''' <summary>
    ''' A database null in any of the five named columns becomes "". Any other value is assigned to
    ''' the String field through implicit conversion.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnDelType")) Then
                TxnDelType = ""
            Else
                TxnDelType = dr("TxnDelType")
            End If
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeDeleted")) Then
                TimeDeleted = ""
            Else
                TimeDeleted = dr("TimeDeleted")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
        Catch ex As Exception
            ' The error is tagged with gIDKEYUpdating, which this method never sets, so it carries
            ' whatever key was last stored there.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. TxnDeletedRet: " & gIDKEYUpdating, gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
