''' <summary>
''' Holds one component line read from a database row: item, site and site-location references (each
''' a ListID and FullName pair), a description, two quantities, serial and lot numbers, plus the
''' row's PARENT_IDKEY and SeqNum. SetDataFromDB is the only method and fills every field from a
''' late-bound row object, turning DBNull into "" (or -1 for SeqNum). Columns are read in a fixed
''' order inside one Try, so an exception partway through leaves earlier fields updated and later
''' ones untouched; it is logged and passed to NewError under TableNameQB. The description column
''' name changes with gDatabaseSchema.DbType, and SeqNum parsing has its own Try.
''' </summary>
Public Class ComponentItemLineRet
    Public Const TableNameQB As String = "ComponentItemLineRet"
    Public Const TableNameDB As String = "componentitemlineret"

    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Quantities are kept as text, so a numeric column value is converted to its string form on
    ''' assignment rather than kept as a number.
    ''' </summary>
    Public QuantityOnHand As String = ""
    Public QuantityNeeded As String = ""
    Public SerialNumber As String = ""
    Public LotNumber As String = ""

    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 is both the starting value and what a DBNull SeqNum column produces, so it stands for a
    ''' row with no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1 'DB Row
    ''' <summary>
    ''' dr is typed Object, so each dr("Name") call is resolved at run time; a column name the row
    ''' lacks throws into the outer Catch and stops all later columns from being read.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)

        Try
            'ItemRef_ListID
            If IsDBNull(dr("ItemRef_ListID")) Then
                ItemRef_ListID = ""
            Else
                ItemRef_ListID = dr("ItemRef_ListID")
            End If
            'ItemRef_FullName
            If IsDBNull(dr("ItemRef_FullName")) Then
                ItemRef_FullName = ""
            Else
                ItemRef_FullName = dr("ItemRef_FullName")
            End If
            'InvSiteRef_ListID
            If IsDBNull(dr("InvSiteRef_ListID")) Then
                InvSiteRef_ListID = ""
            Else
                InvSiteRef_ListID = dr("InvSiteRef_ListID")
            End If
            'InvSiteRef_FullName
            If IsDBNull(dr("InvSiteRef_FullName")) Then
                InvSiteRef_FullName = ""
            Else
                InvSiteRef_FullName = dr("InvSiteRef_FullName")
            End If
            'InvSiteLocRef_ListID
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then
                InvSiteLocRef_ListID = ""
            Else
                InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            End If
            'InvSiteLocRef_FullName
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then
                InvSiteLocRef_FullName = ""
            Else
                InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            End If
            'Desc
            Select Case gDatabaseSchema.DbType
                ' The description column is Desc here but Description for MySQL and Oracle. A
                ' database type not listed in this Select leaves Desc unchanged.
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then
                        Desc = ""
                    Else
                        Desc = dr("Desc")
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then
                        Desc = ""
                    Else
                        Desc = dr("Description")
                    End If

            End Select
           
            'QuantityOnHand
            If IsDBNull(dr("QuantityOnHand")) Then
                QuantityOnHand = ""
            Else
                QuantityOnHand = dr("QuantityOnHand")
            End If
            'QuantityNeeded
            If IsDBNull(dr("QuantityNeeded")) Then
                QuantityNeeded = ""
            Else
                QuantityNeeded = dr("QuantityNeeded")
            End If
            'SerialNumber
            If IsDBNull(dr("SerialNumber")) Then
                SerialNumber = ""
            Else
                SerialNumber = dr("SerialNumber")
            End If
            'LotNumber
            If IsDBNull(dr("LotNumber")) Then
                LotNumber = ""
            Else
                LotNumber = dr("LotNumber")
            End If

            'PARENT_IDKEY 
            If IsDBNull(dr("PARENT_IDKEY")) Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = dr("PARENT_IDKEY")
            End If

            ' The inner Try keeps a bad SeqNum from reaching the outer Catch. For example "7" or a
            ' numeric 7 parses to 7, but "7.5" or "x" throws here. That is only logged, NewError
            ' is not called, and SeqNum keeps its previous value, which is -1 on a new object.
            Try
                'SeqNum
                If IsDBNull(dr("SeqNum")) Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(dr("SeqNum"))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ComponentItemLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

End Class
