''' <summary>
''' Holds one employee payroll line as strings plus an integer sequence number: wage item, customer
''' and class references, rate, hours and amount. The constructor starts every string as empty and
''' SeqNum at -1. SetDataFromDB copies each column of a database row over these values and turns
''' nulls into empty strings. Errors during loading are written to glog and reported through
''' NewError using TableNameQB.
''' </summary>
Public Class EmployeePayrollLineRet
    ''' <summary>
    ''' Stays Nothing after construction; callers must create the list before adding lines to it.
    ''' </summary>
    Public EmployeePayrollLineRetList As List(Of EmployeePayrollLineRet)
    Public Const TableNameQB As String = "EmployeePayrollLineRet"
    Public Const TableNameDB As String = "employeepayrolllineret"
    Public TxnLineID As String
    Public PayrollItemWageRef_ListID As String
    Public PayrollItemWageRef_FullName As String
    Public CustomerRef_ListID As String
    Public CustomerRef_FullName As String
    Public ClassRef_ListID As String
    Public ClassRef_FullName As String
    ''' <summary>
    ''' Rate, Hours and Amount hold whatever text the row's values convert to; nothing here checks
    ''' that they are numeric.
    ''' </summary>
    Public Rate As String
    Public Hours As String
    Public Amount As String
    Public PARENT_IDKEY As String
    ''' <summary>
    ''' A value of -1 marks a missing sequence number.
    ''' </summary>
    Public SeqNum As Integer
    Sub New()
        TxnLineID = ""
        PayrollItemWageRef_ListID = ""
        PayrollItemWageRef_FullName = ""
        CustomerRef_ListID = ""
        CustomerRef_FullName = ""
        ClassRef_ListID = ""
        ClassRef_FullName = ""
        Rate = ""
        Hours = ""
        Amount = ""
        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Each column is looked up by name on the late-bound dr. The first lookup or conversion that
    ''' throws ends the outer Try, leaving later fields untouched, and is logged and reported.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("PayrollItemWageRef_ListID")) = True Then
                PayrollItemWageRef_ListID = ""
            Else
                PayrollItemWageRef_ListID = dr("PayrollItemWageRef_ListID")
            End If
            If IsDBNull(dr("PayrollItemWageRef_FullName")) = True Then
                PayrollItemWageRef_FullName = ""
            Else
                PayrollItemWageRef_FullName = dr("PayrollItemWageRef_FullName")
            End If
            If IsDBNull(dr("CustomerRef_ListID")) = True Then
                CustomerRef_ListID = ""
            Else
                CustomerRef_ListID = dr("CustomerRef_ListID")
            End If
            If IsDBNull(dr("CustomerRef_FullName")) = True Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = dr("CustomerRef_FullName")
            End If
            If IsDBNull(dr("ClassRef_ListID")) = True Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If
            If IsDBNull(dr("ClassRef_FullName")) = True Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If
            If IsDBNull(dr("Rate")) = True Then
                Rate = ""
            Else
                Rate = dr("Rate")
            End If
            If IsDBNull(dr("Hours")) = True Then
                Hours = ""
            Else
                Hours = dr("Hours")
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
            ' Parsing runs in its own Try, so a malformed SeqNum such as "1.5" is only logged and
            ' the fields already loaded are kept; SeqNum then keeps its prior value.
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. EmployeePayrollLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
