' Holds one credit memo line group as a record whose values are all strings except the integer
' SeqNum, and loads it from a database row. SetDataFromDB copies each column into the field of the
' same name, turning database NULL into "" (or -1 for SeqNum). The description column's name
' depends on the global gDatabaseSchema.DbType. Failures are logged rather than thrown, so a
' caller may get a partly filled object.
Imports Enumerations

Public Class CreditMemoLineGroupRet

#Region "Member Variables"

    ''' <summary>
    ''' Passed to NewError as the table name when loading fails. The lowercase TableNameDB below is
    ''' not read by SetDataFromDB.
    ''' </summary>
    Public Const TableNameQB As String = "CreditMemoLineGroupRet"
    Public Const TableNameDB As String = "creditmemolinegroupret"

    ''' <summary>
    ''' SetDataFromDB never touches this list, so the group's child lines must be added separately
    ''' by whoever loads them.
    ''' </summary>
    Public creditMemoLineRetList As New List(Of CreditMemoLineRet)

    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
    Public ServiceDate As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""

    ''' <summary>
    ''' Like the other value fields, "" here means the column was NULL or the row was never loaded.
    ''' It is not a real empty value.
    ''' </summary>
    Public UnitOfMeasure As String = ""

    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""

    ''' <summary>
    ''' Both keys are copied verbatim from the row. A NULL comes through as "", not as a missing
    ''' value.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""

    ''' <summary>
    ''' -1 stands for a NULL or unset sequence number. A failed parse also leaves whatever value was
    ''' here before the call.
    ''' </summary>
    Public SeqNum As Integer = -1

#End Region

#Region "Set Members from DB"
    ''' <summary>
    ''' dr is used late-bound, so any object whose default indexer takes a column name works. A
    ''' missing column throws inside the outer Try, which ends the load at that point. Fields read
    ''' earlier keep their new values and later ones keep their old values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnLineID")) Then
                Me.TxnLineID = ""
            Else
                ' CType to String converts non-string column values with VB rules. For example, a
                ' Boolean True becomes "True" and a number becomes its text form.
                Me.TxnLineID = CType(dr("TxnLineID"), String)
            End If

            If IsDBNull(dr("ItemGroupRef_ListID")) Then
                Me.ItemGroupRef_ListID = ""
            Else
                Me.ItemGroupRef_ListID = CType(dr("ItemGroupRef_ListID"), String)
            End If

            If IsDBNull(dr("ItemGroupRef_FullName")) Then
                Me.ItemGroupRef_FullName = ""
            Else
                Me.ItemGroupRef_FullName = CType(dr("ItemGroupRef_FullName"), String)
            End If

            ' MySQL and Oracle read the column "Description" because "Desc" is a reserved word in
            ' their SQL. The other three types read "Desc". Any DbType not listed here leaves Desc
            ' unchanged.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.ilSDK
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CType(dr("Desc"), String)
                    End If
                Case DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CType(dr("Desc"), String)
                    End If
                Case DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CType(dr("Desc"), String)
                    End If
                Case DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CType(dr("Description"), String)
                    End If
                Case DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CType(dr("Description"), String)
                    End If
            End Select

            If IsDBNull(dr("Quantity")) Then
                Me.Quantity = ""
            Else
                ' Quantity stays text. A numeric column value such as 2.5 becomes "2.5" through
                ' CType, so callers must parse it back if they need a number.
                Me.Quantity = CType(dr("Quantity"), String)
            End If

            If IsDBNull(dr("IsPrintItemsInGroup")) Then
                Me.IsPrintItemsInGroup = ""
            Else
                ' A Boolean column yields "True" or "False", while a text column is copied as
                ' stored. Comparisons downstream should allow for both forms.
                Me.IsPrintItemsInGroup = CType(dr("IsPrintItemsInGroup"), String)
            End If

            If IsDBNull(dr("TotalAmount")) Then
                Me.TotalAmount = ""
            Else
                Me.TotalAmount = CType(dr("TotalAmount"), String)
            End If

            If IsDBNull(dr("ServiceDate")) Then
                Me.ServiceDate = ""
            Else
                Me.ServiceDate = CType(dr("ServiceDate"), String)
            End If

            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then
                Me.OverrideUOMSetRef_ListID = ""
            Else
                Me.OverrideUOMSetRef_ListID = CType(dr("OverrideUOMSetRef_ListID"), String)
            End If

            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then
                Me.OverrideUOMSetRef_FullName = ""
            Else
                Me.OverrideUOMSetRef_FullName = CType(dr("OverrideUOMSetRef_FullName"), String)
            End If

            If IsDBNull(dr("UnitOfMeasure")) Then
                Me.UnitOfMeasure = ""
            Else
                Me.UnitOfMeasure = CType(dr("UnitOfMeasure"), String)
            End If

            ' The fifteen custom-field blocks follow one pattern: NULL becomes "" and anything
            ' else is converted to String.
            If IsDBNull(dr("CustomField1")) Then
                Me.CustomField1 = ""
            Else
                Me.CustomField1 = CType(dr("CustomField1"), String)
            End If

            If IsDBNull(dr("CustomField2")) Then
                Me.CustomField2 = ""
            Else
                Me.CustomField2 = CType(dr("CustomField2"), String)
            End If

            If IsDBNull(dr("CustomField3")) Then
                Me.CustomField3 = ""
            Else
                Me.CustomField3 = CType(dr("CustomField3"), String)
            End If

            If IsDBNull(dr("CustomField4")) Then
                Me.CustomField4 = ""
            Else
                Me.CustomField4 = CType(dr("CustomField4"), String)
            End If

            If IsDBNull(dr("CustomField5")) Then
                Me.CustomField5 = ""
            Else
                Me.CustomField5 = CType(dr("CustomField5"), String)
            End If

            If IsDBNull(dr("CustomField6")) Then
                Me.CustomField6 = ""
            Else
                Me.CustomField6 = CType(dr("CustomField6"), String)
            End If

            If IsDBNull(dr("CustomField7")) Then
                Me.CustomField7 = ""
            Else
                Me.CustomField7 = CType(dr("CustomField7"), String)
            End If

            If IsDBNull(dr("CustomField8")) Then
                Me.CustomField8 = ""
            Else
                Me.CustomField8 = CType(dr("CustomField8"), String)
            End If

            If IsDBNull(dr("CustomField9")) Then
                Me.CustomField9 = ""
            Else
                Me.CustomField9 = CType(dr("CustomField9"), String)
            End If

            If IsDBNull(dr("CustomField10")) Then
                Me.CustomField10 = ""
            Else
                Me.CustomField10 = CType(dr("CustomField10"), String)
            End If

            If IsDBNull(dr("CustomField11")) Then
                Me.CustomField11 = ""
            Else
                Me.CustomField11 = CType(dr("CustomField11"), String)
            End If

            If IsDBNull(dr("CustomField12")) Then
                Me.CustomField12 = ""
            Else
                Me.CustomField12 = CType(dr("CustomField12"), String)
            End If

            If IsDBNull(dr("CustomField13")) Then
                Me.CustomField13 = ""
            Else
                Me.CustomField13 = CType(dr("CustomField13"), String)
            End If

            If IsDBNull(dr("CustomField14")) Then
                Me.CustomField14 = ""
            Else
                Me.CustomField14 = CType(dr("CustomField14"), String)
            End If

            If IsDBNull(dr("CustomField15")) Then
                Me.CustomField15 = ""
            Else
                Me.CustomField15 = CType(dr("CustomField15"), String)
            End If

            ' The parent keys are read last among the string fields. A missing custom-field column
            ' earlier in the method stops the load before these keys are set.
            If IsDBNull(dr("PARENT_IDKEY")) Then
                Me.PARENT_IDKEY = ""
            Else
                Me.PARENT_IDKEY = CType(dr("PARENT_IDKEY"), String)
            End If

            If IsDBNull(dr("GroupPARENT_IDKEY")) Then
                Me.GroupPARENT_IDKEY = ""
            Else
                Me.GroupPARENT_IDKEY = CType(dr("GroupPARENT_IDKEY"), String)
            End If

            ' SeqNum has its own Try so that a bad value is logged without reaching the outer
            ' handler or NewError.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    Me.SeqNum = -1
                Else
                    ' The value is turned into a string and then parsed as an integer. A column
                    ' value of 3 gives 3, but "3.5" or non-numeric text makes Integer.Parse throw,
                    ' and SeqNum keeps its previous value.
                    Me.SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Every error from the outer block is reported twice: first to the log, then through
            ' NewError with TableNameQB and "SetDataFromDB". The exception does not reach the
            ' caller.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditMemoLineGroupRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
#End Region

End Class
