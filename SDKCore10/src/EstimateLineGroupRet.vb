''' <summary>
''' Holds one estimate group line as text fields, plus a list of the lines inside the group.
''' SetDataFromDB fills the fields from a database row. A DBNull column becomes "", and a DBNull
''' SeqNum becomes -1. The description column name depends on the configured database type. Read
''' failures are logged rather than thrown, so a caller always gets an object back, even if some
''' fields are left unfilled.
''' </summary>
Public Class EstimateLineGroupRet
    ''' <summary>
    ''' Child lines of this group. It starts empty and SetDataFromDB never adds to it, so whatever
    ''' code loads the child lines must fill it separately.
    ''' </summary>
    Public estimateLineRetList As New List(Of EstimateLineRet)

#Region "Attributes exclusives to DB"
    ''' <summary>
    ''' TableNameQB is the name passed to NewError when loading fails. TableNameDB is the same name
    ''' in lowercase.
    ''' </summary>
    Public Const TableNameQB As String = "EstimateLineGroupRet"
    Public Const TableNameDB As String = "estimatelinegroupret"
#End Region

#Region "Same QB/DB attributes"
    ''' <summary>
    ''' Every value is kept as a string, including Quantity and TotalAmount. An empty string means
    ''' the column was DBNull or was never loaded.
    ''' </summary>
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public [Desc] As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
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
#End Region

#Region "Only DB attributes"
    ''' <summary>
    ''' These are filled only from database columns with the same names.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number. SetDataFromDB writes it for a DBNull column, and a fresh object
    ''' starts with it too.
    ''' </summary>
    Public SeqNum As Integer = -1
#End Region

    ''' <summary>
    ''' dr is late-bound and indexed by column name, and each value is converted to String (or
    ''' Integer) implicitly. If a column is missing, or a value cannot convert, the outer catch logs
    ''' it and calls NewError. Fields assigned before that column keep their new values, and the
    ''' fields after it keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
#Region "Same QB/DB attributes"
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemGroupRef_ListID")) Then ItemGroupRef_ListID = "" Else ItemGroupRef_ListID = dr("ItemGroupRef_ListID")
            If IsDBNull(dr("ItemGroupRef_FullName")) Then ItemGroupRef_FullName = "" Else ItemGroupRef_FullName = dr("ItemGroupRef_FullName")
            ' The active database type from gDatabaseSchema decides which column supplies the
            ' description.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access : If IsDBNull(dr("Desc")) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case Enumerations.DatabaseType.SQLServer : If IsDBNull(dr("Desc")) Then [Desc] = "" Else [Desc] = dr("Desc")
                Case Enumerations.DatabaseType.MySQL : If IsDBNull(dr("Description")) Then [Desc] = "" Else [Desc] = dr("Description")
                ' MySQL and Oracle databases read the description from the "Description" column, while the
                ' other types use "Desc". For a DbType not listed here, Desc keeps its earlier
                ' value.
                Case Enumerations.DatabaseType.Oracle : If IsDBNull(dr("Description")) Then [Desc] = "" Else [Desc] = dr("Description")
            End Select
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("IsPrintItemsInGroup")) Then IsPrintItemsInGroup = "" Else IsPrintItemsInGroup = dr("IsPrintItemsInGroup")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
#End Region

#Region "Only DB attributes"
            ' These are read after all the shared fields, so a failure earlier in the method
            ' leaves both keys unchanged.
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' The separate Try means a SeqNum that cannot be parsed is only logged, without a
            ' NewError call. For example, "7" becomes 7, while "abc" throws, is logged, and leaves
            ' SeqNum at its prior value, which is -1 on a fresh object.
            Try : If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
            Catch ex As Exception : glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. Converting SeqNum", gMyName, False) : End Try
#End Region
        Catch ex As Exception : glog.LogEntry(gError, ex.Message + ". Method: SetDataFromDB. EstimateLineGroupRet", gMyName, False) : NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
End Class
