' Holds one item-group line of a purchase order as string fields and loads them from one database
' row. SetDataFromDB reads each column by name, turning database nulls into empty strings, or -1
' for SeqNum. It picks the description column by the active database type in gDatabaseSchema.
' Columns are read in order, so a failure part way leaves earlier fields loaded and later ones at
' their previous values. The error is then logged and passed to NewError.
Imports System.Text.RegularExpressions
Imports Enumerations

''' <summary>
'''PurchaseOrderLineGroupRet Class is a sub interface of the PurchaseOrder if you are using Item Group.
'''Linked to PurchaseOderLineGroupRet table in DB
'''</summary>
Public Class PurchaseOrderLineGroupRet

    ''' <summary>
    ''' Child lines of this group; the list starts empty and SetDataFromDB does not change it.
    ''' </summary>
    Public purchaseOrderLineRetList As New List(Of PurchaseOrderLineRet)
    ''' <summary>
    ''' Passed to NewError as the table name when loading fails.
    ''' </summary>
    Public Const TableNameQB As String = "PurchaseOrderLineGroupRet"
    Public Const TableNameDB As String = "purchaseorderlinegroupret"

    ''' <summary>
    ''' Fields default to "" so an unloaded field reads as empty rather than Nothing, the same value
    ''' a null column produces.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = "" 'type STR1000 'type STR4095
    Public Quantity As String = ""
    Public IsPrintItemsInGroup As String = ""
    ''' <summary>
    ''' Kept as text; the reader's value goes through VB's implicit string conversion with no
    ''' numeric formatting applied here.
    ''' </summary>
    Public TotalAmount As String = "" 'type AMTTYPE
    ''' <summary>
    ''' A date column is stored as whatever VB's implicit conversion of the reader value to String
    ''' yields.
    ''' </summary>
    Public ServiceDate As String = "" 'type DATETIME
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
    ''' Both keys are copied verbatim from the same-named columns, or set to "" when the column is
    ''' null.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 is the default and also the value stored when the row's SeqNum is null.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Updates Class with data in a datareader 
    ''' </summary>
    ''' <param name="dr">dr holds data from the DB</param>
    ''' <remarks></remarks>
    Public Sub SetDataFromDB(ByRef dr As Object)

        ' dr is typed Object, so each dr("name") lookup is late-bound. A missing column throws and
        ' jumps to the outer Catch, skipping every field after it.
        Try
            ' Each block below uses the same pattern: a null column becomes "", otherwise the
            ' value is assigned with implicit conversion to String.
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

            ' SQL Server and Azure name the column "Desc", while MySQL, QBFC and API rows name it
            ' "Description". A DbType not listed here leaves Desc at its previous value.
            Select Case gDatabaseSchema.DbType
                ' MySQL, QBFC and API read the "Description" column; SQL Server and Azure read
                ' "Desc".
                Case DatabaseType.MySQL
                    'automatic check for null values
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If

                ' The SQLServer and Azure branches are identical, so a change to one must be
                ' repeated in the other.
                Case DatabaseType.SQLServer
                    'automatic check for null values
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.Azure
                    'automatic check for null values
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case DatabaseType.QBFC
                    'automatic check for null values
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case DatabaseType.API
                    'automatic check for null values
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
            End Select

            ' Stored as text and not parsed, so a non-numeric value raises no error here.
            If IsDBNull(dr("Quantity")) Then
                Quantity = ""
            Else
                Quantity = dr("Quantity")
            End If

            ' A boolean column converts to "True" or "False" through VB's string conversion.
            If IsDBNull(dr("IsPrintItemsInGroup")) Then
                IsPrintItemsInGroup = ""
            Else
                IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            End If

            If IsDBNull(dr("TotalAmount")) Then
                TotalAmount = ""
            Else
                TotalAmount = dr("TotalAmount")
            End If

            If IsDBNull(dr("ServiceDate")) Then
                ServiceDate = ""
            Else
                ServiceDate = dr("ServiceDate")
            End If

            ' CustomField1 to CustomField15 follow the same null-to-empty pattern and are read in
            ' numeric order.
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

            ' This inner Try isolates SeqNum conversion so a bad value does not reach the outer
            ' handler or NewError.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' The value is converted to a string and then parsed. An integer column
                    ' holding 7 becomes "7" and then 7. A value such as "abc" throws, and SeqNum
                    ' keeps its prior value.
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                ' The failure is only logged, with no NewError call; all other fields were already
                ' loaded by this point.
                glog.LogEntry(gError, ex.Message & ". Method: " & "SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' Reached when any column lookup or conversion above fails. Fields assigned before the
            ' failure keep their new values.
            glog.LogEntry(gError, ex.Message & ". Method: " & "SetDataFromDB. PurchaseOrderLineGroupRet", gMyName, False)
            ' Records the failure under TableNameQB and the method name with an empty final
            ' argument, alongside the log entry above.
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try

    End Sub


End Class
