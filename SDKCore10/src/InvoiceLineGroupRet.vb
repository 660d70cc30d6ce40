' Holds one invoice line group record read from a database row. Every field is kept as text except
' the integer SeqNum. SetDataFromDBSql copies each column of the row into its matching field and
' turns DBNull into an empty string. It picks the description column by the database type in
' gDatabaseSchema and parses SeqNum to an integer. The child line list starts empty and this
' method does not fill it. Errors are caught, logged through glog and passed to NewError, so the
' caller never sees an exception.
Imports Enumerations

Public Class InvoiceLineGroupRet

    ''' <summary>
    ''' Created empty with each instance, so callers can add child lines without a null check.
    ''' SetDataFromDBSql leaves this list untouched.
    ''' </summary>
    Public invoiceLineRetList As List(Of SDKCore10.InvoiceLineRet) = New List(Of SDKCore10.InvoiceLineRet)

    ''' <summary>
    ''' This is the table name passed to NewError when loading a row fails.
    ''' </summary>
    Public Const TableNameQB As String = "InvoiceLineGroupRet"
    Public Const TableNameDB As String = "invoicelinegroupret"
    ''' <summary>
    ''' Every text field starts as "", and a DBNull column also gives "". So an empty string cannot
    ''' tell a missing value from a stored empty value.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public IsPrintItemsInGroup  As String = ""
    Public TotalAmount  As String = ""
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
    ''' <summary>
    ''' -1 marks "no sequence number". It is the default, and it is also set when the column is
    ''' DBNull.
    ''' </summary>
    Public SeqNum As Int32 = -1


    ''' <summary>
    ''' dr is untyped and late bound, and columns are read by name. A column the row lacks throws
    ''' into the outer Catch. Fields read before that column keep their new values, and all later
    ''' fields keep whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDBSql(ByRef dr)
        Try
            ' Each column uses the same pattern: DBNull becomes "", and any other value is
            ' converted implicitly to String.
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

            ' The description column is "Desc" for SqlServer and ODBC, and "Description"
            ' for MySql, CSV and Oracle. Any other DbType leaves Desc unchanged.
            With gDatabaseSchema
                Select Case .DbType
                    Case DatabaseType.MySQL
                        If IsDBNull(dr("Description")) Then
                            Desc = ""
                        Else
                            Desc = dr("Description")
                        End If
                    Case DatabaseType.SQLServer
                        If IsDBNull(dr("Desc")) Then
                            Desc = ""
                        Else
                            Desc = dr("Desc")
                        End If
                    Case DatabaseType.ODBC
                        If IsDBNull(dr("Desc")) Then
                            Desc = ""
                        Else
                            Desc = dr("Desc")
                        End If
                    Case DatabaseType.CSV
                        If IsDBNull(dr("Description")) Then
                            Desc = ""
                        Else
                            Desc = dr("Description")
                        End If
                    Case DatabaseType.Oracle
                        If IsDBNull(dr("Description")) Then
                            Desc = ""
                        Else
                            Desc = dr("Description")
                        End If
                End Select
            End With


            ' Quantity and TotalAmount hold numbers but are stored as the converted text. A
            ' numeric column holding 2 becomes "2", so callers must parse these fields themselves.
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

            ' IsPrintItemsInGroup is stored as text, so a boolean column arrives as its string
            ' form rather than as a Boolean.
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
            ' This inner Try keeps a bad SeqNum from reaching the outer handler. On failure it
            ' only logs, skips NewError, and leaves SeqNum at its previous value, while every
            ' other field stays loaded.
            Try
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    ' Int32.Parse receives the value's string form. "12" gives 12, while "12.5" or
                    ' a value beyond Int32 range throws and lands in the Catch below.
                    SeqNum = Int32.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' This catches any missing column or failed conversion outside SeqNum. It logs the
            ' message, reports it through NewError with the table name, and returns normally,
            ' which can leave the object partly loaded.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. InvoiceLineGroupRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub


End Class
