Imports Xunit
Imports Enumerations
Imports SDKDB10

<Collection("AppDataFiles")>
Public Class SDKDB10QBTablesTests

    <Fact>
    Public Sub LookUpsGiveTheTablesTheirFieldsAndChildTables()
        ' QBTables builds its list from a resource, adding Preferences and Host. The test pins the
        ' table count and sample entries.
        Dim tables As New QBTables
        Dim list = tables.GetTableList()
        ' The resource's tables plus Preferences and Host, each once.
        Assert.Equal(123, list.Count)
        ' The distinct count equals the list count, so no two tables share a TableNameDB.
        Assert.Equal(list.Count, list.Select(Function(t) t.TableNameDB).Distinct().Count())

        Dim bill = tables.GetTableByName("Bill")
        Assert.Equal("bill", bill.TableNameDB)
        Assert.Equal("Bill", bill.TableNameQB)
        ' And, not AndAlso, evaluates both flags, and both must be True.
        Assert.True(bill.IsTxn And bill.InsertAllows)
        ' The shared child tables come before their parents in the resource, so the parents get them.
        Assert.Equal({"linkedtxnret", "itemlineret", "itemgrouplineret", "expenselineret"}, bill.ChildTables.Select(Function(t) t.TableNameDB).ToArray())
        Assert.Equal({"appliedtotxnret"}, tables.GetTableByTableNameDB("receivepayment").ChildTables.Select(Function(t) t.TableNameDB).ToArray())
        Assert.Equal({"pricelevelperitemret"}, tables.GetTableByName("Price Level").ChildTables.Select(Function(t) t.TableNameDB).ToArray())

        ' The first field is TxnID, a varchar of length 50. Lengths are strings: "15,5" for
        ' precision and scale, empty for types that take none.
        Dim txnId = bill.GetFieldList.First()
        Assert.Equal("TxnID", txnId.FieldName)
        Assert.Equal("varchar", txnId.DataType)
        Assert.Equal("50", txnId.DataTypeLenght)
        Assert.Equal("15,5", bill.GetFieldList.Single(Function(f) f.FieldName = "AmountDue").DataTypeLenght)
        Assert.Equal("", bill.GetFieldList.Single(Function(f) f.FieldName = "TxnDate").DataTypeLenght)

        ' The enum-value lookup takes the code as text. Account's number converted to a string
        ' finds the same object as the database-name lookup.
        Assert.Same(tables.GetTableByTableNameDB("account"), tables.GetTableByTableNameEnumValue(CStr(CInt(qbTableName.Account))))
        Assert.Equal("ListMerge", tables.GetTableByName("ListMerge").TableNameDB)
        ' Tables SDKCore10 writes that are no QuickBooks list are there by name only.
        Assert.Equal({"TimeCreated", "IDKEY", "TableName", "FunctionFail", "ErrorMessage"},
                     tables.GetTableByTableNameDB("error_table").GetFieldList.Select(Function(f) f.FieldName).ToArray())
        ' history has an empty Name, so it can be found only by its database name.
        Assert.Equal("", tables.GetTableByTableNameDB("history").Name)
        Assert.Empty(tables.GetTableByName("Preferences").GetFieldList)
        ' An unknown name gives Nothing. GetTableByName is case-sensitive, so "bill" misses Bill.
        Assert.Null(tables.GetTableByTableNameDB("nosuchtable"))
        Assert.Null(tables.GetTableByName("bill"))
    End Sub

End Class
