' Holds one deposit line as plain strings plus an integer sequence number, and fills it from a
' database row. The constructor sets every text field to an empty string and SeqNum to -1.
' SetDataFromDB then overwrites those values column by column and turns database nulls into empty
' strings. The column it reads for Memo depends on the global gDatabaseSchema.DbType. Failures are
' logged through glog and reported through NewError under TableNameQB.
Imports Enumerations

Public Class DepositLineRet
    ''' <summary>
    ''' The constructor does not create this list, so it is Nothing until a caller assigns one.
    ''' </summary>
    Public DepositLineRetList As List(Of DepositLineRet)
    ''' <summary>
    ''' Passed to NewError to name the table when loading fails; TableNameDB is the same name in
    ''' lower case.
    ''' </summary>
    Public Const TableNameQB As String = "DepositLineRet"
    Public Const TableNameDB As String = "depositlineret"
    Public TxnLineID As String
    Public EntityRef_ListID As String
    Public EntityRef_FullName As String
    Public AccountRef_ListID As String
    Public AccountRef_FullName As String
    ''' <summary>
    ''' Amount is kept as text, not as a number: whatever value the row holds is converted to a
    ''' string on assignment and is never parsed here.
    ''' </summary>
    Public Amount As String
    Public Memo As String
    Public CheckNumber As String
    Public PaymentMethodRef_ListID As String
    Public PaymentMethodRef_FullName As String
    Public PARENT_IDKEY As String
    ''' <summary>
    ''' A value of -1 means no sequence number; it stays -1 when the row's SeqNum column is null.
    ''' </summary>
    Public SeqNum As Integer
    Sub New()
        TxnLineID = ""
        EntityRef_ListID = ""
        EntityRef_FullName = ""
        AccountRef_ListID = ""
        AccountRef_FullName = ""
        Amount = ""
        Memo = ""
        CheckNumber = ""
        PaymentMethodRef_ListID = ""
        PaymentMethodRef_FullName = ""
        PARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Reads the fields in declaration order inside one Try. If any lookup or conversion throws,
    ''' the fields before it are already overwritten and the fields after it keep their earlier
    ''' values; the error is logged and passed to NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnLineID")) = True Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If
            If IsDBNull(dr("EntityRef_ListID")) = True Then
                EntityRef_ListID = ""
            Else
                EntityRef_ListID = dr("EntityRef_ListID")
            End If
            If IsDBNull(dr("EntityRef_FullName")) = True Then
                EntityRef_FullName = ""
            Else
                EntityRef_FullName = dr("EntityRef_FullName")
            End If
            If IsDBNull(dr("AccountRef_ListID")) = True Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If
            If IsDBNull(dr("AccountRef_FullName")) = True Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
            End If
            If IsDBNull(dr("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            ' Oracle reads the Description column into Memo, while the other four listed databases
            ' read Memo; any other DbType leaves Memo unchanged.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL
                    If IsDBNull(dr("Memo")) = True Then
                        Memo = ""
                    Else
                        Memo = dr("Memo")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Memo")) = True Then
                        Memo = ""
                    Else
                        Memo = dr("Memo")
                    End If
                Case DatabaseType.PervasiveSQL
                    If IsDBNull(dr("Memo")) = True Then
                        Memo = ""
                    Else
                        Memo = dr("Memo")
                    End If
                Case DatabaseType.SQLBase
                    If IsDBNull(dr("Memo")) = True Then
                        Memo = ""
                    Else
                        Memo = dr("Memo")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) = True Then
                        Memo = ""
                    Else
                        Memo = dr("Description")
                    End If
            End Select
            If IsDBNull(dr("CheckNumber")) = True Then
                CheckNumber = ""
            Else
                CheckNumber = dr("CheckNumber")
            End If
            If IsDBNull(dr("PaymentMethodRef_ListID")) = True Then
                PaymentMethodRef_ListID = ""
            Else
                PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            End If
            If IsDBNull(dr("PaymentMethodRef_FullName")) = True Then
                PaymentMethodRef_FullName = ""
            Else
                PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
            End If
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            ' The nested Try keeps a bad SeqNum from reaching NewError: a value of "x" makes
            ' Integer.Parse throw, the failure is only logged, and SeqNum keeps its previous
            ' value, which is -1 on a fresh object.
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. DepositLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
