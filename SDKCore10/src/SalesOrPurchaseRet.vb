' Defines delegate signatures on the partial SalesOrders class for status text, sent/total
' progress counts, child table names and cancellation, and defines SalesOrPurchaseRet, a record
' holding a description, a price or price percent, an account reference and a parent key with a
' sequence number. A record is filled from a database row through SetDataFromDB, whose column
' lookups depend on the shared gDatabaseSchema. It is then written as an add or modify XML
' aggregate through the shared gXmlBuilder. Every method catches its own exceptions and reports
' them through glog, and the outer handlers also call NewError.
Partial Public Class SalesOrders

    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()

End Class

Public Class SalesOrPurchaseRet
    ''' <summary>
    ''' The add request uses TableNameQB as its aggregate name, while the modify request uses the
    ''' literal "SalesOrPurchaseMod".
    ''' </summary>
    Public Const TableNameQB As String = "SalesOrPurchase"
    Public Const TableNameDB As String = "salesorpurchaseret"
    ' Fields
    Public Desc As String
    ''' <summary>
    ''' Amounts are kept as text and are only parsed as Decimal when XML is built; an empty string
    ''' means the value is not set.
    ''' </summary>
    Public Price As String
    Public PricePercent As String

    Public AccountRef_ListID As String
    Public AccountRef_FullName As String

    ''' <summary>
    ''' PARENT_IDKEY and SeqNum are read from the row but are never written to the XML.
    ''' </summary>
    Public PARENT_IDKEY As String
    Public SeqNum As Integer

    ' Methods	
    Public Sub New()
        ' Empty strings and a SeqNum of -1 act as the "not set" markers that the XML builders
        ' test, so unset fields produce no elements.
        Me.Desc = ""
        Me.Price = ""
        Me.PricePercent = ""

        Me.AccountRef_ListID = ""
        Me.AccountRef_FullName = ""

        Me.PARENT_IDKEY = ""
        Me.SeqNum = -1
    End Sub

    ''' <summary>
    ''' The row is accessed by column name through late binding. A DBNull value becomes "" (or -1
    ''' for SeqNum). An exception stops the method at that point, so earlier fields keep their new
    ''' values and later fields keep their old ones.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' The description column is "Desc" for Access and SQL Server but "Description" for
            ' MySQL, Oracle and PostgreSQL; any other DbType leaves Desc unchanged.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) = True Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CStr(dr("Desc"))
                    End If
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) = True Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CStr(dr("Description"))
                    End If
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) = True Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CStr(dr("Description"))
                    End If
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) = True Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CStr(dr("Desc"))
                    End If
                Case Enumerations.DatabaseType.PostgreSQL
                    If IsDBNull(dr("Description")) = True Then
                        Me.Desc = ""
                    Else
                        Me.Desc = CStr(dr("Description"))
                    End If
            End Select
            If IsDBNull(dr("Price")) = True Then
                Me.Price = ""
            Else
                Me.Price = CStr(dr("Price"))
            End If
            If IsDBNull(dr("PricePercent")) = True Then
                Me.PricePercent = ""
            Else
                Me.PricePercent = CStr(dr("PricePercent"))
            End If

            If IsDBNull(dr("AccountRef_ListID")) = True Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = CStr(dr("AccountRef_ListID"))
            End If

            If IsDBNull(dr("AccountRef_FullName")) = True Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = CStr(dr("AccountRef_FullName"))
            End If


            If IsDBNull(dr("PARENT_IDKEY")) = True Then
                PARENT_IDKEY = ""
            Else
                PARENT_IDKEY = CStr(dr("PARENT_IDKEY"))
            End If

            ' This inner Try stops a bad SeqNum, for example "2.5", which Integer.Parse rejects,
            ' from reaching the outer handler. It only logs the error, does not call NewError, and
            ' leaves SeqNum unchanged.
            Try
                If IsDBNull(dr("SeqNum")) = True Then
                    SeqNum = -1
                Else
                    SeqNum = Integer.Parse(CStr(dr("SeqNum")))
                End If
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try

        Catch ex As Exception
            ' This handler catches a missing column or a failed CStr. It logs the error and also
            ' records it with NewError.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesOrPurchaseRet", gMyName, False)
            NewError("SalesOrPurchaseRet", "SetDataFromDB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one aggregate named by TableNameQB and emits only the non-empty fields. If nothing is
    ''' set, the result is an empty open/close pair.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly(TableNameQB, "", "", "")

                If Me.Desc <> "" Then .CreateElement("Desc", Me.Desc)
                ' Price and PricePercent are mutually exclusive, and Price wins: with Price "10"
                ' and PricePercent "5", only Price is written. Non-numeric text makes
                ' Decimal.Parse throw, which skips the remaining elements and EndAggregate.
                If Me.Price <> "" Then
                    .CreateElement("Price", .QBFormatPrice(Decimal.Parse(Me.Price)))
                ElseIf Me.PricePercent <> "" Then
                    .CreateElement("PricePercent", .QBFormatPrice(Decimal.Parse(Me.PricePercent)))
                End If

                ' AccountRef is opened only when at least one of ListID or FullName is set, and
                ' inside it each part is written independently.
                If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If Me.AccountRef_ListID <> "" Then .CreateElement("ListID", Me.AccountRef_ListID)
                    If Me.AccountRef_FullName <> "" Then .CreateElement("FullName", Me.AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                .EndAggregate(TableNameQB)
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesOrPurchaseRet", gMyName, False)
            NewError("SalesOrPurchaseRet", "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same element rules as BuildXml_AddRq but wraps them in SalesOrPurchaseMod. The
    ''' aggregate carries no key of its own, so the enclosing request decides which record is
    ''' modified.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            With gXmlBuilder
                .OpenAggregateOnly("SalesOrPurchaseMod", "", "", "")

                If Me.Desc <> "" Then .CreateElement("Desc", Me.Desc)

                ' The same precedence applies here: a set Price hides PricePercent.
                If Me.Price <> "" Then
                    .CreateElement("Price", .QBFormatPrice(Decimal.Parse(Me.Price)))
                ElseIf Me.PricePercent <> "" Then
                    .CreateElement("PricePercent", .QBFormatPrice(Decimal.Parse(Me.PricePercent)))
                End If

                If Me.AccountRef_ListID <> "" Or Me.AccountRef_FullName <> "" Then
                    .OpenAggregateOnly("AccountRef", "", "", "")
                    If Me.AccountRef_ListID <> "" Then .CreateElement("ListID", Me.AccountRef_ListID)
                    If Me.AccountRef_FullName <> "" Then .CreateElement("FullName", Me.AccountRef_FullName)
                    .EndAggregate("AccountRef")
                End If

                .EndAggregate("SalesOrPurchaseMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesOrPurchaseRet", gMyName, False)
            NewError("SalesOrPurchaseRet", "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

End Class
