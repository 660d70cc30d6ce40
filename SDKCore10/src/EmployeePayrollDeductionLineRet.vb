''' <summary>
''' Holds one payroll deduction line (name, amount, parent key and sequence number) as text and
''' fills it from a database row in SetDataFromDB, which maps database nulls to empty strings and
''' logs and reports any failure under TableNameQB.
''' </summary>
Public Class EmployeePayrollDeductionLineRet
    ''' <summary>
    ''' The constructor does not create this list, so it is Nothing until a caller assigns one.
    ''' </summary>
    Public EmployeePayrollDeductionLineRetList As List(Of EmployeePayrollDeductionLineRet)
    Public Const TableNameQB As String = "EmployeePayrollDeductionLineRet"
    Public Const TableNameDB As String = "employeepayrolldeductionlineret"
    Public TxnLineID As String
    Public Name As String
    Public Amount As String
    Public PARENT_IDKEY As String
    Public SeqNum As Integer
    Sub New()
        TxnLineID = ""
        Name = ""
        Amount = ""
        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Columns are read in order inside one Try, so an exception on Amount, for example, leaves
    ''' Amount, PARENT_IDKEY and SeqNum at their prior values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("Name")) = True Then
                Name = ""
            Else
                Name = dr("Name")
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
            ' A SeqNum that Integer.Parse rejects is only logged, not sent to NewError, and SeqNum
            ' keeps its prior value.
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. EmployeePayrollDeductionLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
