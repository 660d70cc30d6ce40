' Loads one sales receipt line group row into public string fields, with a list for child line
' objects that SetDataFromDB never fills. SetDataFromDB reads each column by name and turns DBNull
' into "" (or -1 for SeqNum), so a caller cannot tell a null column from an empty one. Which
' column feeds Desc depends on the global gDatabaseSchema.DbType, so that must be set before any
' row is loaded. Errors are logged and passed to NewError rather than thrown, so after a failure
' the caller holds a partly filled object.
Imports Enumerations

Public Class SalesReceiptLineGroupRet
    ''' <summary>
    ''' Passed as the table name to NewError when loading fails.
    ''' </summary>
    Public Const TableNameQB = "SalesReceiptLineGroupRet"
    Public Const TableNameDB = "salesreceiptlinegroupret"

    ''' <summary>
    ''' Starts empty and is not touched by SetDataFromDB; child lines must be added by other code.
    ''' </summary>
    Public salesReceiptLineRetList As New List(Of SalesReceiptLineRet)

    ''' <summary>
    ''' Every field holds text, whatever the column type, and starts as "" so an unloaded field and
    ''' a null column look the same.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
    Public ServiceDate As String = ""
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
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number", both before loading and when the column is DBNull.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' dr is late-bound, so dr("name") is resolved at run time and a missing column throws only
    ''' when reached. The outer Catch then stops the load, leaving that field and all later ones at
    ''' their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Each column follows the same pattern: DBNull becomes "", anything else is converted
            ' to String on assignment.
            If IsDBNull(dr("TxnLineID")) Then
                TxnLineID = ""
            Else
                TxnLineID = dr("TxnLineID")
            End If

            If IsDBNull(dr("ItemGroupRef_ListID")) Then
                ItemGroupRef_ListID = ""
            Else
                ItemGroupRef_ListID = dr("ItemGroupRef_ListID")
            End If

            If IsDBNull(dr("ItemGroupRef_FullName")) Then
                ItemGroupRef_FullName = ""
            Else
                ItemGroupRef_FullName = dr("ItemGroupRef_FullName")
            End If

            ' The description column name depends on the database: "Desc" for
            ' SQL Server, "Description" for MySQL, Oracle, Firebird and PostgreSQL. Any other DbType matches no
            ' case, so Desc keeps its previous value, which is "" on a new object. A new database
            ' type needs its own case here.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Firebird
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.PostgreSQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select

            ' Numeric columns become their string form, so a quantity of 2 is stored as "2";
            ' callers must parse it back.
            If IsDBNull(dr("Quantity")) Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If

            If IsDBNull(dr("UnitOfMeasure")) Then
                UnitOfMeasure = ""
            Else
                UnitOfMeasure = dr("UnitOfMeasure")
            End If

            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then
                OverrideUOMSetRef_ListID = ""
            Else
                OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            End If

            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then
                OverrideUOMSetRef_FullName = ""
            Else
                OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            End If

            If IsDBNull(dr("IsPrintItemsInGroup")) Then
                IsPrintItemsInGroup = ""
            Else
                IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            End If

            ' Stored as text like Quantity; no rounding or numeric check happens here.
            If IsDBNull(dr("TotalAmount")) Then
                TotalAmount = ""
            Else
                TotalAmount = dr("TotalAmount")
            End If

            ' A date column is kept only as its string conversion; later code must parse it if it
            ' needs a date.
            If IsDBNull(dr("ServiceDate")) Then
                ServiceDate = ""
            Else
                ServiceDate = dr("ServiceDate")
            End If

            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            ' PARENT_IDKEY and GroupPARENT_IDKEY are copied as text and carry the keys that link
            ' this group to the rows it belongs to.
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            If IsDBNull(dr("GroupPARENT_IDKEY")) Then
                GroupPARENT_IDKEY = ""
            Else
                GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            End If

            ' Separate Try so a bad SeqNum is logged without calling NewError; since SeqNum is
            ' last, no other field is skipped by a failure here.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' CStr then Integer.Parse: a stored 3 gives "3" and then 3, while a text like
                    ' "3.5" makes Parse throw. SeqNum then keeps its previous value, -1 on a new
                    ' object.
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                ' Only logged; the caller is not told through NewError that SeqNum could not be
                ' read.
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            ' Reached when any earlier column read or conversion fails, for example a missing
            ' column name for the current DbType.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesReceiptLineGroupRet", gMyName, False)
            ' Reports the failure under TableNameQB and this method's name, with ex.Message as the
            ' detail.
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

End Class
