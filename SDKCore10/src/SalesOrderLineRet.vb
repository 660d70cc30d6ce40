' Holds one sales order line and loads it from a database row: item, unit of measure, class, rate,
' amount, invoicing and closing state, two descriptions, and parent keys. The constructor gives
' each string an empty value, sets SeqNum to -1, and creates a new empty SalesOrderLineRetList.
' SetDataFromDB copies columns in order, turns nulls into empty strings, and chooses the columns
' for Desc1 and Desc2 by gDatabaseSchema.DbType. It logs and reports failures under TableNameQB.
Imports Enumerations

Public Class SalesOrderLineRet
    ''' <summary>
    ''' The constructor creates this list empty, so every line object carries its own list of the
    ''' same type.
    ''' </summary>
    Public SalesOrderLineRetList As List(Of SalesOrderLineRet)
    Public Const TableNameQB As String = "SalesOrderLineRet"
    Public Const TableNameDB As String = "salesorderlineret"
    Public TxnLineID As String
    Public ItemRef_ListID As String
    Public ItemRef_FullName As String
    Public Desc1 As String
    Public Quantity As String
    Public UnitOfMeasure As String
    ''' <summary>
    ''' OverrideUOMSetRef_ListID and OverrideUOMSetRef_FullName are loaded independently; either or
    ''' both may be empty, and nothing checks that they refer to the same set.
    ''' </summary>
    Public OverrideUOMSetRef_ListID As String
    Public OverrideUOMSetRef_FullName As String
    Public Rate As String
    Public ClassRef_ListID As String
    Public ClassRef_FullName As String
    Public Amount As String
    ''' <summary>
    ''' InvoiceLineSet and IsManuallyClosed are kept as the text the row's values convert to;
    ''' nothing here interprets them as flags.
    ''' </summary>
    Public InvoiceLineSet As String
    Public IsManuallyClosed As String
    Public Desc2 As String
    Public PARENT_IDKEY As String
    ''' <summary>
    ''' SalesOrderLineGroupRet also has a GroupPARENT_IDKEY field, and it holds its child lines as a
    ''' list of SalesOrderLineRet.
    ''' </summary>
    Public GroupPARENT_IDKEY As String
    Public SeqNum As Integer
    Sub New()
        SalesOrderLineRetList = New List(Of SalesOrderLineRet)
        TxnLineID = ""
        ItemRef_ListID = ""
        ItemRef_FullName = ""
        Desc1 = ""
        Quantity = ""
        UnitOfMeasure = ""
        OverrideUOMSetRef_ListID = ""
        OverrideUOMSetRef_FullName = ""
        Rate = ""
        ClassRef_ListID = ""
        ClassRef_FullName = ""
        Amount = ""
        InvoiceLineSet = ""
        IsManuallyClosed = ""
        Desc2 = ""
        PARENT_IDKEY = ""
        GroupPARENT_IDKEY = ""
        SeqNum = -1
    End Sub
    ''' <summary>
    ''' Every column is read inside one Try in declaration order. The first exception stops loading,
    ''' leaving earlier fields set and later ones as they were, and is logged and sent to NewError.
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
            ' MySQL, SQL Server, Pervasive and SQLBase read Desc1, while Oracle reads Description;
            ' a DbType outside these five leaves Desc1 unchanged.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL
                    If IsDBNull(dr("Desc1")) = True Then
                        Desc1 = ""
                    Else
                        Desc1 = dr("Desc1")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc1")) = True Then
                        Desc1 = ""
                    Else
                        Desc1 = dr("Desc1")
                    End If
                Case DatabaseType.PervasiveSQL
                    If IsDBNull(dr("Desc1")) = True Then
                        Desc1 = ""
                    Else
                        Desc1 = dr("Desc1")
                    End If
                Case DatabaseType.SQLBase
                    If IsDBNull(dr("Desc1")) = True Then
                        Desc1 = ""
                    Else
                        Desc1 = dr("Desc1")
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) = True Then
                        Desc1 = ""
                    Else
                        Desc1 = dr("Description")
                    End If
            End Select
            ' Quantity, Rate and Amount are stored as text, with no numeric checks.
            If IsDBNull(dr("Quantity")) = True Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If
            If IsDBNull(dr("UnitOfMeasure")) = True Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = dr("UnitOfMeasure")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) = True Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            End If
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) = True Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            End If
            If IsDBNull(dr("Rate")) = True Then
                Rate = ""
            Else
                Rate = dr("Rate")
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
            If IsDBNull(dr("Amount")) = True Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("InvoiceLineSet")) = True Then
                InvoiceLineSet = ""
            Else
                InvoiceLineSet = dr("InvoiceLineSet")
            End If
            If IsDBNull(dr("IsManuallyClosed")) = True Then
                IsManuallyClosed = ""
            Else
                IsManuallyClosed = dr("IsManuallyClosed")
            End If
            ' Desc2 follows the same split but with a different Oracle column: the other four read
            ' Desc2, Oracle reads Memo, and any other DbType leaves Desc2 unchanged.
            Select Case gDatabaseSchema.DbType

                Case DatabaseType.MySQL
                    If IsDBNull(dr("Desc2")) = True Then
                        Desc2 = ""
                    Else
                        Desc2 = dr("Desc2")
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc2")) = True Then
                        Desc2 = ""
                    Else
                        Desc2 = dr("Desc2")
                    End If
                Case DatabaseType.PervasiveSQL
                    If IsDBNull(dr("Desc2")) = True Then
                        Desc2 = ""
                    Else
                        Desc2 = dr("Desc2")
                    End If
                Case DatabaseType.SQLBase
                    If IsDBNull(dr("Desc2")) = True Then
                        Desc2 = ""
                    Else
                        Desc2 = dr("Desc2")
                    End If
                Case DatabaseType.Oracle
                    ' On Oracle, a Memo column of "rush" gives Desc2 = "rush", while Desc1 came
                    ' from Description; both descriptions come from columns named differently than
                    ' on the other databases.
                    If IsDBNull(dr("Memo")) = True Then
                        Desc2 = ""
                    Else
                        Desc2 = dr("Memo")
                    End If
            End Select
            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If
            If IsDBNull(dr("GroupPARENT_IDKEY")) = True Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            End If
            ' Because of the separate Try, a SeqNum that Integer.Parse rejects, for example "7a",
            ' is logged but not reported through NewError, and SeqNum keeps its earlier value.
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
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrderLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message)
        End Try
    End Sub
End Class
